/*
 * Turns a System.Drawing image into a COM IPictureDisp or StdPicture; it derives from AxHost only
 * to reach that class's protected static GetIPictureDispFromPicture, and its private constructor
 * keeps other code from creating one.
 */
using System.Drawing;
using System.Windows.Forms;

using stdole;

namespace Zendelor.AddIn.AddInManager
{
  sealed class ConvertImage : AxHost
  {
    ConvertImage() : base(null)
    { 
    }

    public static stdole.IPictureDisp Convert2IPictureDisp(System.Drawing.Image image)
    {
      return (stdole.IPictureDisp)AxHost.GetIPictureDispFromPicture(image);
    }

    public static stdole.StdPicture Convert2StdPicture(System.Drawing.Image image)
    {
      return (stdole.StdPicture)AxHost.GetIPictureDispFromPicture(image);
    }

  }
}
