/*
 * Static guards throw with a message built from the method and sub-namespace names when an object
 * is null, disposed or holds an invalid handle. IsValid runs the same tests without throwing.
 * Other members report live handle and disposer counts, memory figures and version numbers read
 * from the native module.
 */
namespace BRAROZO.X4D.CAT;
using global::System;
#pragma warning disable 1591

using global::BRAROZO.X4D.CAT.Internal;

#region Calculated classes

public partial class OutputHub
{
  private static Msg.OutputFct _fOutputFct = null;

  public static void ResetOutputFct(bool bOutputDebugString)
  {
    // The native setter takes 1 or 0, so the bool is converted first.
    Module1.SetOutputDebugString((uint)(bOutputDebugString ? 1 : 0));
  }
  public static Msg.OutputFct GetOutputFct()
  {
    return _fOutputFct;
  }

  public static long TotalRam { get { return Module1.TotalRam(); } }
  public static long CatHeapSize { get { return Module1.CatHeapSize(); } }
  public static int UnmanagedObjects { get { return Hndl.HandlesInUse; } }
  public static int UndisposedObjects { get { return Disposer.DisposersInUse; } }

  public static void CheckNonNull(object o)
  {
    CheckNonNull(o, null, null);
  }
  public static void CheckNonNull(object o, string sMethod)
  {
    CheckNonNull(o, sMethod, null);
  }
  /// <summary>
  /// The shorter overloads end here and pass null for any missing name.
  /// </summary>
  public static void CheckNonNull(object o, string sMethod, string sSubNamSpace)
  {
    if (o == null)
      throw new NullReferenceException(Msg.Fct(sMethod, sSubNamSpace));
  }

  public static void CheckDisposed(Disposer o)
  {
    CheckDisposed(o, null, null);
  }
  public static void CheckDisposed(Disposer o, string sMethod)
  {
    CheckDisposed(o, sMethod, null);
  }
  /// <summary>
  /// The null check runs first, so Disposed is never read on null. A disposed object gives an
  /// ObjectDisposedException named after its runtime type.
  /// </summary>
  public static void CheckDisposed(Disposer o, string sMethod, string sSubNamSpace)
  {
    CheckNonNull(o, sMethod, sSubNamSpace);
    if (o.Disposed)
      throw new ObjectDisposedException(o.GetType().Name, Msg.Fct(sMethod, sSubNamSpace));
  }

  public static void CheckDisposed(Hndl o)
  {
    CheckDisposed(o, null, null);
  }
  public static void CheckDisposed(Hndl o, string sMethod)
  {
    CheckDisposed(o, sMethod, null);
  }
  /// <summary>
  /// After the disposed test, a live but invalid handle throws ApplicationException. A handle that
  /// is both disposed and invalid is reported as disposed.
  /// </summary>
  public static void CheckDisposed(Hndl o, string sMethod, string sSubNamSpace)
  {
    CheckNonNull(o, sMethod, sSubNamSpace);
    string sFct = Msg.Fct(sMethod, sSubNamSpace);
    if (o.Disposed)
      throw new ObjectDisposedException(o.GetType().Name, sFct);
    if (o.IsInvalid)
    {
      string sTxt = "object " + o.GetType().Name + " has invalid handle";
      throw new ApplicationException(Msg.ExTxt(sMethod, sSubNamSpace, sTxt));
    }
  }

  /// <summary>
  /// Short-circuit order means a null handle never has its properties read.
  /// </summary>
  public static bool IsValid(Hndl pHndl)
  {
    return pHndl != null && !pHndl.Disposed && !pHndl.IsInvalid;
  }
  public static bool IsValid(Disposer pDisposer)
  {
    return pDisposer != null && !pDisposer.Disposed;
  }

  #region Version

  public class Version
  {
    /// <summary>
    /// Fixed at false; the other version members query the native module.
    /// </summary>
    public static bool Size64 { get { return false; } }

    public static int Major { get { return (int)Module1.VersionMajor(); } }
    public static int Minor { get { return (int)Module1.VersionMinor(); } }
    public static int Revision { get { return (int)Module1.VersionRevision(); } }
    public static int Build { get { return (int)Module1.VersionBuild(); } }

  } // End Version

  #endregion Version
}
#endregion Calculated classes
