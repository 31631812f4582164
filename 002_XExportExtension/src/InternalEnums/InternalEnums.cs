namespace XExportExtension.InternalEnums
{
    /// <summary>
    /// The values in these enums are cast straight to and from native engine values, so no member
    /// may be renumbered.
    /// </summary>
    enum EBookmarksMode : int
    {
        IDRS_BOOKMARKS_MODE_USER_DEFINED = (int)2,
        IDRS_BOOKMARKS_MODE_AUTOMATIC = (int)1,
        IDRS_BOOKMARKS_MODE_DISABLED = (int)0,
    }

    /// <summary>
    /// Values are not in order: UNKNOWN is 0 and COLOR is 3, so the numbers cannot be read as a
    /// ranking of colour depth.
    /// </summary>
    enum EColorMode : int
    {
        GREYSCALE = (int)2,
        BLACK_AND_WHITE = (int)1,
        UNKNOWN = (int)0,
        COLOR = (int)3,
    }

    enum EColumnMode : int
    {
        COLUMN_USE_INSERT_COLUMN_BREAKS = (int)2,
        COLUMN_USE = (int)1,
        COLUMN_IGNORE = (int)0,
    }

    enum ECompressionLevel : int
    {
        LEVEL_III = (int)3,
        LEVEL_II_b = (int)2,
        LEVEL_II_a = (int)1,
        LEVEL_I = (int)0,
    }

    enum ECsvSeparator : int
    {
        CSV_SEPARATOR_TAB = (int)2,
        CSV_SEPARATOR_SEMICOLON = (int)1,
        CSV_SEPARATOR_COMMA = (int)0,
    }

    /// <summary>
    /// Each landscape size is its portrait size plus 10, for example A4 is 1 and A4 landscape is
    /// 11.
    /// </summary>
    enum EDocumentSize : int
    {
        DOCUMENT_SIZE_EXECUTIVE_LANDSCAPE = (int)19,
        DOCUMENT_SIZE_TABLOID_LANDSCAPE = (int)18,
        DOCUMENT_SIZE_LEGAL_LANDSCAPE = (int)17,
        DOCUMENT_SIZE_LETTER_LANDSCAPE = (int)16,
        DOCUMENT_SIZE_B5_LANDSCAPE = (int)15,
        DOCUMENT_SIZE_B4_LANDSCAPE = (int)14,
        DOCUMENT_SIZE_A6_LANDSCAPE = (int)13,
        DOCUMENT_SIZE_A5_LANDSCAPE = (int)12,
        DOCUMENT_SIZE_A4_LANDSCAPE = (int)11,
        DOCUMENT_SIZE_A3_LANDSCAPE = (int)10,
        DOCUMENT_SIZE_EXECUTIVE = (int)9,
        DOCUMENT_SIZE_TABLOID = (int)8,
        DOCUMENT_SIZE_LEGAL = (int)7,
        DOCUMENT_SIZE_LETTER = (int)6,
        DOCUMENT_SIZE_B5 = (int)5,
        DOCUMENT_SIZE_B4 = (int)4,
        DOCUMENT_SIZE_A6 = (int)3,
        DOCUMENT_SIZE_A5 = (int)2,
        DOCUMENT_SIZE_A4 = (int)1,
        DOCUMENT_SIZE_A3 = (int)0,
    }

    /// <summary>
    /// Values 4 and 7 to 9 are unused; casting them to this enum gives a value with no named
    /// member.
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
    /// NONE is -1 so it cannot clash with any engine index, which starts at 0.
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
    /// NONE is -1 so it cannot clash with a real extension index.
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
    /// Only values 2 and 4 are defined; other numbers have no named member here.
    /// </summary>
    enum EIDRS_LICENSE_TYPE : int
    {
        IDRS_LICENSE_SOFTWARE = 4,
		IDRS_LICENSE_CUSTOM_SOFTWARE = 2,
    }

    /// <summary>
    /// Values 5 to 9 are unused, so the numbering has gaps.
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
    /// TEXT is 0 and the other formats run 1 to 10, so the members are not listed in numeric order.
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

    enum EPdfType : int
    {
        PDF_IMAGE_TEXT_IHQC = 3,
        PDF_TEXT_IMAGE = 2,
        PDF_TEXT = 1,
        PDF_IMAGE_TEXT = 0,
    }

    enum EPdfVersion : int
    {
        PDF_1_7_8 = (int)10,
        PDF_1_7_5 = (int)9,
        PDF_1_7_3 = (int)8,
        PDF_1_7_A2a = (int)7,
        PDF_1_7_A2b = (int)6,
        PDF_1_7 = (int)5,
        PDF_1_6 = (int)4,
        PDF_1_5 = (int)3,
        PDF_1_4_A1a = (int)2,
        PDF_1_4_A1b = (int)1,
        PDF_1_4 = (int)0,
    }

    /// <summary>
    /// Ascending values trade file size for quality, from 0 for the smallest file to 8 for the best
    /// quality.
    /// </summary>
    enum EQualityFactor : int
    {
        MAXIMAL_QUALITY = (int)8,
        VERY_HIGH_QUALITY = (int)7,
        HIGH_QUALITY = (int)6,
        FAVOR_QUALITY_OVER_SIZE = (int)5,
        MEDIUM = (int)4,
        FAVOR_SIZE_OVER_QUALITY = (int)3,
        SMALL_SIZE = (int)2,
        VERY_SMALL_SIZE = (int)1,
        MINIMAL_SIZE = (int)0,
    }

    enum ERetainColorMode : int
    {
        RETAIN_COLOR_OF_TEXT_AND_BACKGROUND = (int)2,
        RETAIN_COLOR_OF_TEXT = (int)1,
        RETAIN_NO_COLOR = (int)0,
    }

    enum ESegmentationMode : int
    {
        DUALSTREAM = (int)2,
        BWHITE_AND_COLOR = (int)1,
        COLOR = (int)0,
    }

    enum ETextFormat : int
    {
        UTF16 = (int)2,
        UTF8 = (int)1,
        ANSI = (int)0,
    }

    enum EXpsType : int
    {
        XPS_IMAGE_TEXT_IHQC = 3,
        XPS_TEXT_IMAGE = 2,
        XPS_TEXT = 1,
        XPS_IMAGE_TEXT = 0
    }


}
