/*
 * Declares, hidden from COM, a filter contract that maps one Bitmap to another through Apply, plus
 * three interpolation methods numbered 0 to 2.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using PdfSharp;

namespace XExportExtension
{
    [ComVisible(false)]
    interface IFilter
    {
        Bitmap Apply(Bitmap img);
    }

    [ComVisible(false)]
    enum InterpolationMethod
    {
        NearestNeighbor,
        Bilinear,
        Bicubic,
    }

}
