using System;
using BRAROZO.X4D.Imaging;

namespace BRAROZO.X4D.Imaging
{
    public enum ImageType { ImageEmpty = 0, ImageBin = 1, ImageGrey = 2, ImageColor = 3, Unkown = 4, Any = 5, GrayScale = ImageGrey }

    public enum FileFormat { Any = 0, Unknown, TiffAny, TiffBinary, TiffGrey, JpegAny, JpegGrey }

    public enum CompressionFormat { ComprDefault = 0, ComprNone, ComprLZW, ComprPACKBITS, ComprZLIB, BinCCITTRle, BinCCITTFax3, BinCCITTFax4, GreyJpeg }

    /// <summary>Layout of a pixel array: B_ = 1 bit per pixel (1 = black), G_ = 8 bit grey; ALIGN_n = row padding in bytes; LE/BE = byte order of the padding unit; L2R/R2L = bit order in a byte.</summary>
    public enum PixelArrayFormat
    {
        B_ALIGN_1_LE_L2R, B_ALIGN_1_LE_R2L, B_ALIGN_2_LE_L2R, B_ALIGN_2_LE_R2L, B_ALIGN_2_BE_L2R, B_ALIGN_2_BE_R2L, B_ALIGN_4_LE_L2R,
        G_ALIGN_1_L2R, G_ALIGN_1_LE_L2R, G_ALIGN_2_LE_L2R, G_ALIGN_4_L2R, G_ALIGN_4_LE_L2R,
        BlackWhite = B_ALIGN_1_LE_L2R, DPA_UINT8_C1 = G_ALIGN_1_L2R, GrayScale = B_ALIGN_4_LE_L2R, GrayScale2 = G_ALIGN_1_L2R,
        DraneLio2_PixelArrayFormat_BlackAsOne = B_ALIGN_1_LE_L2R, DraneLio2_PixelArrayFormat_White = B_ALIGN_1_LE_L2R, Format8BppPixels = G_ALIGN_1_L2R
    }
}
