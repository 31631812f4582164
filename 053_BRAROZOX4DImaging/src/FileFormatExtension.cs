/*
 * Extension methods that sort FileFormat values into container families (TIFF, JPEG) and into
 * pixel kinds (binary, greyscale).
 */
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    public static unsafe class FileFormatExtension
    {
        public static bool IsTiff( this FileFormat format )
        {
            return (format == FileFormat.TiffBinary) || (format == FileFormat.TiffGrey) || (format == FileFormat.TiffAny);
        }

        public static bool IsJpeg( this FileFormat format )
        {
            return (format == FileFormat.JpegGrey) || (format == FileFormat.JpegAny);
        }

        public static bool IsBinary( this FileFormat format )
        {
            // TiffAny and JpegAny return false here and in IsGreyscale, because only formats that
            // name a specific pixel kind match.
            return (format == FileFormat.TiffBinary);
        }

        public static bool IsGreyscale( this FileFormat format )
        {
            return (format == FileFormat.TiffGrey) || (format == FileFormat.JpegGrey);
        }
    }
}
