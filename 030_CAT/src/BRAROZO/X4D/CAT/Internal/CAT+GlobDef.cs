/*
 * Small interop helpers convert between managed values and native text-engine structures, and
 * handle classes cast a Hndl's raw handle to a typed native pointer. Arr<T> treats a native text
 * buffer as an array of fixed-size elements and works out its length from the buffer's byte size.
 */
namespace BRAROZO.X4D.CAT.Internal;
using global::System;
using global::System.Text;
#pragma warning disable 1591

#region Calculated classes

#region BRAROZO.X4D.CAT.Internal

public class Util
{
  /// <summary>
  /// Writes the native UTF-16 message to debug output, then copies it into a managed string after
  /// the method name: method Load with message bad file gives "Load: bad file".
  /// </summary>
  static unsafe ApplicationException CreateException(TextEngine.Str.Utf16* pMsg, string sMethodName)
  {
    Module1.OutputDebugStringW (Module1.Utf16Chars (pMsg));
    unsafe {
      string sTxt = new string((char*)Module1.Utf16Chars (pMsg));
      return new ApplicationException(sMethodName + ": " + sTxt);
    }
  }

  public static int HndlCnt = 0;
  /// <summary>
  /// Applies Unicode NFC, writes the result back through ref and returns it; null stays null.
  /// </summary>
  public static string Normalize (ref string s)
  {
    if (s != null) s = s.Normalize (NormalizationForm.FormC);
    return s;
  }
  public unsafe static void Cvt (
    TextEngine.Box* oBox,
    BRAROZO.X4D.CAT.Internal.Box pBox)
  {
    Module1.SetBox (oBox, pBox.X0, pBox.Y0, pBox.X1, pBox.Y1);
  }
  public unsafe static void Cvt (
    BRAROZO.X4D.CAT.Internal.Box pBox,
    TextEngine.Box* oBox)
  {
    pBox.X0 = Module1.BoxX0 (oBox);
    pBox.Y0 = Module1.BoxY0 (oBox);
    pBox.X1 = Module1.BoxX1 (oBox);
    pBox.Y1 = Module1.BoxY1 (oBox);
  }

  public static T[] ToArr<T> (T o)
  {
    T[] arr = null;
    arr = new T[1];
    arr[0] = o;
    return arr;
  }
} // End Util


public class PointerHandle : Hndl {
  public unsafe TextEngine.TextBuffer* Ref() { return (TextEngine.TextBuffer*)handle.ToPointer(); } // End overload Ref
} // End PointerHandle
public class DataHandle : Hndl
{
  public unsafe TextEngine.Data* Ref ()
  {
    return (TextEngine.Data*)handle.ToPointer ();
  }
  public unsafe TextEngine.Data* Ptr ()
  {
    return (TextEngine.Data*)handle.ToPointer ();
  }
} // End DataHandle
public partial class Arr<T> : PointerHandle
{
  public int Length
  {
    get
    {
      return Count ();
    }
  }
  /// <summary>
  /// Divides the byte size by ElementSize, so a 24-byte buffer with 8-byte elements gives 3; a
  /// partial trailing element is dropped.
  /// </summary>
  unsafe int Count ()
  {
    return (int)Module1.NarrowSize (Module1.TextBufferSize (Ref ()) / (uint)Arr<T>.ElementSize);
  }

  public unsafe void Resize (int iSize)
  {
    // Multiplies in ulong so a large count times ElementSize cannot overflow before NarrowSize.
    Module1.ResizeTextBuffer (Ref (), Module1.NarrowSize ((ulong)iSize * (ulong)ElementSize), 0u);
  }

  public void Set (T[] pSrc)
  {
    // Resizes first, so every index written below already exists.
    Resize (pSrc.Length);
    for (int i = 0; i < pSrc.Length; i++) Set (i, pSrc[i]);
  }
  public T[] Get ()
  {
    T[] pDst = new T[Count ()];
    for (int i = 0; i < pDst.Length; i++) pDst[i] = Get (i);
    return pDst;
  }
} // End Arr
#endregion BRAROZO.X4D.CAT.Internal
#endregion Calculated classes
