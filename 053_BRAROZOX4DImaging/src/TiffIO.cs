/*
 * Supplies TIFF write options and thin wrappers over native TIFF and JPEG routines. TiffParams
 * keeps a compression format together with a JPEG quality and a ZLib level, and reports whichever
 * one applies to the chosen format. TiffIO maps native TIFF types to ImageType, checks buffers for
 * TIFF content, and routes grey, colour and binary images to the native writers, converting the
 * compression for each image kind. The overloads without a compression argument pick ZLib for grey
 * images and CCITT Fax 4 for binary ones. JpegIO maps native JPEG types in the same way.
 */
#region imports

using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

#endregion

namespace BRAROZO.X4D.Imaging
{
    public class TiffParams
    {
        /// <summary>
        /// The compression format decides which of the two quality fields
        /// GetQualityForCurrentFormat returns.
        /// </summary>
        private CompressionFormat m_Compression;
        private int m_JpegQuality;
        private int m_ZLibLevel;
        public TiffParams()
        {
            // Construction goes through Reset, so new and reset objects share the same defaults.
            Reset();
        }
        public void Reset()
        {
            m_Compression = CompressionFormat.ComprDefault;
            m_JpegQuality = DefaultJpegQuality;
            m_ZLibLevel = DefaultZLibCompressionLevel;
        }
        public int GetQualityForCurrentFormat()
        {
            // Only GreyJpeg uses the JPEG quality. Every other format, including the default
            // ComprDefault, gets the ZLib level; after Reset that is -1.
            if (m_Compression == CompressionFormat.GreyJpeg)
            {
                return m_JpegQuality;
            }
            else
            {
                return m_ZLibLevel;
            }
        }

        public CompressionFormat Compression
        {
            get
            {
                return m_Compression;
            }
            set
            {
                m_Compression = value;
            }
        }
        public int JpegQuality
        {
            get
            {
                return m_JpegQuality;
            }
            set
            {
                m_JpegQuality = value;
            }
        }
        public int ZLibCompressionLevel
        {
            get
            {
                return m_ZLibLevel;
            }
            set
            {
                m_ZLibLevel = value;
            }
        }
        public static CompressionFormat DefaultCompression
        {
            get
            {
                return CompressionFormat.ComprDefault;
            }
        }
        public static int DefaultJpegQuality
        {
            get
            {
                return 75;
            }
        }
        public static int DefaultZLibCompressionLevel
        {
            get
            {
                // The default overloads below pass this value unchanged as the quality argument.
                return -1;
            }
        }
    }
    static internal partial class TiffIO
    {
        #region Type inspection

        /// <summary>
        /// Returns the image type a tiff buffer would be read as.
        /// </summary>
        /// <returns>
        /// an ImageType value or ImageType.Unkown but never ImageType.Any
        /// </returns>
        static internal ImageType TiffType(CharBuffer buffer)
        {
            unsafe
            {
                // Native colour TIFFs become ImageColor. Any type outside the three listed becomes
                // Unkown.
                switch (Module1.GetTiffType(buffer.GetNative()))
                {
                    case CITiffIO.ETiffType.TiffBinary:
                        return ImageType.ImageBin;
                    case CITiffIO.ETiffType.TiffGrey:
                        return ImageType.ImageGrey;
                    case CITiffIO.ETiffType.TiffColor:
                        return ImageType.ImageColor;
                    default:
                        return ImageType.Unkown;
                }
            }
        }

        /// <summary>
        /// checks whether buffer holds a Tiff file
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        static internal bool IsTiff(CharBuffer buffer)
        {
            unsafe
            {
                // The check runs on the native buffer pointer, which is null when the CharBuffer
                // holds no native data.
                return Module1.CTiff_CIsTiff(buffer.GetNative());
            }
        }
        #endregion

        #region Writing a single image to Tiff

        static internal unsafe void ImageToTiffFile(CIImageGrey* imageGrey, string filePath)
        {
            // Grey images default to ZLib compression at the default level.
            ImageToTiffFile(imageGrey, filePath, CompressionFormat.ComprZLIB, TiffParams.DefaultZLibCompressionLevel);
        }

        static internal unsafe void ImageToTiffFile(CIImage* image, string filePath)
        {
            // Binary images default to CCITT Fax 4, and the default ZLib level is still passed as
            // the quality value.
            ImageToTiffFile(image, filePath, CompressionFormat.BinCCITTFax4, TiffParams.DefaultZLibCompressionLevel);
        }

        static internal unsafe void AppendImageToTiff(CIImageColour* imageColor, CITiffWrapper* tiff, CompressionFormat compressionFormat, int comprQuality)
        {
            // The compression format is converted together with the image kind, so the conversion
            // knows whether it serves a colour, grey or binary image.
            CITiffIO.ETiffCompression comprMode = Module1.ToTiffCompression(
                compressionFormat, ImageType.ImageColor);
            Module1.WriteImageToTiff(imageColor, tiff, comprMode, comprQuality);
        }

        static internal unsafe void AppendImageToTiff(CIImageGrey* imageGrey, CITiffWrapper* tiff, CompressionFormat compressionFormat, int comprQuality)
        {
            CITiffIO.ETiffCompression eComprMode = Module1.ToTiffCompression(
                compressionFormat, ImageType.ImageGrey);
            Module1.WriteImageToTiff(imageGrey, tiff, eComprMode, comprQuality);
        }

        static internal unsafe void AppendImageToTiff(CIImage* image, CITiffWrapper* tiff, CompressionFormat compressionFormat, int comprQuality)
        {
            CITiffIO.ETiffCompression eComprMode = Module1.ToTiffCompression(
                compressionFormat, ImageType.ImageBin);
            Module1.WriteImageToTiff(image, tiff, eComprMode, comprQuality);
        }

        static internal unsafe CharBuffer ImageToTiffBuffer(CIImageGrey* imageGrey)
        {
            return ImageToTiffBuffer(imageGrey, CompressionFormat.ComprZLIB, TiffParams.DefaultZLibCompressionLevel);
        }

        static internal unsafe CharBuffer ImageToTiffBuffer(CIImage* image)
        {
            return ImageToTiffBuffer(image, CompressionFormat.BinCCITTFax4, TiffParams.DefaultZLibCompressionLevel);
        }
        #endregion

        #region Writing a a vector of images to Tiff
        static internal unsafe CharBuffer ImageVecToTiffBuffer(CIImageGreyVec* imageGreyVec)
        {
            // Image vectors use the same defaults as single images: ZLib for grey and CCITT Fax 4
            // for binary.
            return ImageVecToTiffBuffer(imageGreyVec, CompressionFormat.ComprZLIB, TiffParams.DefaultZLibCompressionLevel);
        }
        static internal unsafe CharBuffer ImageVecToTiffBuffer(CIImageVec* imageVec)
        {
            return ImageVecToTiffBuffer(imageVec, CompressionFormat.BinCCITTFax4, TiffParams.DefaultZLibCompressionLevel);
        }
        #endregion
    }

    static internal class JpegIO
    {
        static internal unsafe ImageType JpegType(CharBuffer buffer)
        {
            // Only greyscale and colour JPEG types are recognized, and anything else gives Unkown.
            // A JPEG is never reported as ImageBin.
            switch (Module1.CJpeg_Type(buffer.GetNative()))
            {
                case CIJPegIO.EJPegType.JpegGreyscale:
                    return ImageType.ImageGrey;
                case CIJPegIO.EJPegType.JpegColor:
                    return ImageType.ImageColor;
                default:
                    return ImageType.Unkown;
            }
        }
    }
}
