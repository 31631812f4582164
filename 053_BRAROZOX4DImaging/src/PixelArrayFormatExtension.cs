/*
 * Extension methods that test whether a PixelArrayFormat is one of the four listed binary layouts
 * or one of the three listed greyscale layouts. Every other value gives false for both.
 */
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    public static unsafe class PixelArrayFormatExtension
    {
        public static bool IsBinaryFormat( this PixelArrayFormat format )
        {
            // True only when the format equals one of the four B_ALIGN_2 values. Any other value,
            // greyscale ones included, fails.
            if (
                (format != PixelArrayFormat.B_ALIGN_2_BE_L2R) &&
                (format != PixelArrayFormat.B_ALIGN_2_BE_R2L) &&
                (format != PixelArrayFormat.B_ALIGN_2_LE_L2R) &&
                (format != PixelArrayFormat.B_ALIGN_2_LE_R2L)
            )
            {
                return false;
            }

            else
            {
                return true;
            }
        }

        public static bool IsGreyscaleFormat( this PixelArrayFormat format )
        {
            // G_ALIGN_4_LE_L2R, the layout GetMSBitmapArray uses for greyscale images, is one of
            // the accepted values.
            if (
                (format != PixelArrayFormat.G_ALIGN_1_L2R) &&
                (format != PixelArrayFormat.G_ALIGN_4_L2R) &&
                (format != PixelArrayFormat.G_ALIGN_4_LE_L2R)
            )
            {
                return false;
            }

            else
            {
                return true;
            }
        }
    }
}
