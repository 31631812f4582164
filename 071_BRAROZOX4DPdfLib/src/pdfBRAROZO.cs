using System;
using System.Drawing;
using System.IO;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Linq;
using System.IO.MemoryMappedFiles;
using F = System.IO.File;
using FM = System.IO.FileMode;
using FA = System.IO.FileAccess;
using FS = System.IO.FileShare;


namespace BRAROZO.X4D.PdfLib
{
    #region Utils Classes

    static class DefineConstants
    {
        // Annotation flags.
        public const int annotFlagHidden = 0x0002;
        public const int annotFlagPrint = 0x0004;
        public const int annotFlagNoView = 0x0020;

        // Form field flags.
        public const int fieldFlagReadOnly = 1 << 0;
        public const int fieldFlagRequired = 1 << 1;
        public const int fieldFlagNoExport = 1 << 2;
        public const int fieldFlagMultiline = 1 << 12;
        public const int fieldFlagPassword = 1 << 13;
        public const int fieldFlagNoToggleToOff = 1 << 14;
        public const int fieldFlagRadio = 1 << 15;
        public const int fieldFlagPushbutton = 1 << 16;
        public const int fieldFlagCombo = 1 << 17;
        public const int fieldFlagEdit = 1 << 18;
        public const int fieldFlagSort = 1 << 19;
        public const int fieldFlagFileSelect = 1 << 20;
        public const int fieldFlagMultiSelect = 1 << 21;
        public const int fieldFlagDoNotSpellCheck = 1 << 22;
        public const int fieldFlagDoNotScroll = 1 << 23;
        public const int fieldFlagComb = 1 << 24;
        public const int fieldFlagRichText = 1 << 25;
        public const int fieldFlagRadiosInUnison = 1 << 25;
        public const int fieldFlagCommitOnSelChange = 1 << 26;

        // Field quadding.
        public const int fieldQuadLeft = 0;
        public const int fieldQuadCenter = 1;
        public const int fieldQuadRight = 2;

        // Magic constant from the PDF spec.
        public const double bezierCircle = 0.55228475;

        // Number of base 14 fonts and font substitutions.
        public const int nBuiltinFonts = 14;
        public const int nBuiltinFontSubsts = 12;

        // Max unicode nSearchlength for a glyph name component.
        public const int maxUnicodeString = 8;

        // Size of the CMap cache.
        public const int cMapCacheSize = 4;

        /// <summary>
        /// Each tag is its four ASCII characters read as a big-endian int. For example, 't' 't' 'c'
        /// 'f' is 0x74 0x74 0x63 0x66.
        /// </summary>
        public const int ttcfTag = 0x74746366; // 'ttcf'
        public const int cmapTag = 0x636d6170; // 'cmap'
        public const int glyfTag = 0x676c7966; // 'glyf'
        public const int headTag = 0x68656164; // 'head'
        public const int hheaTag = 0x68686561; // 'hhea'
        public const int hmtxTag = 0x686d7478; // 'hmtx'
        public const int locaTag = 0x6c6f6361; // 'loca'
        public const int nameTag = 0x6e616d65; // 'name'
        public const int os2Tag = 0x4f532f32; // 'OS/2'
        public const int postTag = 0x706f7374; // 'post'

        public const int nT42Tables = 11;
        public const int t42HeadTable = 3;
        public const int t42LocaTable = 6;
        public const int t42GlyfTable = 2;
        public const int t42VheaTable = 9;
        public const int t42VmtxTable = 10;

        public const int type1CMaxBlueValues = 14;
        public const int type1CMaxOtherBlues = 10;
        public const int type1CMaxStemSnap = 12;

        public const int funcMaxInputs = 32;
        public const int funcMaxOutputs = 32;

        // Sampled function constants.
        public const int sampledFuncMaxInputs = 16;

        // PostScript function constants.
        public const int recursionLimit = 8;
        public const int psStackSize = 100;

        public const int PATH_MAX = 1024;

        public const int maxArgs = 33;

        public const double M_PI = Math.PI;

        // Function dict max depth (to avoid infinite loops).
        public const int functionMaxDepth = 6;

        // Axial shading max splits (to avoid excessive recursion).
        public const int axialMaxSplits = 256;

        // Radial shading max splits (to avoid excessive recursion).
        public const int radialMaxSplits = 256;

        // Gouraud shading max recursion.
        public const int gouraudMaxDepth = 6;

        // Pattern dictionary nesting depth.
        public const int patchMaxDepth = 6;

        // Size of color comp array for GfxColor (DeviceN color space has
        // the max number of color components).
        public const int gfxColorComp1 = 65536;

        // Nesting depth for PDF color spaces.
        public const int colorSpaceRecursionLimit = 8;

        // These are platform but not UI dependant.
        public const int xpdfKeyCodeTab = 0x1000;
        public const int xpdfKeyCodeReturn = 0x1001;
        public const int xpdfKeyCodeEnter = 0x1002;
        public const int xpdfKeyCodeBackspace = 0x1003;
        public const int xpdfKeyCodeInsert = 0x1004;
        public const int xpdfKeyCodeDelete = 0x1005;
        public const int xpdfKeyCodeHome = 0x1006;
        public const int xpdfKeyCodeEnd = 0x1007;
        public const int xpdfKeyCodePgUp = 0x1008;
        public const int xpdfKeyCodePgDn = 0x1009;
        public const int xpdfKeyCodeLeft = 0x100a;
        public const int xpdfKeyCodeRight = 0x100b;
        public const int xpdfKeyCodeUp = 0x100c;
        public const int xpdfKeyCodeDown = 0x100d;
        public const int xpdfKeyCodeF1 = 0x1100;

        public const int xpdfKeyCodeF35 = 0x1122;
        public const int xpdfKeyCodeMousePress1 = 0x2001;
        public const int xpdfKeyCodeMousePress2 = 0x2002;
        public const int xpdfKeyCodeMousePress3 = 0x2003;
        public const int xpdfKeyCodeMousePress4 = 0x2004;
        public const int xpdfKeyCodeMousePress5 = 0x2005;
        public const int xpdfKeyCodeMousePress6 = 0x2006;
        public const int xpdfKeyCodeMousePress7 = 0x2007;
        public const int xpdfKeyCodeMousePress32 = 0x2020;

        public const int xpdfKeyCodeMouseRelease1 = 0x2101;
        public const int xpdfKeyCodeMouseRelease2 = 0x2102;
        public const int xpdfKeyCodeMouseRelease3 = 0x2103;
        public const int xpdfKeyCodeMouseRelease4 = 0x2104;
        public const int xpdfKeyCodeMouseRelease5 = 0x2105;
        public const int xpdfKeyCodeMouseRelease6 = 0x2106;
        public const int xpdfKeyCodeMouseRelease7 = 0x2107;
        public const int xpdfKeyCodeMouseRelease32 = 0x2120;

        public const int xpdfKeyModNone = 0;

        public const int xpdfKeyContextAny = 0;

        public const int cidToUnicodeCacheSize = 4;
        public const int unicodeToUnicodeCacheSize = 4;

        /// <summary>
        /// These are declared long because the values exceed int.MaxValue. They sit at the top of
        /// the 32-bit range, clear of ordinary decoded values.
        /// </summary>
        public const long jbig2HuffmanLOW = 0xfffffffd;
        public const long jbig2HuffmanOOB = 0xfffffffe;
        public const long jbig2HuffmanEOT = 0xffffffff;

        // Number of JPX context types.
        public const int jpxNContexts = 19;

        // Context types.
        public const int jpxContextSigProp = 0;

        public const int jpxContextSign = 9;

        public const int jpxContextMagRef = 14;

        public const int jpxContextRunLength = 17;

        public const int jpxContextUniform = 18;

        // Bit plane coding pass types.
        public const int jpxPassSigProp = 0;

        public const int jpxPassMagRef = 1;

        public const int jpxPassCleanup = 2;

        //------------------------------------------------------------------------

        // JPEG 2000 inverse transform constants
        public const double idwtAlpha = -1.586134342059924;
        public const double idwtBeta = -0.052980118572961;
        public const double idwtGamma = 0.882911075530934;
        public const double idwtDelta = 0.443506852043971;
        public const double idwtKappa = 1.230174104914001;

        // Color compatibility transformation values.
        public const int fracBits = 16;

        // Token buffer size (used when scanning object stream idx).
        public const int tokBufSize = 128;

        // OCG visibility policies.
        public const int ocPolicyAllOn = 1;

        public const int ocPolicyAnyOn = 2;

        public const int ocPolicyAnyOff = 3;

        public const int ocPolicyAllOff = 4;

        // Maximum depth of nested visibility expressions.
        public const int visibilityExprRecursionLimit = 50;

        // Maximum nested marked content depth for display nodeset.
        public const int displayNodeRecursionLimit = 50;

        // Flags returned by Page::checkPageSlice.
        public const int zoomPage = -1;

        /// <summary>
        /// Both flags are negative, so they cannot be mistaken for a zoom percentage such as
        /// defZoom (125).
        /// </summary>
        public const int zoomWidth = -2;

        // Default zoom if unspecified in UI.
        public const int defZoom = 125;

        // Page separator width in continuous mode
        public const int continuousModePageSpacing = 3;

        // Flags for edges completely outside this tile, used to
        // memory-map X Window pixmap tiles.  These are powers of two
        // (rather than an enumeration) because the client might want a
        // bitmask to keep track of all four directions.
        public const int pdfCoreTileTopEdge = 1;

        public const int pdfCoreTileBottomEdge = 2;

        public const int pdfCoreTileLeftEdge = 4;

        public const int pdfCoreTileRightEdge = 8;

        public const int pdfCoreTileTopSpace = 16;

        public const int pdfCoreTileBottomSpace = 32;

        // Page history size.
        public const int pdfHistorySize = 50;

        //------------------------------------------------------------------------
        public const int headerSearchSize = 1024; // read this many bytes at beginning of
                                    //   file to look for '%PDF'

        //------------------------------------------------------------------------
        // Number of object types
        //------------------------------------------------------------------------

        public const int numObjTypes = 14;

        //------------------------------------------------------------------------
        // Rasterization slices
        //------------------------------------------------------------------------

        // When possible (Splash::fillPath ==> SplashXPathScanner::getNextSpan ==> SplashXPathScanIterator::init and Splash::clipAALine) and even in multiple threads, height of buffer will be increased for that number of bytes 
        public const int rasterizationSliceSize = 20000000;

        //------------------------------------------------------------------------
        // DevicePixel
        //------------------------------------------------------------------------

        public const int psProcessCyan = 1;

        public const int psProcessMagenta = 2;

        public const int psProcessYellow = 4;

        public const int psProcessBlack = 8;

        /// <summary>
        /// This is the union of the four single-ink flags: 1 | 2 | 4 | 8 = 15.
        /// </summary>
        public const int psProcessCMYK = 15;

        // Max size of Type 3 font cache.
        public const int splashOutT3FontCacheSize = 8;

        //------------------------------------------------------------------------

        // Number of entries, and associativity, of the Type3 font cache.
        // * The 'size' value must be a power of two.
        // * The Splash::fonts array must have at least 'size' entries.
        public const int type3FontCacheAssoc = 8;

        public const int type3FontCacheMaxSets = 8;

        //------------------------------------------------------------------------
        // Stream buffer size
        //------------------------------------------------------------------------

        // Size of the file stream buffer.
        public const int fileStreamBufSize = 256;

        //------------------------------------------------------------------------
        // Flate filter constants.
        //------------------------------------------------------------------------

        // Flate output window length.
        public const int flateWindow = 32768;

        // Huffman decoding table constant.
        public const int flateMaxHuffman = 15;

        // Max code length for length/dist/code length tables.
        public const int flateMaxCodeLenCodes = 19;

        // Max number of $flateMaxLitCodes and $flateMaxDistCodes codes.
        public const int flateMaxLitCodes = 288;

        /// <summary>
        /// Literal/length codes number 288 and distance codes number 30. Table arrays sized from
        /// these must hold every code a block can declare.
        /// </summary>
        public const int flateMaxDistCodes = 30;

        //------------------------------------------------------------------------

        public const int SEEK_SET = 0;  /* Seek from beginning of file.  */
        public const int SEEK_CUR = 1;  /* Seek from current position.  */
        public const int SEEK_END = 2;  /* Seek from end of file.  */

        //------------------------------------------------------------------------
        // constants
        //------------------------------------------------------------------------

        // DCT filter constants
        public const int dctCos1 = 4017;   // cos(pi/16)
        public const int dctSin1 = 799;    // sin(pi/16)
        public const int dctCos3 = 3406;   // cos(3*pi/16)
        public const int dctSin3 = 2276;   // sin(3*pi/16)
        public const int dctCos6 = 1567;   // cos(6*pi/16)
        public const int dctSin6 = 3784;   // sin(6*pi/16)
        /// <summary>
        /// Like the cosine and sine values above, these are fixed-point with 4096 as one. For
        /// example, sqrt(2) × 4096 ≈ 5793 and cos(pi/16) × 4096 ≈ 4017.
        /// </summary>
        public const int dctSqrt2 = 5793;   // sqrt(2)
        public const int dctSqrt1d2 = 2896;   // sqrt(2) / 2
        public const int dctCrToR = 91881;
        public const int dctCbToG = -22553;
        public const int dctCrToG = -46802;
        public const int dctCbToB = 116130;
        public const int dctClipOffset = 256;

        //------------------------------------------------------------------------
        // constants
        //------------------------------------------------------------------------

        // Text pool growth increment - must be a power of two.
        public const int textPoolStep = 4;

        // Minimum inter-word spacing, as a fraction of the font size.
        public const double minWordBreakSpace = 0.1;

        // Minimum separation between two adjacent glyphs in a word
        // (duplicates will be removed only if closer than this), as a
        // fraction of the font size.
        public const double minDupBreakOverlap = 0.2;

        // Inter-line spacing must be smaller than this (larger things are
        // treated as block boundaries).
        public const double maxLineSpacingDelta = 1.5;

        // Maximum primary font size delta for two chars in the same block.
        public const double maxBlockFontSizeDelta1 = 0.05;

        // Maximum secondary font size delta for two chars in the same block.
        public const double maxBlockFontSizeDelta2 = 0.6;

        // Max primary font size delta for two chars in the same block, if
        // either one is a superscript or subscript.
        public const double maxBlockFontSizeDelta3 = 0.2;

        // Max font size delta for two chars in the same line.
        public const double maxWordFontSizeDelta = 0.05;

        // The area of overlap of two lines must be at least this fraction
        // of the area of the smaller one.
        public const double maxIntraLineDelta = 0.5;

        // Minimum inter-word spacing, as a fraction of the font size.
        public const double minWordSpacing = 0.15;

        // Maximum inter-word spacing, as a fraction of the font size.
        public const double maxWordSpacing = 1.5;

        // Minimum inter-column spacing, as a fraction of the font size.
        public const double minColSpacing1 = 0.3;

        // Minimum spacing between columns with a gutter spanning the page,
        // as a fraction of the font size.
        public const double minColSpacing2 = 1.0;

        // Maximum column/line spacing ratio.
        public const double maxBlockSpacing = 2.5;

        // Minimum character spacing, as a fraction of the font size.
        public const double minCharSpacing = -0.2;

        // Maximum character spacing, as a fraction of the font size.
        public const double maxCharSpacing = 0.03;

        // Max character spacing, as a multiple of font size -- character
        // spacings larger than this value are ignored in preserveLayout
        // mode.
        public const double maxWideCharSpacingMul = 1.3;

        // Off-by-N widths (e.g., mismatches between character widths and
        // used character spacings) larger than this are ignored in
        // preserveLayout mode.
        public const double maxWideCharSpacing = 0.4;

        // Additional constants...
        public const double dupMaxPriDelta = 0.1;

        public const double dupMaxSecDelta = 0.2;

        public const int maxUnderlineWidth = 3;

        public const int minUnderlineGap = -2;

        public const int maxUnderlineGap = 4;

        public const int underlineSlack = 1;

        public const int hyperlinkSlack = 2;

        //------------------------------------------------------------------------
        // constants
        //------------------------------------------------------------------------

        // Max unicode map cache size.
        public const int unicodeMapCacheSize = 4;

        //------------------------------------------------------------------------
        // constants
        //------------------------------------------------------------------------

        public const int maxExtCode = 16;

        //------------------------------------------------------------------------
        public const int xrefSearchSize = 20 * 1024;     // read this many bytes at end of
                                              //   file to look for 'startxref'

        //------------------------------------------------------------------------
        // Permission bits
        //------------------------------------------------------------------------

        // Default permissions.
        public const int defPermFlags = 0xfffc;


        /// <summary>
        /// The arrays are pinned for the native call so the garbage collector cannot move them. The
        /// sign of the result follows memcmp. A null or empty array gives a null pointer.
        /// </summary>
        internal static unsafe int CompareBuffers(byte[] buffer1, int offset1, byte[] buffer2, int offset2, int count)
        {
            fixed (byte* p1 = buffer1)
            {
                fixed (byte* p2 = buffer2)
                {
                    int d = NativeMethods.memcmp(
                        new IntPtr((void*)(p1 + offset1)),
                        new IntPtr((void*)(p2 + offset2)),
                        count);

                    return d;
                }
            }
        }

        /// <summary>
        /// Offsets count int elements, because pointer arithmetic on int* advances four bytes per
        /// step.
        /// </summary>
        internal static unsafe int CompareBuffers(int[] buffer1, int offset1, int[] buffer2, int offset2, int count)
        {
            fixed (int* p1 = buffer1)
            {
                fixed (int* p2 = buffer2)
                {
                    int d = NativeMethods.memcmp(
                        new IntPtr((void*)(p1 + offset1)),
                        new IntPtr((void*)(p2 + offset2)),
                        count);

                    return d;
                }
            }
        }
    }

    #endregion

    #region PDF Base Classes

    /// <summary>
    /// Dictionary of a PDF object. Values are stored as copies, and indirect references are
    /// resolved through xref only when a value is read with lookup or getVal.
    /// </summary>
    [Serializable]
    class Dict
    {
        private XRef xref;
        private Dictionary<string, PdfObject> entries;

        /// <summary>
        /// Returns null, not a null object, for a missing key. The public lookups turn that into a
        /// null object.
        /// </summary>
        private PdfObject find(string key)
        {
            if (entries.ContainsKey(key))
                return entries[key];

            return null;
        }

        public Dict(XRef xrefA)
        {
            xref = xrefA;
            entries = new Dictionary<string, PdfObject>();
        }

        public int getLength() { return entries.Count; }

        /// <summary>
        /// Stores a copy, so the caller keeps its own val. Adding an existing key replaces the
        /// earlier value and does not add a second entry.
        /// </summary>
        public void add(String key, PdfObject val)
        {
            PdfObject copyVal;
            copyVal = new PdfObject();
            val.copy(copyVal);

            if (entries.ContainsKey(key))
            {
                entries[key] = copyVal;
            }
            else
            {
                entries.Add(key, copyVal);
            }
        }

        /// <summary>
        /// False when Type is missing, is not a name, or names something else.
        /// </summary>
        public bool istype(string type)
        {
            PdfObject obj;
            return (obj = find("Type")) != null && obj.isName(type);
        }

        public PdfObject lookup(string key, PdfObject obj)
        {
            return lookup(key, obj, 0);
        }

        /// <summary>
        /// Resolves an indirect reference through xref and writes the result into obj. A missing
        /// key leaves obj as a null object. recursion is passed through to fetch.
        /// </summary>
        public PdfObject lookup(string key, PdfObject obj, int recursion)
        {
            PdfObject temp;
            return (temp = find(key)) != null ? temp.fetch(xref, obj, recursion) : obj.initNull();
        }

        /// <summary>
        /// Like lookup, but an indirect reference is returned as the reference itself, without
        /// being resolved.
        /// </summary>
        public PdfObject lookupNF(string key, PdfObject obj)
        {
            PdfObject temp;
            return (temp = find(key)) != null ? temp.copy(obj) : obj.initNull();
        }

        /// <summary>
        /// ElementAt enumerates the dictionary from the start, so a loop over every index costs
        /// O(n²). The order follows the enumeration order of the Dictionary, and an index outside
        /// 0..getLength()-1 throws.
        /// </summary>
        public string getKey(int i)
        {
            return entries.ElementAt(i).Key;
        }

        /// <summary>
        /// Resolves indirect references in the same way as lookup. getValNF returns them
        /// unresolved.
        /// </summary>
        public PdfObject getVal(int i, PdfObject obj)
        {
            return entries.ElementAt(i).Value.fetch(xref, obj);
        }

        public PdfObject getValNF(int i, PdfObject obj)
        {
            return entries.ElementAt(i).Value.copy(obj);
        }

        public void setXRef(XRef xrefA)
        {
            xref = xrefA;
        }

    }

    /// <summary>
    /// Writes diagnostics. Every message goes to the trace listeners, and to standard error too
    /// unless the global parameters ask for quiet output.
    /// </summary>
    class Error
    {
        internal enum ErrorCategory
        {
            errSyntaxWarning, errSyntaxError, errConfig, errCommandLine, errIO,
            errNotAllowed, errUnimplemented, errInternal
        }

        /// <summary>
        /// Indexed by (int)ErrorCategory, so this must stay in the same order as the enum.
        /// </summary>
        static readonly string[] errorCategoryNames = new string[]
        {
            "Syntax Warning", "Syntax Error", "Config Error", "Command Line Error",
            "I/O Error", "Permission Error", "Unimplemented Feature", "Internal Error"
        };

        internal static string errorbuf = "";
        internal static bool ebit = false;
        internal static bool reconstructed = false;

        /// <summary>
        /// format goes through string.Format with the current culture, so literal braces in it must
        /// be doubled. Calls that pass no arguments bind to the plain string overload instead.
        /// </summary>
        internal static void error(ErrorCategory category, int pos, string format, params object[] objs)
        {
            string msg = string.Format(format, objs);
            error(category, pos, msg);
        }

        internal static void error(ErrorCategory category, int pos, string msg)
        {
            // Trace output is written before the quiet check, so it is produced even in quiet
            // mode.
            System.Diagnostics.Trace.WriteLine(
                string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} ({1:D}) {2}", errorCategoryNames[(int)category], pos, msg));

            if (GlobalParams.globalParams != null &&
                GlobalParams.globalParams.getErrQuiet())
                return;

            // A negative pos means the message has no file offset, and the position field is left
            // out.
            if (pos >= 0)
            {
                Console.Error.WriteLine("{0} ({1:D}) {2}", errorCategoryNames[(int)category], pos, msg);
            }
            else
            {
                Console.Error.WriteLine("{0} {1}", errorCategoryNames[(int)category], msg);
            }
            Console.Error.Flush();
        }
    }

    /// <summary>
    /// Common base of all byte streams. getChar and lookChar return 0 to 255 for data and -1 at end
    /// of data.
    /// </summary>
    [Serializable]
    abstract class MyStream
    {
        internal enum eStreamKind
        {
            strFile,
            strASCIIHex,
            strASCII85,
            strLZW,
            strRunLength,
            strCCITTFax,
            strDCT,
            strFlate,
            strJBIG2,
            strJPX,
            strWeird     // internal-use streams
        }

        internal enum CryptAlgorithm
        {
            cryptRC4,
            cryptAES,
            cryptAES256
        }

        internal enum StreamColorSpaceMode
        {
            streamCSNone,
            streamCSDeviceGray,
            streamCSDeviceRGB,
            streamCSDeviceCMYK
        }

        public abstract eStreamKind getKind();

        public abstract void reset();
        public abstract void close();

        // Get next char from stream;
        public abstract int getChar();

        // Peek at next char in stream.
        public abstract int lookChar();

        // Get next char from stream without using the predictor.
        // This is only used by StreamPredictor.
        public virtual int getRawChar()
        {
            // Only predictor streams override this. Elsewhere it reports an internal error and
            // returns -1, as at end of data.
            Error.error(Error.ErrorCategory.errInternal, -1, "Called getRawChar() on non-predictor stream");
            return -1;
        }

        // Get next block of bytes from the stream.  Fills <buf> with up
        // to <size> bytes, and returns the number of bytes read.
        // Returns 0 at EOF.
        public virtual int getBlock(ref byte[] buf, int size)
        {
            // Reads one byte at a time through getChar, so it stops at the first -1. The count
            // returned is below size only at end of data, and buf must hold at least size bytes.
            int n;
            int a = 0;
            for (; a < size; ++a)
            {
                if ((n = getChar()) == -1)
                {
                    break;
                }
                buf[a] = (byte)n;
            }
            return a;
        }

        /// <summary>
        /// Reads at most size - 1 bytes into buf. CR, LF or CRLF ends the line, and the terminator
        /// is consumed but not stored. Bytes past the last one written keep their earlier contents,
        /// because no length or terminator is written.
        /// </summary>
        public virtual byte[] getLine(ref byte[] buf, int size)
        {
            // Returns null when the stream is already exhausted or size is negative, so an empty
            // final line is not reported as a line.
            if (lookChar() == -1 || size < 0)
            {
                return null;
            }

            for (int a = 0; a < size - 1; ++a)
            {
                int b = getChar();
                if (b == -1 || b == '\n')
                {
                    break;
                }
                // A lone CR ends the line as well. A following LF is consumed only if it comes
                // directly after the CR.
                if (b == '\r')
                {
                    if ((b = lookChar()) == '\n')
                    {
                        getChar();
                    }
                    break;
                }
                buf[a] = (byte)b;
            }
            return buf;
        }

        public abstract int getPos();
        public abstract void setPos(int pos);
        public abstract void setPos(int pos, int dir);

        // Returns an empty string if the filter can be used in a PS/PDF
        // file, or a message string if not.
        public virtual string getPSFilter(int psLevel, string indent)
        {
            return "";
        }

        public abstract bool isBinary();
        public abstract bool isBinary(bool last);

        // Return the BaseStream at the start of this stream chain.
        public abstract BaseStream getBaseStream();

        // Return the stream immediately after the undecoded stream data
        // (i.e., the stream before any DecryptStream or ASCIIZ filters).
        // This is intended to be used with encoder streams created by
        // StreamPredictor or FilterStream constructors.  If this creates
        // any additional FilterStream objects, this version must be
        // overridden to a pass-through call.
        public abstract MyStream getUndecodedStream();

        // Return this stream's dictionary (or NULL if <this> doesn't have
        // a dictionary).
        public abstract Dict getDict();

        // Is this an encoding filter?
        public virtual bool isEncoder()
        {
            return false;
        }

        // Get image parameters which are defined by the stream contents.
        public virtual void getImageParams(ref int bitsPerComponent, MyStream.StreamColorSpaceMode csMode)
        {
        } 
        // Get info about the next stream.  This returns non-NULL only for
        // filtering streams: ASCIIHexStream, ASCII85Stream,
        // RunLengthStream, LZWStream, and FlateStream.
        public virtual MyStream getNextStream()
        {
            return null;
        }

        // Add filters to this stream according to the parameters in <dict>.
        // Returns the new stream.
        public MyStream addFilters(PdfObject dict)
        {
            // Builds the decode chain for a stream dictionary. Each filter wraps the previous
            // result, so with /Filter [/A85 /Fl] the ASCII85 layer reads the raw bytes and Flate
            // reads its output. The return value is the outermost stream, or this when no filter
            // is given.
            PdfObject obj1 = new PdfObject();
            PdfObject obj2 = new PdfObject();
            PdfObject params1 = new PdfObject();
            PdfObject params2 = new PdfObject();
            MyStream str = this;
            int i;
            // The full key is tried first. The abbreviated key is used only when the full one is
            // missing or null.
            dict.dictLookup("Filter", obj1);
            if (obj1.isNull())
            {
                obj1.Free();
                dict.dictLookup("F", obj1);
            }
            dict.dictLookup("DecodeParms", params1);
            if (params1.isNull())
            {
                params1.Free();
                dict.dictLookup("DP", params1);
            }
            // A single name takes params1 as it stands, whether it is a dictionary, null or
            // anything else.
            if (obj1.isName())
            {
                str = makeFilter(obj1.getName(), str, ref params1);
            }
            else if (obj1.isArray())
            {
                // Filter i is paired with DecodeParms element i. An index past the end of the
                // params array gives null params.
                for (i = 0; i < obj1.arrayGetLength(); ++i)
                {
                    obj1.arrayGet(i, obj2);
                    // When Filter is an array but DecodeParms is not, every filter gets null
                    // params. This holds even if DecodeParms is a single dictionary.
                    if (params1.isArray())
                    {
                        params1.arrayGet(i, params2);
                    }
                    else
                    {
                        params2.initNull();
                    }
                    if (obj2.isName())
                    {
                        str = makeFilter(obj2.getName(), str, ref params2);
                    }
                    else
                    {
                        // A non-name entry still lets later filters in the array be applied, but
                        // they wrap the EOFStream.
                        Error.error(Error.ErrorCategory.errSyntaxError, getPos(), "Bad filter name");
                        str = new EOFStream(str);
                    }
                    obj2.Free();
                    params2.Free();
                }
            }
            else if (!obj1.isNull())
            {
                // Any other Filter type is reported, and the stream is returned with no filters
                // applied.
                Error.error(Error.ErrorCategory.errSyntaxError, getPos(), "Bad 'Filter' attribute in stream");
            }
            obj1.Free();
            params1.Free();
            return str;
        }

        /// <summary>
        /// Wraps str in the decoder named by name. Names are compared ordinally and are
        /// case-sensitive, and both the full and the abbreviated forms are accepted. Parameters
        /// that are missing, or are not of the expected type, fall back silently to the defaults
        /// set in each branch.
        /// </summary>
        private MyStream makeFilter(string name, MyStream str, ref PdfObject params1)
        {
            int predictor;
            int columns;
            int colors;
            int bits;
            int early;
            int encoding;
            bool endOfLine, byteAlign, endOfBlock, black;
            int columns1, rows;
            int colorXform;
            PdfObject globals = new PdfObject();
            PdfObject obj = new PdfObject();

            // ASCIIHexDecode filter
            if (name.Equals("ASCIIHexDecode") || name.Equals("AHx"))
            {
                str = new ASCIIHexStream(str);

                // ASCII85Decode filter
            }
            else if (name.Equals("ASCII85Decode") || name.Equals("A85"))
            {
                str = new ASCII85Stream(str);

                // LZWDecode filter
            }
            else if (name.Equals("LZWDecode") || name.Equals("LZW"))
            {
                // Defaults used when DecodeParms is absent: predictor 1, one column, one colour, 8
                // bits and EarlyChange 1.
                predictor = 1;
                columns = 1;
                colors = 1;
                bits = 8;
                early = 1;
                if (params1.isDict())
                {
                    params1.dictLookup("Predictor", obj);
                    if (obj.isInt()) { predictor = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("Columns", obj);
                    if (obj.isInt()) { columns = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("Colors", obj);
                    if (obj.isInt()) { colors = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("BitsPerComponent", obj);
                    if (obj.isInt()) { bits = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("EarlyChange", obj);
                    if (obj.isInt()) { early = obj.getInt(); }
                    obj.Free();
                }
                str = new LZWStream(str, predictor, columns, colors, bits, early);

                // RunLengthDecode filter
            }
            else if (name.Equals("RunLengthDecode") || name.Equals("RL"))
            {
                str = new RunLengthStream(str);

                // CCITTFaxDecode filter
            }
            else if (name.Equals("CCITTFaxDecode") || name.Equals("CCF"))
            {
                // Defaults: K = 0, 1728 columns, Rows 0, EndOfBlock true, and BlackIs1 false.
                encoding = 0;
                endOfLine = false;
                byteAlign = false;
                columns = 1728;
                rows = 0;
                endOfBlock = true;
                black = false;
                if (params1.isDict())
                {
                    params1.dictLookup("K", obj);
                    if (obj.isInt()) { encoding = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("EndOfLine", obj);
                    if (obj.isBool()) { endOfLine = obj.getBool(); }
                    obj.Free();
                    params1.dictLookup("EncodedByteAlign", obj);
                    if (obj.isBool()) { byteAlign = obj.getBool(); }
                    obj.Free();
                    params1.dictLookup("Columns", obj);
                    if (obj.isInt()) { columns = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("Rows", obj);
                    if (obj.isInt()) { rows = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("EndOfBlock", obj);
                    if (obj.isBool()) { endOfBlock = obj.getBool(); }
                    obj.Free();
                    params1.dictLookup("BlackIs1", obj);
                    if (obj.isBool()) { black = obj.getBool(); }
                    obj.Free();
                }
                str = new CCITTFaxStream(str, encoding, endOfLine, byteAlign,
                    columns, rows, endOfBlock, black);

                // DCTDecode filter
            }
            else if (name.Equals("DCTDecode") || name.Equals("DCT"))
            {
                // -1 means ColorTransform was not given. Any integer found is passed through
                // unchecked.
                colorXform = -1;
                if (params1.isDict())
                {
                    if (params1.dictLookup("ColorTransform", obj).isInt())
                    {
                        colorXform = obj.getInt();
                    }
                    obj.Free();
                }
                str = new DCTStream(str, colorXform);

                // FlateDecode filter
            }
            else if (name.Equals("FlateDecode") || name.Equals("Fl"))
            {
                predictor = 1;
                columns = 1;
                colors = 1;
                bits = 8;
                if (params1.isDict())
                {
                    params1.dictLookup("Predictor", obj);
                    if (obj.isInt()) { predictor = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("Columns", obj);
                    if (obj.isInt()) { columns = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("Colors", obj);
                    if (obj.isInt()) { colors = obj.getInt(); }
                    obj.Free();
                    params1.dictLookup("BitsPerComponent", obj);
                    if (obj.isInt()) { bits = obj.getInt(); }
                    obj.Free();
                }
                str = new FlateStream(str, predictor, columns, colors, bits);

                // JBIG2Decode filter
            }
            else if (name.Equals("JBIG2Decode"))
            {
                // Without a params dictionary, globals stays a fresh object and is passed as it
                // is.
                if (params1.isDict())
                {
                    params1.dictLookup("JBIG2Globals", globals);
                }
                str = new JBIG2Stream(str, globals);
                globals.Free();

                // JPXDecode filter
            }
            else if (name.Equals("JPXDecode"))
            {
                str = new JPXStream(str);

                // unknown filter
            }
            else
            {
                // An unknown filter is reported, and the stream is wrapped in an EOFStream rather
                // than returned undecoded.
                Error.error(Error.ErrorCategory.errSyntaxError, getPos(),
                    string.Format(System.Globalization.CultureInfo.InvariantCulture, "Unknown filter '{0}'", name));
                str = new EOFStream(str);
            }

            return str;
        }
    }

    /// <summary>
    /// Base class for streams that decode another stream. Position and dictionary queries go to the
    /// wrapped stream, so getPos reports an offset in the encoded data, not the decoded data.
    /// </summary>
    [Serializable]
    abstract class FilterStream : MyStream
    {
        protected MyStream str;

        public FilterStream(MyStream strA)
        {
            str = strA;
        }

        public override void close()
        {
            str.close();
        }

        public override int getPos() { return str.getPos(); }

        public override void setPos(int pos) { setPos(pos, 0); }
        /// <summary>
        /// Decoded data cannot be positioned. The call only reports an internal error and leaves
        /// the state unchanged.
        /// </summary>
        public override void setPos(int pos, int dir)
        {
            Error.error(Error.ErrorCategory.errInternal, -1, "Called setPos() on FilterStream");
        }

        public override BaseStream getBaseStream()
        {
            return str.getBaseStream();
        }

        public override MyStream getUndecodedStream()
        {
            return str.getUndecodedStream();
        }

        public override Dict getDict()
        {
            return str.getDict();
        }

        /// <summary>
        /// Returns the stream being decoded, which lets a caller walk the chain one filter at a
        /// time.
        /// </summary>
        public override MyStream getNextStream()
        {
            return str;
        }
    }

    class DecryptStream : FilterStream
    {
        /// <summary>
        /// All three states share offset 0, and only the one that matches algo is ever read or
        /// written.
        /// </summary>
        [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
        struct Decryptstate
        {
            [FieldOffset(0)]
            public Decrypt.DecryptRC4State rc4;
            [FieldOffset(0)]
            public Decrypt.DecryptAESState aes;
            [FieldOffset(0)]
            public Decrypt.DecryptAES256State aes256;
        }

        private MyStream.CryptAlgorithm algo;
        private int objKeyLength;
        private byte[] objKey = new byte[32];
        private Decryptstate state = new Decryptstate();

        /// <summary>
        /// Derives the per-object key from the file key. objKey holds 32 bytes, so keyLength may be
        /// at most 27 for RC4 (keyLength + 5 bytes written), 23 for AES (keyLength + 9) and 32 for
        /// AES-256. A larger value overruns the array.
        /// </summary>
        public DecryptStream(MyStream strA, byte[] fileKey,
          MyStream.CryptAlgorithm algoA, int keyLength,
          int objNum, int objGen)
        : base(strA)
        {
            int i;

            algo = algoA;

            // The first keyLength bytes are the file key as given. The object number and
            // generation are appended after them.
            for (i = 0; i < keyLength; ++i)
            {
                objKey[i] = fileKey[i];
            }

            switch (algo)
            {

                case MyStream.CryptAlgorithm.cryptRC4:
                    state.rc4 = new Decrypt.DecryptRC4State();
                    // Appends the low three bytes of objNum and the low two bytes of objGen, low
                    // byte first. For objNum 0x012345 and objGen 0 the appended bytes are 45 23 01
                    // 00 00.
                    objKey[keyLength] = (byte)(objNum & 0xff);
                    objKey[keyLength + 1] = (byte)((objNum >> 8) & 0xff);
                    objKey[keyLength + 2] = (byte)((objNum >> 16) & 0xff);
                    objKey[keyLength + 3] = (byte)(objGen & 0xff);
                    objKey[keyLength + 4] = (byte)((objGen >> 8) & 0xff);
                    // The MD5 digest overwrites the start of objKey in place, so only the first 16
                    // bytes are meaningful afterwards.
                    Decrypt.md5(objKey, keyLength + 5, objKey);
                    // The usable key is keyLength + 5 bytes, capped at the 16-byte digest. A
                    // 5-byte file key gives a 10-byte object key, and a 16-byte file key gives 16.
                    if ((objKeyLength = keyLength + 5) > 16)
                    {

                        objKeyLength = 16;
                    }
                    break;

                case MyStream.CryptAlgorithm.cryptAES:
                    state.aes = new Decrypt.DecryptAESState();
                    objKey[keyLength] = (byte)(objNum & 0xff);
                    objKey[keyLength + 1] = (byte)((objNum >> 8) & 0xff);
                    objKey[keyLength + 2] = (byte)((objNum >> 16) & 0xff);
                    objKey[keyLength + 3] = (byte)(objGen & 0xff);
                    objKey[keyLength + 4] = (byte)((objGen >> 8) & 0xff);
                    // Four extra bytes follow the object and generation bytes for AES only. They
                    // are part of the hashed input but do not count towards objKeyLength.
                    objKey[keyLength + 5] = 0x73;  // s
                    objKey[keyLength + 6] = 0x41;  // A
                    objKey[keyLength + 7] = 0x6c;  // l
                    objKey[keyLength + 8] = 0x54;  // T
                    Decrypt.md5(objKey, keyLength + 9, objKey);
                    if ((objKeyLength = keyLength + 5) > 16)
                    {

                        objKeyLength = 16;
                    }
                    break;

                // AES-256 uses the file key directly, with no per-object hashing, so objNum and
                // objGen are ignored.
                case MyStream.CryptAlgorithm.cryptAES256:
                    state.aes256 = new Decrypt.DecryptAES256State();
                    objKeyLength = keyLength;
                    break;
            }
        }

        public override MyStream.eStreamKind getKind()
        {
            return MyStream.eStreamKind.strWeird;
        }

        public override void reset()
        {
            // The underlying stream is rewound first, because the AES cases read the first 16
            // bytes from it straight away.
            str.reset();
            switch (algo)
            {

                // RC4 is restarted from the key on every reset, so decryption always begins at the
                // first byte of the data.
                case MyStream.CryptAlgorithm.cryptRC4:
                    state.rc4.x = state.rc4.y = 0;
                    Decrypt.rc4InitKey(objKey, objKeyLength, state.rc4.state);
                    // -1 marks the one-byte lookahead slot as empty.
                    state.rc4.buf = -1;
                    break;

                case MyStream.CryptAlgorithm.cryptAES:
                    Decrypt.aesKeyExpansion(state.aes, objKey, objKeyLength);
                    // The first 16 bytes of an AES stream are the CBC initialisation vector, not
                    // content, so they are consumed here and never returned.
                    for (int i = 0; i < 16; ++i)
                    {
                        state.aes.cbc[i] = (byte)str.getChar();
                    }
                    // bufIdx == 16 means the plaintext buffer is empty, so the next getChar or
                    // lookChar decrypts a fresh block.
                    state.aes.bufIdx = 16;
                    break;

                case MyStream.CryptAlgorithm.cryptAES256:
                    Decrypt.aes256KeyExpansion(state.aes256, objKey, objKeyLength);
                    for (int i = 0; i < 16; ++i)
                    {
                        state.aes256.cbc[i] = (byte)str.getChar();
                    }
                    state.aes256.bufIdx = 16;
                    break;
            }
        }

        /// <summary>
        /// Returns the next decrypted byte, or -1 at end of data. It must follow a reset, which
        /// sets up the key schedule and the IV.
        /// </summary>
        public override int getChar()
        {
            byte[] blk = new byte[16];
            int c = -1;

            switch (algo)
            {

                case MyStream.CryptAlgorithm.cryptRC4:
                    // A byte already decrypted by lookChar sits in buf. Decrypting another here
                    // would advance the RC4 keystream twice for the same position.
                    if (state.rc4.buf == -1)
                    {
                        c = str.getChar();
                        if (c != -1)
                        {
                            state.rc4.buf = Decrypt.rc4DecryptByte(state.rc4.state, ref state.rc4.x, ref state.rc4.y, (byte)c);
                        }
                    }

                    // Consumes the lookahead, leaving the slot empty. At end of input buf stays
                    // -1, so -1 is returned.
                    c = state.rc4.buf;
                    state.rc4.buf = -1;
                    break;

                case MyStream.CryptAlgorithm.cryptAES:
                    // Only whole 16-byte blocks are decrypted. If the input ends partway through a
                    // block, the bytes read so far are dropped and -1 is returned.
                    if (state.aes.bufIdx == 16)
                    {
                        for (int i = 0; i < 16; ++i)
                        {
                            if ((c = str.getChar()) == -1)
                            {
                                return -1;
                            }
                            blk[i] = (byte)c;
                        }
                        // The last flag is true when no input follows this block. It tells the
                        // block decryptor that this is the final block.
                        Decrypt.aesDecryptBlock(state.aes, blk, str.lookChar() == -1);
                    }

                    // If the decrypted block yields no bytes, bufIdx is still 16, and that is
                    // reported as end of data.
                    if (state.aes.bufIdx == 16)
                    {
                        c = -1;
                    }
                    else
                    {
                        c = state.aes.buf[state.aes.bufIdx++];
                    }
                    break;

                case MyStream.CryptAlgorithm.cryptAES256:
                    if (state.aes256.bufIdx == 16)
                    {
                        for (int i = 0; i < 16; ++i)
                        {
                            if ((c = str.getChar()) == -1)
                            {
                                return -1;
                            }
                            blk[i] = (byte)c;
                        }
                        Decrypt.aes256DecryptBlock(state.aes256, blk, 0, str.lookChar() == -1);
                    }

                    if (state.aes256.bufIdx == 16)
                    {
                        c = -1;
                    }
                    else
                    {
                        c = state.aes256.buf[state.aes256.bufIdx++];
                    }
                    break;
            }

            return c;
        }

        /// <summary>
        /// Same as getChar, but the position does not advance. Repeated calls return the same byte
        /// until getChar consumes it.
        /// </summary>
        public override int lookChar()
        {
            byte[] blk = new byte[16];
            int c = -1;

            switch (algo)
            {

                case MyStream.CryptAlgorithm.cryptRC4:
                    if (state.rc4.buf == -1)
                    {
                        c = str.getChar();
                        if (c != -1)
                        {
                            state.rc4.buf = Decrypt.rc4DecryptByte(state.rc4.state, ref state.rc4.x, ref state.rc4.y, (byte)c);
                        }
                    }
                    // buf is not cleared here, so the following getChar returns this same byte.
                    c = state.rc4.buf;
                    break;

                case MyStream.CryptAlgorithm.cryptAES:
                    if (state.aes.bufIdx == 16)
                    {
                        for (int i = 0; i < 16; ++i)
                        {
                            if ((c = str.getChar()) == -1)
                            {
                                return -1;
                            }
                            blk[i] = (byte)c;
                        }
                        Decrypt.aesDecryptBlock(state.aes, blk, str.lookChar() == -1);
                    }

                    if (state.aes.bufIdx == 16)
                    {
                        c = -1;
                    }
                    else
                    {
                        // Unlike getChar, bufIdx is not incremented.
                        c = state.aes.buf[state.aes.bufIdx];
                    }
                    break;

                case MyStream.CryptAlgorithm.cryptAES256:
                    if (state.aes256.bufIdx == 16)
                    {
                        for (int i = 0; i < 16; ++i)
                        {
                            if ((c = str.getChar()) == -1)
                            {
                                return -1;
                            }
                            blk[i] = (byte)c;
                        }
                        Decrypt.aes256DecryptBlock(state.aes256, blk, 0, str.lookChar() == -1);
                    }

                    if (state.aes256.bufIdx == 16)
                    {
                        c = -1;
                    }
                    else
                    {
                        c = state.aes256.buf[state.aes256.bufIdx];
                    }
                    break;
            }

            return c;
        }

        public override bool isBinary()
        {
            return str.isBinary(true);
        }

        public override bool isBinary(bool last)
        {
            return str.isBinary(last);
        }

        /// <summary>
        /// Returns itself rather than delegating, so a chain walk stops at this layer and the
        /// decrypted bytes count as the undecoded data.
        /// </summary>
        public override MyStream getUndecodedStream()
        {
            return this;
        }
    }
    #endregion
}
