using System;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Flags enum: front and rear variants can be combined, e.g. FrontTIFF | RearTIFF = 17.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    [Flags]
    public enum XFileTypes
    {
        FrontTIFF = 1,
        FrontEXTJPEG = 2,
        FrontEXTTIFF = 4,
        FrontJPEG = 8,
        RearTIFF = 16,
        RearEXTJPEG = 32,
        RearEXTTIFF = 64,
        RearJPEG = 128,
        FrontEXTRAW = 256,
        RearEXTRAW = 512,
        // The worker's spellings: a binary page, or a binary page with its colour twin, or the colour page alone.
        FT_TIFF_CCITT4 = FrontTIFF, xTIF = FrontTIFF, FT_IMAGE_COLOR = FrontTIFF | FrontEXTJPEG, xTIFColor = FrontTIFF | FrontEXTJPEG, xTIFColorCoverPage = FrontEXTJPEG
    }

    /// <summary>
    /// Numbered from 1, unlike the COM-facing BinarizationModes, which is numbered from 0.
    /// </summary>
    public enum eXBinMode
    {
        Simple = 1,
        Extended = 2,
        X_BIN_DIRECT = Simple, X_BIN_Q3 = Extended
    }
}
