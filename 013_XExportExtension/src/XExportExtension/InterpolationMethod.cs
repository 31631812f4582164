/*
 * Enumerates image resampling methods with fixed values zero to two.
 */
using System.Runtime.InteropServices;

namespace XExportExtension
{
    [ComVisible(false)]
    enum InterpolationMethod
    {
        NearestNeighbor = 0x0,
        Bilinear = 0x1,
        Bicubic = 0x2
    } ;
}
