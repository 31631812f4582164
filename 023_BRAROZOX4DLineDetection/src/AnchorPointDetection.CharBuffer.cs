/*
 * Copies a managed byte array into the native memory of a new CharBuffer with Marshal.Copy; any
 * exception, including one from a null array, is traced and the method returns null.
 */
using System;

using System.Runtime.InteropServices;

using BRAROZO.X4D.Imaging;


namespace BRAROZO.X4D.LineDetection
{
	public partial class AnchorPointDetection
	{
    #region GetCharBuffer

    private CharBuffer GetCharBuffer(byte[] byteBuffer)
    {
      CharBuffer returnValue = new CharBuffer();

      try
      {
        // copy
        Marshal.Copy(byteBuffer, 0, returnValue.Buffer, byteBuffer.Length);
      }
      catch (Exception error)
      {
        safeTrace("GetCharBuffer(byte[])", "exception occurs\r\n" + error.ToString());
        return null;
      }

      return returnValue;
    }

    #endregion
	}
}
