/*
 * Declares managed enumerations with explicit numeric values. ImageOptions and IDRSLicense cast or
 * pass them to native calls where only the number matters, so changing a value changes what the
 * engine receives. Gaps in a sequence, such as EFileFormat skipping 4 and 7 to 9, mean a cast from
 * an unlisted number yields an unnamed value rather than an error. An unset field of any of these
 * types holds 0.
 */
namespace XExportExtension.InternalEnums
{
    enum EBookmarksMode : int
    {
        IDRS_BOOKMARKS_MODE_USER_DEFINED = 2,
        IDRS_BOOKMARKS_MODE_AUTOMATIC = 1,
        IDRS_BOOKMARKS_MODE_DISABLED = 0,
    }

    /// <summary>
    /// 0 is UNKNOWN, so an unset colour mode reads as UNKNOWN; COLOR is 3 although it is declared
    /// last.
    /// </summary>
    enum EColorMode : int
    {
        GREYSCALE = 2,
        BLACK_AND_WHITE = 1,
        UNKNOWN = 0,
        COLOR = 3,
    }

    enum EColumnMode : int
    {
        COLUMN_USE_INSERT_COLUMN_BREAKS = 2,
        COLUMN_USE = 1,
        COLUMN_IGNORE = 0,
    }

    enum ECompressionLevel : int
    {
        LEVEL_III = 3,
        LEVEL_II_b = 2,
        LEVEL_II_a = 1,
        LEVEL_I = 0,
    }

    enum ECsvSeparator : int
    {
        CSV_SEPARATOR_TAB = 2,
        CSV_SEPARATOR_SEMICOLON = 1,
        CSV_SEPARATOR_COMMA = 0,
    }

    /// <summary>
    /// Each landscape size is its portrait size plus 10, e.g. DOCUMENT_SIZE_A4 is 1 and
    /// DOCUMENT_SIZE_A4_LANDSCAPE is 11; an unset value means A3.
    /// </summary>
    enum EDocumentSize : int
    {
        DOCUMENT_SIZE_EXECUTIVE_LANDSCAPE = 19,
        DOCUMENT_SIZE_TABLOID_LANDSCAPE = 18,
        DOCUMENT_SIZE_LEGAL_LANDSCAPE = 17,
        DOCUMENT_SIZE_LETTER_LANDSCAPE = 16,
        DOCUMENT_SIZE_B5_LANDSCAPE = 15,
        DOCUMENT_SIZE_B4_LANDSCAPE = 14,
        DOCUMENT_SIZE_A6_LANDSCAPE = 13,
        DOCUMENT_SIZE_A5_LANDSCAPE = 12,
        DOCUMENT_SIZE_A4_LANDSCAPE = 11,
        DOCUMENT_SIZE_A3_LANDSCAPE = 10,
        DOCUMENT_SIZE_EXECUTIVE = 9,
        DOCUMENT_SIZE_TABLOID = 8,
        DOCUMENT_SIZE_LEGAL = 7,
        DOCUMENT_SIZE_LETTER = 6,
        DOCUMENT_SIZE_B5 = 5,
        DOCUMENT_SIZE_B4 = 4,
        DOCUMENT_SIZE_A6 = 3,
        DOCUMENT_SIZE_A5 = 2,
        DOCUMENT_SIZE_A4 = 1,
        DOCUMENT_SIZE_A3 = 0,
    }

    /// <summary>
    /// ImageOptions.FileFormat casts these by number, so IDRS_PNG reaches the native setter as 1.
    /// </summary>
    enum EFileFormat : int
    {
		IDRS_PDF = 11,
		IDRS_CUSTOM = 10,
		IDRS_JBIG_2 = 6,
		IDRS_JPEG_2000 = 5,
		IDRS_BMP = 3,
		IDRS_JPEG = 2,
		IDRS_PNG = 1,
		IDRS_TIFF = 0,
    }

    /// <summary>
    /// -1 marks no engine, leaving 0 for IDRS_ENGINE_OCR, which is therefore what an unset field
    /// holds.
    /// </summary>
    enum EIDRS_ENGINE : int
    {
		IDRS_ENGINE_NONE = -1,
		IDRS_ENGINE_BARCODE = 1,
		IDRS_ENGINE_OCR = 0,
    }

    enum EIDRS_EXPORT_TYPE : int
    {
		IDRS_EXPORT_FORMAT_XML_FMT = 2,
		IDRS_EXPORT_FORMAT_XML_LIGHT = 1,
		IDRS_EXPORT_FORMAT_XML = 0,
    }

    /// <summary>
    /// InitIDRS passes four of these to EnableExtension; -1 names no extension.
    /// </summary>
    enum EIDRS_EXTENSION : int
    {
		IDRS_FILE_EXTENSION_JPEG2000 = 16,
		IDRS_FILE_EXTENSION_JBIG2 = 15,
		IDRS_IMAGE_FILE_EXTENSION_JPEG = 14,
		IDRS_DOCUMENT_OUTPUT_LITE_EXTENSION_EDITABLE_RTF = 13,
		IDRS_DOCUMENT_OUTPUT_LITE_EXTENSION_SEARCHABLE_PDF = 12,
		IDRS_DOCUMENT_OUTPUT_JPEG2000_EXTENSION = 11,
		IDRS_DOCUMENT_OUTPUT_IHQC_EXTENSION = 10,
		IDRS_PREPRO_EXTENSION_ADVANCED_PREPRO = 9,
		IDRS_OCR_EXTENSION_ARABIC = 8,
		IDRS_OCR_EXTENSION_HAND_WRITE = 7,
		IDRS_OCR_EXTENSION_BANKING_FONTS = 6,
		IDRS_OCR_EXTENSION_HEBREW = 5,
		IDRS_OCR_EXTENSION_ASIAN = 4,
		IDRS_BARCODE_EXTENSION_DATAMATRIX = 3,
		IDRS_BARCODE_EXTENSION_ENGINE_EVO_I = 2,
		IDRS_BARCODE_EXTENSION_QRCODE = 1,
		IDRS_BARCODE_EXTENSION_PDF417 = 0,
		IDRS_EXTENSION_NONE = -1,
    }

    /// <summary>
    /// Only 2 and 4 are named; InitIDRS uses IDRS_LICENSE_CUSTOM_SOFTWARE for every module it sets
    /// up.
    /// </summary>
    enum EIDRS_LICENSE_TYPE : int
    {
        IDRS_LICENSE_SOFTWARE = 4,
		IDRS_LICENSE_CUSTOM_SOFTWARE = 2,
    }

    /// <summary>
    /// IsModuleReady and the IDRSLicense constructor take these values; 5 to 9 have no name.
    /// </summary>
    enum EIDRS_MODULE : int
    {
        IDRS_MODULE_SNOWBOUND = 11,
		IDRS_MODULE_IMAGE_FILE = 10,
		IDRS_MODULE_DOCUMENT_OUTPUT_LITE = 4,
		IDRS_MODULE_DOCUMENT_OUTPUT = 3,
		IDRS_MODULE_PREPRO = 2,
		IDRS_MODULE_BARCODE = 1,
		IDRS_MODULE_OCR = 0,

    }

    enum EJpeg2000CompressionMode : int
    {
		JPEG2000_COMPRESSION_RATIO = 2,
		JPEG2000_TARGET_FILE_SIZE = 1,
		JPEG2000_QUALITY_FACTOR = 0,
    }

    enum ELayoutType : int
    {
		RECREATE_SRC_DOC = 2,
		RETAIN_WORD_AND_PARAGRAPH_FMT = 1,
		CREATE_BODY_TEXT = 0,
    }

    enum EMetadataType : int
    {
        DESCRIPTION = 10,
        COMMENT = 9,
        CATEGORY = 8,
        MANAGER = 7,
        COMPANY = 6,
        PRODUCER = 5,
        CREATOR = 4,
        KEYWORDS = 3,
        SUBJECT = 2,
        AUTHOR = 1,
        TITLE = 0,
    }

    /// <summary>
    /// TEXT is listed first, but the values are explicit, so declaration order changes no number.
    /// </summary>
    enum EOutputFormat : int
    {
        TEXT = 0,
        XLSX = 10,
        DOCX = 9,
        XPS = 8,
        OPENDOCUMENT_TEXT = 7,
        EXCELML = 6,
        WORDML = 5,
        CSV = 4,
        PDF = 3,
        RTF = 2,
        HTML = 1
    }

    /// <summary>
    /// Shares its numbering with EXpsType: image-text 0, text 1, text-image 2 and the IHQC variant
    /// 3.
    /// </summary>
    enum EPdfType : int
    {
        PDF_IMAGE_TEXT_IHQC = 3,
        PDF_TEXT_IMAGE = 2,
        PDF_TEXT = 1,
        PDF_IMAGE_TEXT = 0,
    }

    enum EPdfVersion : int
    {
        PDF_1_7_8 = 10,
        PDF_1_7_5 = 9,
        PDF_1_7_3 = 8,
        PDF_1_7_A2a = 7,
        PDF_1_7_A2b = 6,
        PDF_1_7 = 5,
        PDF_1_6 = 4,
        PDF_1_5 = 3,
        PDF_1_4_A1a = 2,
        PDF_1_4_A1b = 1,
        PDF_1_4 = 0,
    }

    /// <summary>
    /// Rises from 0 for the smallest output to 8 for the highest quality.
    /// </summary>
    enum EQualityFactor : int
    {
        MAXIMAL_QUALITY = 8,
        VERY_HIGH_QUALITY = 7,
        HIGH_QUALITY = 6,
        FAVOR_QUALITY_OVER_SIZE = 5,
        MEDIUM = 4,
        FAVOR_SIZE_OVER_QUALITY = 3,
        SMALL_SIZE = 2,
        VERY_SMALL_SIZE = 1,
        MINIMAL_SIZE = 0,
    }

    enum ERetainColorMode : int
    {
        RETAIN_COLOR_OF_TEXT_AND_BACKGROUND = 2,
        RETAIN_COLOR_OF_TEXT = 1,
        RETAIN_NO_COLOR = 0,
    }

    enum ESegmentationMode : int
    {
        DUALSTREAM = 2,
        BWHITE_AND_COLOR = 1,
        COLOR = 0,
    }

    /// <summary>
    /// An unset value is ANSI, since it is 0.
    /// </summary>
    enum ETextFormat : int
    {
        UTF16 = 2,
        UTF8 = 1,
        ANSI = 0,
    }

    enum EXpsType : int
    {
        XPS_IMAGE_TEXT_IHQC = 3,
        XPS_TEXT_IMAGE = 2,
        XPS_TEXT = 1,
        XPS_IMAGE_TEXT = 0
    }


}
