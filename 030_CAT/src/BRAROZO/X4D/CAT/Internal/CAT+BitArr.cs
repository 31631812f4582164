/*
 * BitArrIt adds only a public constructor to BitArrItHandle, whose Ref casts the stored native
 * handle to a TextEngine.BitArr_It pointer and returns it.
 */
namespace BRAROZO.X4D.CAT.Internal;
using global::System;
#pragma warning disable 1591

#region Handler classes

public class BitArrIt : BitArrItHandle
  {
    public BitArrIt() { }
  }
#endregion Handler classes
#region Struct based classes

public class BitArrItHandle : global::BRAROZO.X4D.CAT.Internal.Hndl
{
  public unsafe TextEngine.BitArr_It* Ref() {
    TextEngine.BitArr_It* p = (TextEngine.BitArr_It*)handle.ToPointer(); return p; }
} // End BitArrItHandle

#endregion Struct based classes
