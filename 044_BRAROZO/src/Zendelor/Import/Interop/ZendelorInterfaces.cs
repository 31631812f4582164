using System;
using System.Runtime.InteropServices;


namespace Zendelor.Import.Interop
{
  /// <summary>
  /// Empty COM-visible classes that expose these type names through interop.
  /// </summary>
  [Serializable]
  [ClassInterface(ClassInterfaceType.AutoDual)]
  [ComVisible(true)]
  public partial class Image
  {
  }

  [Serializable]
  [ClassInterface(ClassInterfaceType.AutoDual)]
  [ComVisible(true)]
  public partial class BitmapFunctions
  {
  }
}
