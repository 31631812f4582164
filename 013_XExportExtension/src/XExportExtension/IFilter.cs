/*
 * Declares a COM-hidden interface that turns one bitmap into another.
 */
using System.Drawing;
using System.Runtime.InteropServices;

namespace XExportExtension
{
    [ComVisible(false)]
    interface IFilter
    {
        Bitmap Apply(System.Drawing.Bitmap img);
    }
}
