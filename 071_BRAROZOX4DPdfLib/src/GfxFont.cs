/*
 * Describes PDF fonts: the abstract GfxFont holds the fields every font shares, and makeFont reads
 * a font dictionary, calls getFontType to settle the type from the Subtype entries and the sniffed
 * embedded data, then builds a Gfx8BitFont or GfxCIDFont. locateFont then decides where glyph data
 * comes from, trying the embedded stream, resident PostScript names, font files found by name,
 * system fonts and finally substitutes, and returns a GfxFontLoc describing the choice, or null.
 * readFontDescriptor and readToUnicodeCMap are protected helpers that fill metrics and a
 * code-to-Unicode map from the dictionary, and readEmbFontFile loads the embedded stream's bytes.
 * The static tables map alias names to standard names and list the substitute names indexed by
 * style bits.
 */
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.PdfLib
{
    using DOCText;

    /// <summary>
    /// Holds free functions and lookup tables shared by the font classes. base14FontMap pairs each
    /// alias, in comma and hyphen style variants, with a standard Base-14 name; entries are listed
    /// in ordinal order of the alias, and every Symbol style variant maps to plain Symbol.
    /// locateFont computes base14SubstFonts indices 0 through 11 only (at most 8 + 2 + 1), so the
    /// Symbol and ZapfDingbats entries at 12 and 13 are not chosen there.
    /// </summary>
    internal static class GlobalMembersGfxFont
    {

        /// <summary>
        /// Adapter with the Reader.getCharDelegate shape, handed to FoFiIdentifier.identifyStream
        /// in getFontType so the identifier can pull bytes from a MyStream. data must be a MyStream
        /// or the cast throws InvalidCastException; the result is getChar's value, which the loops
        /// in this class treat as -1 at end of stream.
        /// </summary>
        internal static int readFromStream(object data)
        {
            return ((MyStream)data).getChar();
        }

        /// <summary>
        /// Orders width exceptions by the first code of their range, giving a negative, zero or
        /// positive result as w1 starts before, with or after w2, so it can serve as a sort
        /// comparison; last is ignored, so runs sharing a start compare equal.
        /// </summary>
        internal static int cmpWidthExcep(GfxFontCIDWidthExcep w1, GfxFontCIDWidthExcep w2)
        {
            return w1.first - w2.first;
        }

        /// <summary>
        /// Same ordering for the vertical exception runs, again comparing only first.
        /// </summary>
        internal static int cmpWidthExcepV(GfxFontCIDWidthExcepV w1, GfxFontCIDWidthExcepV w2)
        {
            return w1.first - w2.first;
        }

        //------------------------------------------------------------------------
        // Base14FontMapEntry
        //------------------------------------------------------------------------

        internal static Base14FontMapEntry[] base14FontMap = new Base14FontMapEntry[]
        {
            new Base14FontMapEntry("Arial", "Helvetica"),
            new Base14FontMapEntry("Arial,Bold", "Helvetica-Bold"),
            new Base14FontMapEntry("Arial,BoldItalic", "Helvetica-BoldOblique"),
            new Base14FontMapEntry("Arial,Italic", "Helvetica-Oblique"),
            new Base14FontMapEntry("Arial-Bold", "Helvetica-Bold"),
            new Base14FontMapEntry("Arial-BoldItalic", "Helvetica-BoldOblique"),
            new Base14FontMapEntry("Arial-BoldItalicMT", "Helvetica-BoldOblique"),
            new Base14FontMapEntry("Arial-BoldMT", "Helvetica-Bold"),
            new Base14FontMapEntry("Arial-Italic", "Helvetica-Oblique"),
            new Base14FontMapEntry("Arial-ItalicMT", "Helvetica-Oblique"),
            new Base14FontMapEntry("ArialMT", "Helvetica"),
            new Base14FontMapEntry("Courier", "Courier"),
            new Base14FontMapEntry("Courier,Bold", "Courier-Bold"),
            new Base14FontMapEntry("Courier,BoldItalic", "Courier-BoldOblique"),
            new Base14FontMapEntry("Courier,Italic", "Courier-Oblique"),
            new Base14FontMapEntry("Courier-Bold", "Courier-Bold"),
            new Base14FontMapEntry("Courier-BoldOblique", "Courier-BoldOblique"),
            new Base14FontMapEntry("Courier-Oblique", "Courier-Oblique"),
            new Base14FontMapEntry("CourierNew", "Courier"),
            new Base14FontMapEntry("CourierNew,Bold", "Courier-Bold"),
            new Base14FontMapEntry("CourierNew,BoldItalic", "Courier-BoldOblique"),
            new Base14FontMapEntry("CourierNew,Italic", "Courier-Oblique"),
            new Base14FontMapEntry("CourierNew-Bold", "Courier-Bold"),
            new Base14FontMapEntry("CourierNew-BoldItalic", "Courier-BoldOblique"),
            new Base14FontMapEntry("CourierNew-Italic", "Courier-Oblique"),
            new Base14FontMapEntry("CourierNewPS-BoldItalicMT", "Courier-BoldOblique"),
            new Base14FontMapEntry("CourierNewPS-BoldMT", "Courier-Bold"),
            new Base14FontMapEntry("CourierNewPS-ItalicMT", "Courier-Oblique"),
            new Base14FontMapEntry("CourierNewPSMT", "Courier"),
            new Base14FontMapEntry("Helvetica", "Helvetica"),
            new Base14FontMapEntry("Helvetica,Bold", "Helvetica-Bold"),
            new Base14FontMapEntry("Helvetica,BoldItalic", "Helvetica-BoldOblique"),
            new Base14FontMapEntry("Helvetica,Italic", "Helvetica-Oblique"),
            new Base14FontMapEntry("Helvetica-Bold", "Helvetica-Bold"),
            new Base14FontMapEntry("Helvetica-BoldItalic", "Helvetica-BoldOblique"),
            new Base14FontMapEntry("Helvetica-BoldOblique", "Helvetica-BoldOblique"),
            new Base14FontMapEntry("Helvetica-Italic", "Helvetica-Oblique"),
            new Base14FontMapEntry("Helvetica-Oblique", "Helvetica-Oblique"),
            new Base14FontMapEntry("Symbol", "Symbol"),
            new Base14FontMapEntry("Symbol,Bold", "Symbol"),
            new Base14FontMapEntry("Symbol,BoldItalic", "Symbol"),
            new Base14FontMapEntry("Symbol,Italic", "Symbol"),
            new Base14FontMapEntry("Times-Bold", "Times-Bold"),
            new Base14FontMapEntry("Times-BoldItalic", "Times-BoldItalic"),
            new Base14FontMapEntry("Times-Italic", "Times-Italic"),
            new Base14FontMapEntry("Times-Roman", "Times-Roman"),
            new Base14FontMapEntry("TimesNewRoman", "Times-Roman"),
            new Base14FontMapEntry("TimesNewRoman,Bold", "Times-Bold"),
            new Base14FontMapEntry("TimesNewRoman,BoldItalic", "Times-BoldItalic"),
            new Base14FontMapEntry("TimesNewRoman,Italic", "Times-Italic"),
            new Base14FontMapEntry("TimesNewRoman-Bold", "Times-Bold"),
            new Base14FontMapEntry("TimesNewRoman-BoldItalic", "Times-BoldItalic"),
            new Base14FontMapEntry("TimesNewRoman-Italic", "Times-Italic"),
            new Base14FontMapEntry("TimesNewRomanPS", "Times-Roman"),
            new Base14FontMapEntry("TimesNewRomanPS-Bold", "Times-Bold"),
            new Base14FontMapEntry("TimesNewRomanPS-BoldItalic", "Times-BoldItalic"),
            new Base14FontMapEntry("TimesNewRomanPS-BoldItalicMT", "Times-BoldItalic"),
            new Base14FontMapEntry("TimesNewRomanPS-BoldMT", "Times-Bold"),
            new Base14FontMapEntry("TimesNewRomanPS-Italic", "Times-Italic"),
            new Base14FontMapEntry("TimesNewRomanPS-ItalicMT", "Times-Italic"),
            new Base14FontMapEntry("TimesNewRomanPSMT", "Times-Roman"),
            new Base14FontMapEntry("TimesNewRomanPSMT,Bold", "Times-Bold"),
            new Base14FontMapEntry("TimesNewRomanPSMT,BoldItalic", "Times-BoldItalic"),
            new Base14FontMapEntry("TimesNewRomanPSMT,Italic", "Times-Italic"),
            new Base14FontMapEntry("ZapfDingbats", "ZapfDingbats")
        };

        //------------------------------------------------------------------------
        // font substitution
        //------------------------------------------------------------------------

        // index: bit 0 = Italic, bit 1 = Bold, bits 2-3 = family (0=Courier, 1=Helvetica, 2=Times)
        internal static string[] base14SubstFonts = new string[]
        {
            "Courier",
            "Courier-Oblique",
            "Courier-Bold",
            "Courier-BoldOblique",
            "Helvetica",
            "Helvetica-Oblique",
            "Helvetica-Bold",
            "Helvetica-BoldOblique",
            "Times-Roman",
            "Times-Italic",
            "Times-Bold",
            "Times-BoldItalic",
            "Symbol",
            "ZapfDingbats"
        };
    }

    /// <summary>
    /// One run of CIDs sharing a width that differs from the default; for example first 10, last
    /// 12, width 500 covers CIDs 10, 11 and 12.
    /// </summary>
    [Serializable]
    internal class GfxFontCIDWidthExcep
    {
        public int first, last;    // this range is inclusive: [first, last]
        public double width;
    }

    /// <summary>
    /// Vertical counterpart of GfxFontCIDWidthExcep: one inclusive CID run carrying height, vx and
    /// vy instead of a single width.
    /// </summary>
    [Serializable]
    class GfxFontCIDWidthExcepV
    {
        public int first, last;    // this range is inclusive: [first, last]
        public double height, vx, vy;
    }

    /// <summary>
    /// Default metrics plus horizontal and vertical exception runs for a CID font.
    /// </summary>
    [Serializable]
    class GfxFontCIDWidths
    {
        public double defWidth, defHeight, defVY;	// unscaled by 1/1000

        public GfxFontCIDWidthExcep[] exceps;	// unscaled by 1/1000
        public int nExceps;			// number of valid entries in exceps

        public GfxFontCIDWidthExcepV[] excepsV;	// unscaled by 1/1000
        public int nExcepsV;			// number of valid entries in excepsV
    }

    /// <summary>
    /// Result of locateFont, getExternalFont and locateBase14Font; locType says which of the fields
    /// apply, as the per-field notes show, and fontType records the type the located data was
    /// declared or identified as.
    /// </summary>
    [Serializable]
    class GfxFontLoc
    {


        public GfxFontLocType locType;		// location type
        public GfxFontType fontType;		// font type
        public PdfObject.Ref embFontID = new PdfObject.Ref();	// for gfxFontLocEmbedded
        public string path;		// for gfxFontLocExternal: font file path,
	                    //   for gfxFontLocResident: font file name
        public int fontNum;	// for gfxFontLocExternal: font number for TTC
        public string encoding;	// for gfxFontLocResident: font encoding
        public int wMode;			// for gfxFontLocResident: writing mode (0=horiz, 1=vert)
        public int substIdx;		// for 14 substitute fonts: index in base14SubstFonts

        /// <summary>
        /// Starts with no path or encoding and substIdx -1; locateFont overwrites substIdx only
        /// when it falls back to a Base-14 substitute, so -1 marks a location that is not such a
        /// substitute.
        /// </summary>
        public GfxFontLoc()
        {
            path = null;
            fontNum = 0;
            encoding = null;
            substIdx = -1;
        }
    }

    /// <summary>
    /// Base for every font kind. Within this class only the constructor and makeFont write ok, and
    /// both set it false.
    /// </summary>
    [Serializable]
    abstract class GfxFont
    {
        /// <summary>
        /// Resource name the font was referenced by; matches compares against it.
        /// </summary>
        protected string tag;			// PDF font tag
        protected PdfObject.Ref id = new PdfObject.Ref();				// PDF reference (used as a unique ID)
        protected string name;			// font name
        protected GfxFontType type;
        /// <summary>
        /// PDF font descriptor flag bits; readFontDescriptor defaults this to 2, the serif bit, and
        /// each is* test below reads a single bit.
        /// </summary>
        protected int flags;			// font descriptor flags
        /// <summary>
        /// Filled from the descriptor's FontName by readFontDescriptor; stays null when that entry
        /// is missing or not a name.
        /// </summary>
        protected string embFontName;	// name of embedded font
        /// <summary>
        /// num -1 means no embedded file; the value comes from getFontType through makeFont and is
        /// reset to -1 by readEmbFontFile when the stream is bad.
        /// </summary>
        protected PdfObject.Ref embFontID = new PdfObject.Ref();			// reference to embedded font file stream
        protected double[] fontMat = new double[6];		// font matrix
        /// <summary>
        /// Filled by readFontDescriptor with descriptor values multiplied by 0.001; slots the
        /// descriptor does not supply keep their previous value, 0 for a new array.
        /// </summary>
        protected double[] fontBBox = new double[4];		// font bounding box
        /// <summary>
        /// Set from MissingWidth and 0 when absent; stored as given, unlike ascent, descent and
        /// fontBBox, which are scaled by 0.001.
        /// </summary>
        protected double missingWidth;	// "default" width
        /// <summary>
        /// readFontDescriptor replaces ascent and descent only with values that pass its range
        /// checks, otherwise they keep their previous value.
        /// </summary>
        protected double ascent;		// max height above baseline
        protected double descent;		// max depth below baseline
        /// <summary>
        /// Callers read this through isOk; makeFont may clear it after construction.
        /// </summary>
        protected bool ok;

        protected bool isSymbol;

        // Call isOk() to check if the font is valid after constructing one.
        public GfxFont(string tagA, PdfObject.Ref idA, string nameA,
            GfxFontType typeA, PdfObject.Ref embFontIDA)
        {
            // Stores the identity fields only; ok starts false so the font reads as invalid until
            // something marks it valid, and embFontName stays null until readFontDescriptor finds
            // a FontName.
            ok = false;
            tag = tagA;
            id = idA;
            name = nameA;
            type = typeA;
            embFontID = embFontIDA;
            embFontName = null;
        }

        public bool isOk() { return ok; }

        public string Tag { get { return tag; } }
        public PdfObject.Ref ID { get { return id; } }

        // Does this font match the tag?
        public bool matches(string tagA) { return tag.CompareTo(tagA) == 0; }

        // Get font name.
        public string Name { get { return name; } }

        // Get font type.
        public GfxFontType Type { get { return type; } }
        /// <summary>
        /// locateFont branches on this result to choose between the 8-bit and CID search paths; the
        /// base answer is false.
        /// </summary>
        public virtual bool isCIDFont() { return false; }

        // Get the embedded font file ID.  Returns false if font is
        // not embedded.
        public bool getEmbeddedFontID(PdfObject.Ref embID)
        {
            // Writes both parts of the stored reference into embID; a num of -1, set by
            // getFontType when no font file entry is present or by readEmbFontFile on a bad
            // stream, makes the result false.
            embID.num = embFontID.num;
            embID.gen = embFontID.gen;
            return embFontID.num >= 0;
        }

        public string EmbeddedFontName { get { return embFontName; } }

        // Get font descriptor flags.
        public int Flags { get { return flags; } }
        /// <summary>
        /// Bit 0 of the flags; bit 1 is serif, bit 2 symbolic, bit 6 italic and bit 18 bold, the
        /// positions of the PDF font descriptor Flags entry. locateFont tests bits 0 and 1 directly
        /// when choosing a substitute.
        /// </summary>
        public bool isFixedWidth() { return !((flags & (1 << 0)) == 0); }
        public bool isSerif() { return !((flags & (1 << 1)) == 0); }
        public bool isSymbolic() { return !((flags & (1 << 2)) == 0); }
        public bool isItalic() { return !((flags & (1 << 6)) == 0); }
        public bool isBold() { return !((flags & (1 << 18)) == 0); }

        // Return the font matrix.
        public double[] FontMatrix { get { return fontMat; } }

        // Return the font bounding box.
        public double[] FontBBox { get { return fontBBox; } }

        // Return the ascent and descent values.
        public double Ascent { get { return ascent; } }
        public double Descent { get { return descent; } }
        public abstract int getNextChar(byte[] s, int offset, int len, out int code,
            int[] u, int uSize, out int uLen,
            out double dx, out double dy,
            out double ox, out double oy);

        // Create a new font, of type specified by the font dictionary.
        internal static GfxFont makeFont(XRef xref, string tagA, PdfObject.Ref idA, Dict fontDict)
        {
            // Reads BaseFont first and remembers whether it was a name, since the font object is
            // built either way and the name check is applied afterwards.
            string nameA;
            PdfObject.Ref embFontIDA = new PdfObject.Ref();
            GfxFontType typeA;
            GfxFont font;
            PdfObject obj1 = new PdfObject();

            // get base font name
            nameA = null;
            fontDict.lookup("BaseFont", obj1);
            bool missingName;
            if (obj1.isName())
            {
                nameA = obj1.getName();
                missingName = false;
            }
            else
            {
                missingName = true;
            }
            obj1.Free();

            // get embedded font ID and font type
            typeA = getFontType(xref, fontDict, ref embFontIDA);

            // create the font object
            font = null;
            // Relies on the GfxFontType enum listing every 8-bit type before fontCIDType0, so
            // anything from fontCIDType0 on becomes a GfxCIDFont; getExternalFont uses the same
            // split.
            if (typeA < GfxFontType.fontCIDType0)
            {
                font = new Gfx8BitFont(xref, tagA, idA, nameA, typeA, embFontIDA, fontDict);
            }
            else
            {
                font = new GfxCIDFont(xref, tagA, idA, nameA, typeA, embFontIDA, fontDict);
            }

            // only Type 3 fonts may lack a base font name
            if (font != null)
            {
                // A missing name disqualifies every type except Type 3; a TrueType font without
                // BaseFont is still constructed, but isOk then returns false.
                if (missingName && typeA != GfxFontType.fontType3)
                {
                    font.ok = false;
                }
            }
            // Callers detect failure through isOk on the returned font.
            return font;
        }

        // Return the writing mode (0=horizontal, 1=vertical).
        public virtual int WMode { get { return 0; } }

        /// <summary>
        /// Walks a fixed order of sources and returns the first that works: the embedded stream,
        /// then for PostScript output (ps true) the name passed straight through or a resident
        /// Base-14 name, then font files found by name, then system fonts, and finally substitutes
        /// chosen by style bits for 8-bit fonts or by character collection for CID fonts. Returns
        /// null for Type 3 fonts and when every step fails.
        /// </summary>
        public GfxFontLoc locateFont(XRef xref, bool ps)
        {
            GfxFontLoc fontLoc;
            GlobalParams.SysFontType sysFontType;
            string path, base14Name, substName;
            PSFontParam16 substParam;
            PdfObject embFontObj = new PdfObject();
            PdfObject obj1 = new PdfObject();

            // this is a Type 3 font
            if (type == GfxFontType.fontType3)
            {
                // Type 3 glyphs are defined inside the PDF itself, so there is no font file to
                // locate.
                return null;
            }

            int fontNum;
            // check for embedded font
            if (embFontID.num >= 0)
            {
                // The referenced object is fetched only to confirm it is a stream; a wrong type is
                // reported and the search carries on with the other sources instead of failing.
                bool useEmbeddedFont = true;
                embFontObj.initRef(embFontID.num, embFontID.gen);
                embFontObj.fetch(xref, obj1);
                if (!obj1.isStream())
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, "Embedded font PdfObject is wrong type");
                    useEmbeddedFont = false;
                }
                obj1.Free();
                embFontObj.Free();
                if (useEmbeddedFont)
                {
                    // For PostScript output each embedded format has its own setting; when it is
                    // off the embedded data is skipped and the font is located as if not embedded.
                    // Types not listed, such as plain fontCIDType0, keep useEmbeddedFont true.
                    if (ps)
                    {
                        switch (type)
                        {
                            case GfxFontType.fontType1:
                            case GfxFontType.fontType1C:
                            case GfxFontType.fontType1COT:
                                useEmbeddedFont = GlobalParams.globalParams.getPSEmbedType1();
                                break;
                            case GfxFontType.fontTrueType:
                            case GfxFontType.fontTrueTypeOT:
                                useEmbeddedFont = GlobalParams.globalParams.getPSEmbedTrueType();
                                break;
                            case GfxFontType.fontCIDType0C:
                            case GfxFontType.fontCIDType0COT:
                                useEmbeddedFont = GlobalParams.globalParams.getPSEmbedCIDPostScript();
                                break;
                            case GfxFontType.fontCIDType2:
                            case GfxFontType.fontCIDType2OT:
                                useEmbeddedFont = GlobalParams.globalParams.getPSEmbedCIDTrueType();
                                break;
                            default:
                                // do nothing
                                break;
                        }
                    }
                }
                if (useEmbeddedFont)
                {
                    fontLoc = new GfxFontLoc();
                    fontLoc.locType = GfxFontLocType.gfxFontLocEmbedded;
                    fontLoc.fontType = type;
                    // Only the reference is recorded here; the bytes are read by readEmbFontFile.
                    fontLoc.embFontID = embFontID;
                    return fontLoc;
                }
            }

            // pass the font name through to PostScript
            if (ps && !isCIDFont() && GlobalParams.globalParams.getPSFontPassthrough())
            {
                // With passthrough on, every 8-bit font is handed to PostScript by its own name as
                // a resident Type 1 font, so no later step runs for such fonts when ps is true.
                fontLoc = new GfxFontLoc();
                fontLoc.locType = GfxFontLocType.gfxFontLocResident;
                fontLoc.fontType = GfxFontType.fontType1;
                fontLoc.path = name;
                return fontLoc;
            }

            // check for a resident PDF Base-14 font
            if (ps && !isCIDFont() && ((Gfx8BitFont)this).base14 != null)
            {
                // Reached only for 8-bit fonts, which this code casts to Gfx8BitFont; the standard
                // name held in base14 becomes the resident font name.
                fontLoc = new GfxFontLoc();
                fontLoc.locType = GfxFontLocType.gfxFontLocResident;
                fontLoc.fontType = GfxFontType.fontType1;
                fontLoc.path = ((Gfx8BitFont)this).base14.base14Name;
                return fontLoc;
            }

            // look for an external font file mapped directly
            if ((path = GlobalParams.globalParams.findFontFile(name)) != null)
            {
                // A file found under the font's own name is used only if getExternalFont accepts
                // its format for the 8-bit or CID class as needed; otherwise the search moves on.
                if ((fontLoc = getExternalFont(path, isCIDFont())) != null)
                {
                    return fontLoc;
                }
            }

            // look for an external font file with a Base-14 name
            if (!ps && !isCIDFont() && ((Gfx8BitFont)this).base14 != null)
            {
                // For screen output (ps false) a Base-14 font can also be served from a file
                // registered under its standard name.
                base14Name = ((Gfx8BitFont)this).base14.base14Name;
                if ((path = GlobalParams.globalParams.findFontFile(base14Name)) != null)
                {
                    if ((fontLoc = getExternalFont(path, false)) != null)
                    {
                        return fontLoc;
                    }
                }
            }

            // look for a system font
            if ((path = GlobalParams.globalParams.findSystemFontFile(name,
                out sysFontType, out fontNum)) != null)
            {
                // System fonts for CID fonts must be TrueType or a TrueType collection and are
                // used as fontCIDType2 with fontNum picking the face; any other kind falls through
                // to the collection substitutes.
                if (isCIDFont())
                {
                    if (sysFontType == GlobalParams.SysFontType.sysFontTTF || sysFontType == GlobalParams.SysFontType.sysFontTTC)
                    {
                        fontLoc = new GfxFontLoc();
                        fontLoc.locType = GfxFontLocType.gfxFontLocExternal;
                        fontLoc.fontType = GfxFontType.fontCIDType2;
                        fontLoc.path = path;
                        fontLoc.fontNum = fontNum;
                        return fontLoc;
                    }
                }
                else
                {
                    // 8-bit fonts accept TrueType files as fontTrueType and PFA or PFB files as
                    // Type 1; any other system font kind falls through to the substitutes.
                    if (sysFontType == GlobalParams.SysFontType.sysFontTTF || sysFontType == GlobalParams.SysFontType.sysFontTTC)
                    {
                        fontLoc = new GfxFontLoc();
                        fontLoc.locType = GfxFontLocType.gfxFontLocExternal;
                        fontLoc.fontType = GfxFontType.fontTrueType;
                        fontLoc.path = path;
                        return fontLoc;
                    }
                    else if (sysFontType == GlobalParams.SysFontType.sysFontPFA || sysFontType == GlobalParams.SysFontType.sysFontPFB)
                    {
                        fontLoc = new GfxFontLoc();
                        fontLoc.locType = GfxFontLocType.gfxFontLocExternal;
                        fontLoc.fontType = GfxFontType.fontType1;
                        fontLoc.path = path;
                        fontLoc.fontNum = fontNum;
                        return fontLoc;
                    }
                }
            }

            if (!isCIDFont())
            {
                // look for a resident substitute PS font
                if (ps)
                {
                    // A resident substitute configured in GlobalParams for this exact font name is
                    // tried before the style-based choice.
                    if ((path = GlobalParams.globalParams.getPSResidentFont(name)) != null)
                    {
                        fontLoc = new GfxFontLoc();
                        fontLoc.locType = GfxFontLocType.gfxFontLocResident;
                        fontLoc.fontType = GfxFontType.fontType1;
                        fontLoc.path = path;
                        return fontLoc;
                    }
                }

                // try a Base-14 substitute font
                int idx;
                // Picks the family from flag bits with fixed width checked first: bit 0 gives
                // Courier (0), else bit 1 gives Times (8), else Helvetica (4); bold adds 2 and
                // italic 1. For flags 0x40042 (serif, italic, bold) idx is 8 + 2 + 1 = 11,
                // Times-BoldItalic.
                if ((flags & (1 << 0)) != 0) idx = 0;
                else if ((flags & (1 << 1)) != 0) idx = 8;
                else idx = 4;
                if (isBold()) idx += 2;
                if (isItalic()) ++idx;
                substName = GlobalMembersGfxFont.base14SubstFonts[idx];
                // PostScript output needs no file: the substitute is named as a resident font and
                // substIdx records which table entry was chosen.
                if (ps)
                {
                    Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Substituting font '{0:s}' for '{1:t}'",
                        GlobalMembersGfxFont.base14SubstFonts[idx], name);
                    fontLoc = new GfxFontLoc();
                    fontLoc.locType = GfxFontLocType.gfxFontLocResident;
                    fontLoc.fontType = GfxFontType.fontType1;
                    fontLoc.path = substName;
                    fontLoc.substIdx = idx;
                    return fontLoc;
                }
                // Screen output needs a real file for the substitute; without one, or if
                // getExternalFont rejects it, the 8-bit search ends with null.
                if ((path = GlobalParams.globalParams.findFontFile(substName)) != null)
                {
                    if ((fontLoc = getExternalFont(path, false)) != null)
                    {
                        Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Substituting font '{0:s}' for '{1:t}'",
                            GlobalMembersGfxFont.base14SubstFonts[idx], name);
                        fontLoc.substIdx = idx;
                        return fontLoc;
                    }
                }
                return null;
            }
            else
            {
                // look for a resident 16-bit PS font
                if (ps)
                {
                    // A CID font first checks a configured resident 16-bit font for its name and
                    // writing mode, copying the configured PostScript name, encoding and mode into
                    // the location.
                    if ((substParam = GlobalParams.globalParams.getPSResidentFont16(name, ((GfxCIDFont)this).WMode)) != null)
                    {
                        fontLoc = new GfxFontLoc();
                        fontLoc.locType = GfxFontLocType.gfxFontLocResident;
                        fontLoc.fontType = GfxFontType.fontCIDType0;
                        fontLoc.path = substParam.psFontName;
                        fontLoc.encoding = substParam.encoding;
                        fontLoc.wMode = substParam.wMode;
                        return fontLoc;
                    }
                }

                // look for a resident substitute PS font based on the collection
                if (ps)
                {
                    // Falls back from the font name to its character collection, with a warning
                    // that records the substitution.
                    if ((substParam = GlobalParams.globalParams.getPSResidentFontCC(((GfxCIDFont)this).getCollection(), ((GfxCIDFont)this).WMode)) != null)
                    {
                        Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Substituting font '{0:t}' for '{1:t}'", substParam.psFontName, name);
                        fontLoc = new GfxFontLoc();
                        fontLoc.locType = GfxFontLocType.gfxFontLocResident;
                        fontLoc.fontType = GfxFontType.fontCIDType0;
                        fontLoc.path = substParam.psFontName;
                        fontLoc.encoding = substParam.encoding;
                        fontLoc.wMode = substParam.wMode;
                        return fontLoc;
                    }
                }

                // try an external substitute font based on the collection
                if ((path = GlobalParams.globalParams.findCCFontFile(((GfxCIDFont)this).getCollection())) != null)
                {
                    // getExternalFont is asked for a CID-class format, so an 8-bit file registered
                    // for the collection is rejected and the method ends with null.
                    if ((fontLoc = getExternalFont(path, true)) != null)
                    {
                        Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Substituting font '{0:t}' for '{1:t}'", fontLoc.path, name);
                        return fontLoc;
                    }
                }
            }
            return null;
        }

        // Locate an external font file for a Base-14 font.
        internal static GfxFontLoc locateBase14Font(string base14Name)
        {
            // Looks up a file by the standard name and lets getExternalFont classify it as an
            // 8-bit font; null when no file is registered or its format does not fit.
            string path;

            if ((path = GlobalParams.globalParams.findFontFile(base14Name)) != null)
            {
                return getExternalFont(path, false);
            }
            return null;
        }

        // Read an embedded font file into a buffer.
        public byte[] readEmbFontFile(XRef xref, out int len)
        {
            // Reads the whole embedded stream into an array grown 4096 bytes at a time. The array
            // is usually longer than the data, so callers must use len rather than buf.Length: a
            // 5000-byte stream grows bufSize to 8192 and sets len to 5000. An empty stream yields
            // a null buffer with len 0.
            byte[] buf;
            PdfObject obj1 = new PdfObject();
            PdfObject obj2 = new PdfObject();
            obj1.initRef(embFontID.num, embFontID.gen);
            obj1.fetch(xref, obj2);
            if (!obj2.isStream())
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Embedded font file is not a stream");
                obj2.Free();
                obj1.Free();
                // Clearing num makes later getEmbeddedFontID calls return false and locateFont
                // skip the embedded branch.
                embFontID.num = -1;
                len = 0;
                return null;
            }
            MyStream str = obj2.getStream();
            buf = null;
            int c;
            int bufSize = 0;
            int i = bufSize = 0;
            // The stream is reset before reading and closed afterwards.
            str.reset();
            while ((c = str.getChar()) != -1)
            {
                if (i == bufSize)
                {
                    // Stops before bufSize + 4096 could overflow int; the bytes read so far are
                    // kept and returned as a truncated font.
                    if (bufSize > Int32.MaxValue - 4096)
                    {
                        Error.error(Error.ErrorCategory.errSyntaxError, -1, "Embedded font file is too large");

                        // break and go on, as loading might be successful even if it's truncated.
                        break;
                    }
                    bufSize += 4096;
                    System.Array.Resize<byte>(ref buf, bufSize);
                }
                buf[i++] = (byte)c;
            }
            len = i;
            str.close();
            obj2.Free();
            obj1.Free();
            return buf;
        }

        /// <summary>
        /// Decides the type in three passes: the Subtype names give a declared type (t3BaseType),
        /// the FontDescriptor's FontFile, FontFile2 or FontFile3 entry supplies the embedded
        /// reference and may refine it, and the embedded data is then sniffed with FoFiIdentifier,
        /// whose verdict wins when it recognises the file. embID is set to -1/-1 first, so it stays
        /// that way when nothing is embedded; isType3 only flags disagreements for the closing
        /// warning and never changes the result.
        /// </summary>
        protected static GfxFontType getFontType(XRef xref, Dict fontDict, ref PdfObject.Ref embID)
        {
            FoFiIdentifierType t;

            GfxFontType type;
            GfxFontType t3BaseType;

            PdfObject subtypeObj = new PdfObject();
            PdfObject obj1 = new PdfObject();
            PdfObject obj2 = new PdfObject();
            PdfObject obj3 = new PdfObject();
            PdfObject fontDictObj = new PdfObject();
            type = GfxFontType.fontUnknownType;
            embID.num = embID.gen = -1;
            bool isType0;
            bool isType3 = false;
            fontDict.lookup("Subtype", subtypeObj);
            t3BaseType = GfxFontType.fontUnknownType;
            isType0 = false;
            // MMType1 is treated like Type1; Type0 leaves the declared type unknown until the
            // descendant font is read.
            if (subtypeObj.isName("Type1") || subtypeObj.isName("MMType1"))
            {
                t3BaseType = GfxFontType.fontType1;
            }
            else if (subtypeObj.isName("Type1C"))
            {
                t3BaseType = GfxFontType.fontType1C;
            }
            else if (subtypeObj.isName("Type3"))
            {
                t3BaseType = GfxFontType.fontType3;
            }
            else if (subtypeObj.isName("TrueType"))
            {
                t3BaseType = GfxFontType.fontTrueType;
            }
            else if (subtypeObj.isName("Type0"))
            {
                isType0 = true;
            }
            else
            {
                // An unknown or missing Subtype is only warned about; the declared type stays
                // fontUnknownType.
                Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Unknown font type: '{0:s}'",
                    subtypeObj.isName() ? subtypeObj.getName() : "???");
            }
            subtypeObj.Free();


            // For composite fonts the descriptor comes from the first descendant dictionary;
            // descriptor stays fontDict when there is no usable descendant.
            Dict descriptor = fontDict;
            if (fontDict.lookup("DescendantFonts", obj3).isArray())
            {
                if (obj3.arrayGetLength() == 0)
                {
                    Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Empty DescendantFonts array in font");
                    fontDictObj.initNull();
                }
                else if (obj3.arrayGet(0, fontDictObj).isDict())
                {
                    // A descendant array on a font that is not Type0 is still used but warned
                    // about; its CIDFontType0 or CIDFontType2 subtype sets the declared type only
                    // for Type0 fonts.
                    if (!isType0)
                    {
                        Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Non-int font with DescendantFonts array");
                    }
                    descriptor = fontDictObj.getDict();
                    descriptor.lookup("Subtype", subtypeObj);
                    if (subtypeObj.isName("CIDFontType0"))
                    {
                        if (isType0)
                        {
                            t3BaseType = GfxFontType.fontCIDType0;
                        }
                    }
                    else if (subtypeObj.isName("CIDFontType2"))
                    {
                        if (isType0)
                        {
                            t3BaseType = GfxFontType.fontCIDType2;
                        }
                    }
                    subtypeObj.Free();
                }
            }
            else
            {
                fontDictObj.initNull();
            }
            if (descriptor.lookup("FontDescriptor", obj1).isDict())
            {
                // dictLookupNF keeps the entry as a reference so its num and gen can be stored;
                // FontFile holds Type 1 data, so any other declared type is marked as a mismatch.
                if (obj1.dictLookupNF("FontFile", obj2).isRef())
                {
                    embID = obj2.getRef();
                    if (t3BaseType != GfxFontType.fontType1)
                    {
                        isType3 = true;
                    }
                }
                obj2.Free();
                // Each later entry is consulted only while embID.num is still -1, so FontFile wins
                // over FontFile2, which wins over FontFile3.
                if (embID.num == -1 && obj1.dictLookupNF("FontFile2", obj2).isRef())
                {
                    embID = obj2.getRef();
                    // FontFile2 on a Type0 font makes it fontCIDType2 whatever the descendant's
                    // subtype said.
                    if (isType0)
                    {
                        t3BaseType = GfxFontType.fontCIDType2;
                    }
                    else if (t3BaseType != GfxFontType.fontTrueType)
                    {
                        isType3 = true;
                    }
                }
                obj2.Free();
                if (embID.num == -1 && obj1.dictLookupNF("FontFile3", obj2).isRef())
                {
                    embID = obj2.getRef();
                    // FontFile3 names its format in the stream dictionary's Subtype, which refines
                    // the declared type: declared Type1 with subtype Type1C becomes fontType1C,
                    // and declared TrueType with subtype OpenType becomes fontTrueTypeOT.
                    if (obj2.fetch(xref, obj3).isStream())
                    {
                        obj3.streamGetDict().lookup("Subtype", subtypeObj);
                        if (subtypeObj.isName("Type1"))
                        {
                            // On a disagreement the declared type is replaced by the one the
                            // subtype implies, choosing its 8-bit or CID form by isType0.
                            if (t3BaseType != GfxFontType.fontType1)
                            {
                                isType3 = true;
                                t3BaseType = (isType0 ? GfxFontType.fontCIDType0 : GfxFontType.fontType1);
                            }
                        }
                        else if (subtypeObj.isName("Type1C"))
                        {
                            if (t3BaseType == GfxFontType.fontType1)
                            {
                                t3BaseType = GfxFontType.fontType1C;
                            }
                            else if (t3BaseType != GfxFontType.fontType1C)
                            {
                                isType3 = true;
                                t3BaseType = (isType0 ? GfxFontType.fontCIDType0C : GfxFontType.fontType1C);
                            }
                        }
                        else if (subtypeObj.isName("TrueType"))
                        {
                            if (t3BaseType != GfxFontType.fontTrueType)
                            {
                                isType3 = true;
                                t3BaseType = (isType0 ? GfxFontType.fontCIDType2 : GfxFontType.fontTrueType);
                            }
                        }
                        else if (subtypeObj.isName("CIDFontType0C"))
                        {
                            if (t3BaseType == GfxFontType.fontCIDType0)
                            {
                                t3BaseType = GfxFontType.fontCIDType0C;
                            }
                            else
                            {
                                isType3 = true;
                                t3BaseType = (isType0 ? GfxFontType.fontCIDType0C : GfxFontType.fontType1C);
                            }
                        }
                        else if (subtypeObj.isName("OpenType"))
                        {
                            if (t3BaseType == GfxFontType.fontTrueType)
                            {
                                t3BaseType = GfxFontType.fontTrueTypeOT;
                            }
                            else if (t3BaseType == GfxFontType.fontType1)
                            {
                                t3BaseType = GfxFontType.fontType1COT;
                            }
                            else if (t3BaseType == GfxFontType.fontCIDType0)
                            {
                                t3BaseType = GfxFontType.fontCIDType0COT;
                            }
                            else if (t3BaseType == GfxFontType.fontCIDType2)
                            {
                                t3BaseType = GfxFontType.fontCIDType2OT;
                            }
                            else
                            {
                                isType3 = true;
                            }
                        }
                        else
                        {
                            // An unrecognised FontFile3 subtype is reported and the declared type
                            // is left as it was.
                            Error.error(Error.ErrorCategory.errSyntaxError, -1, "Unknown font type '{0:s}'", subtypeObj.isName() ? subtypeObj.getName() : "???");
                        }
                        subtypeObj.Free();
                    }
                    obj3.Free();
                }
                obj2.Free();
            }
            obj1.Free();

            // look at the actual embedded font file to determine the font type
            type = GfxFontType.fontUnknownType;
            // Sniffing reads from the start of the stream through readFromStream. A TrueType file
            // on a Type0 font becomes fontCIDType2, on other fonts fontTrueType; an 8-bit CFF
            // becomes fontCIDType0C on Type0 and fontType1C otherwise.
            if (embID.num >= 0)
            {
                obj2.initRef(embID.num, embID.gen);
                obj2.fetch(xref, obj3);
                if (obj3.isStream())
                {
                    obj3.streamReset();
                    t = FoFiIdentifier.identifyStream(new Reader.getCharDelegate(GlobalMembersGfxFont.readFromStream), obj3.getStream());
                    obj3.streamClose();
                    FoFiIdentifierType p = t;
                    switch (p)
                    {
                        case FoFiIdentifierType.fofiIdType1PFA:
                        case FoFiIdentifierType.fofiIdType1PFB:
                            type = GfxFontType.fontType1;
                            break;
                        case FoFiIdentifierType.fofiIdCFF8Bit:
                            type = (isType0 ? GfxFontType.fontCIDType0C : GfxFontType.fontType1C);
                            break;
                        case FoFiIdentifierType.fofiIdCFFCID:
                            type = GfxFontType.fontCIDType0C;
                            break;
                        case FoFiIdentifierType.fofiIdTrueType:
                        case FoFiIdentifierType.fofiIdTrueTypeCollection:
                            type = (isType0 ? GfxFontType.fontCIDType2 : GfxFontType.fontTrueType);
                            break;
                        case FoFiIdentifierType.fofiIdOpenTypeCFF8Bit:
                            type = (isType0 ? GfxFontType.fontCIDType0COT : GfxFontType.fontType1COT);
                            break;
                        case FoFiIdentifierType.fofiIdOpenTypeCFFCID:
                            type = GfxFontType.fontCIDType0COT;
                            break;
                        default:
                            // Unrecognised data leaves type unknown, so the declared type is used
                            // below.
                            Error.error(Error.ErrorCategory.errSyntaxError, -1, "Embedded font file may be invalid");
                            break;
                    }
                }
                obj3.Free();
                obj2.Free();
            }


            // check for a mismatch between the embedded font type and
            // the PDF's FontType
            if (type == GfxFontType.fontUnknownType)
            {
                // Example: a Type1 font with FontFile2 whose data sniffs as TrueType returns
                // fontTrueType, together with the mismatch warning.
                type = t3BaseType;
            }
            if (type != t3BaseType)
            {
                isType3 = true;
            }
            if (isType3)
            {
                Error.error(Error.ErrorCategory.errSyntaxWarning, -1, "Mismatch between font type and embedded font file");
            }
            fontDictObj.Free();
            obj3.Free();
            return type;
        }


        /// <summary>
        /// Fills flags, embFontName, missingWidth, ascent, descent and fontBBox from the
        /// dictionary's FontDescriptor. flags becomes 2 and missingWidth 0 even without a
        /// descriptor, while ascent, descent and fontBBox keep their prior values when an entry is
        /// absent or rejected, so values set before the call survive.
        /// </summary>
        protected void readFontDescriptor(XRef xref, Dict fontDict)
        {
            double w;

            PdfObject fontDescObj = new PdfObject();
            PdfObject obj1 = new PdfObject();
            PdfObject obj2 = new PdfObject();
            flags = 2;
            missingWidth = 0;
            if (fontDict.lookup("FontDescriptor", fontDescObj).isDict())
            {
                if (fontDescObj.dictLookup("Flags", obj1).isInt())
                {
                    flags = obj1.getInt();
                }
                obj1.Free();
                fontDescObj.dictLookup("FontName", obj1);
                if (obj1.isName())
                {
                    embFontName = obj1.getName();
                }
                obj1.Free();
                fontDescObj.dictLookup("MissingWidth", obj1);
                if (obj1.isNum())
                {
                    missingWidth = obj1.getNum();
                }
                obj1.Free();
                if (fontDescObj.dictLookup("Ascent", obj1).isNum())
                {
                    // negative ascents are flipped; zero or very large values are ignored
                    w = 0.001 * obj1.getNum();
                    // Example: Ascent 905 gives 0.905, Ascent -905 is flipped to 0.905, and 3500
                    // gives 3.5, which fails the under-3 test so ascent is unchanged.
                    if (w < 0)
                        w = -w;
                    if ((w != 0) && (w < 3))
                    {
                        ascent = w;
                    }
                }
                obj1.Free();
                if (fontDescObj.dictLookup("Descent", obj1).isNum())
                {
                    // positive descents are flipped; zero or very large values are ignored
                    w = 0.001 * obj1.getNum();
                    // Example: Descent -212 gives -0.212, Descent 212 is flipped to -0.212, and
                    // -4000 gives -4.0, which is rejected.
                    if (w > 0)
                        w = -w;
                    if ((w != 0) && (w > -3))
                    {
                        descent = w;
                    }
                }
                obj1.Free();
                if (fontDescObj.dictLookup("FontBBox", obj1).isArray())
                {
                    // Reads at most four entries; a shorter array or a non-number entry leaves the
                    // matching fontBBox slots as they were.
                    for (int i = 0; i < 4 && i < obj1.arrayGetLength(); ++i)
                    {
                        if (obj1.arrayGet(i, obj2).isNum())
                        {
                            fontBBox[i] = 0.001 * obj2.getNum();
                        }
                        obj2.Free();
                    }
                }
                obj1.Free();
            }
            fontDescObj.Free();
        }

        // Read the ToUnicode CMap from a font dictionary.  If there is none,
        // returns NULL.  If there is one, parses it (or merges it into ctu)
        // and returns the result.
        protected CharCodeToUnicode readToUnicodeCMap(Dict fontDict, int nBits, CharCodeToUnicode ctu)
        {
            // Buffers the entire ToUnicode stream, then either merges it into the given ctu, which
            // is changed and returned, or parses a new map when ctu is null; nBits is passed on as
            // the code width. A missing or non-stream entry returns null even when ctu was
            // supplied, so callers must keep their own reference in that case.
            List<byte> buf = new List<byte>();

            PdfObject obj1 = new PdfObject();
            if (!fontDict.lookup("ToUnicode", obj1).isStream())
            {
                obj1.Free();
                return null;
            }
            obj1.streamReset();
            int c;
            while ((c = obj1.streamGetChar()) != -1)
            {
                buf.Add((byte)c);
            }
            obj1.streamClose();
            obj1.Free();
            if (ctu != null)
            {
                ctu.mergeCMap(buf.ToArray(), nBits);
            }
            else
            {
                ctu = CharCodeToUnicode.parseCMap(buf.ToArray(), nBits);
            }
            return ctu;
        }



        // Create a GfxFontLoc object for an external font file.
        protected static GfxFontLoc getExternalFont(string path, bool cid)
        {
            // Classifies the file by its contents rather than its name, then rejects it unless its
            // class matches cid: a CID request needs a type at or after fontCIDType0, an 8-bit
            // request one before it. An OpenType CFF 8-bit file maps to fontType1COT, which passes
            // for cid false but returns null for cid true; TrueType files pass either way because
            // cid picks fontCIDType2 or fontTrueType. fontNum stays 0 from the constructor.
            FoFiIdentifierType fft = FoFiIdentifier.identifyFile(path);
            GfxFontType fftToUse;
            GfxFontLoc fontLoc;
            FoFiIdentifierType t = fft;
            switch (t)
            {
                case FoFiIdentifierType.fofiIdType1PFA:
                case FoFiIdentifierType.fofiIdType1PFB:
                    fftToUse = GfxFontType.fontType1;
                    break;
                case FoFiIdentifierType.fofiIdCFF8Bit:
                    fftToUse = GfxFontType.fontType1C;
                    break;
                case FoFiIdentifierType.fofiIdCFFCID:
                    fftToUse = GfxFontType.fontCIDType0C;
                    break;
                case FoFiIdentifierType.fofiIdTrueType:
                case FoFiIdentifierType.fofiIdTrueTypeCollection:
                    fftToUse = (cid ? GfxFontType.fontCIDType2 : GfxFontType.fontTrueType);
                    break;
                case FoFiIdentifierType.fofiIdOpenTypeCFF8Bit:
                    fftToUse = GfxFontType.fontType1COT;
                    break;
                case FoFiIdentifierType.fofiIdOpenTypeCFFCID:
                    fftToUse = GfxFontType.fontCIDType0COT;
                    break;
                case FoFiIdentifierType.fofiIdError:
                default:
                    fftToUse = GfxFontType.fontUnknownType;
                    break;
            }
            if (fftToUse == GfxFontType.fontUnknownType ||
                (cid ? fftToUse < GfxFontType.fontCIDType0 : fftToUse >= GfxFontType.fontCIDType0))
            {
                return null;
            }
            fontLoc = new GfxFontLoc();
            fontLoc.locType = GfxFontLocType.gfxFontLocExternal;
            fontLoc.fontType = fftToUse;
            fontLoc.path = path;
            return fontLoc;
        }

        /// <summary>
        /// Plain read-write flag; nothing in this class derives it from the descriptor's symbolic
        /// bit, which isSymbolic reads separately.
        /// </summary>
        public bool IsSymbol
        {
            get { return isSymbol; }
            set { isSymbol = value; }
        }


    }
}
