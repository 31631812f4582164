namespace BRAROZO.X4D.PdfLib {
  using System;
  using System.Drawing;
  using System.Drawing.Text;
  using System.Runtime.InteropServices;
  using System.Text;
  using System.IO;
  using Microsoft.Win32;

  #region Classes

/// <summary>
/// Represents a single (possibly TrueType) system font
/// </summary>
internal class SysFontInfo : System.Object {  // SysFontInfo instances hold information about a system font.
  public string name;
  public bool bold;
  public bool italic;
  public string path;
  public GlobalParams.SysFontType type;
  public int fontNum;

  public SysFontInfo(string nameA, bool boldA, bool italicA, string pathA,
		     GlobalParams.SysFontType typeA, int fontNumA) {
    name = nameA;
    bold = boldA;
    italic = italicA;
    path = pathA;
    type = typeA;
    fontNum = fontNumA;
  }

  public bool match(SysFontInfo fi) {
    return
      name.Equals(fi.name, StringComparison.InvariantCultureIgnoreCase) &&
      bold == fi.bold && italic == fi.italic;
  }

  public bool match(string nameA, bool boldA, bool italicA) {
    return name.Equals(nameA, StringComparison.InvariantCultureIgnoreCase) &&
      bold == boldA && italic == italicA;
  }
}

/// <summary>
/// Represents a set of system fonts
/// </summary>
   internal class SysFontList 
  : System.Object
   {
  #region Private Fields
  private GList fonts;
    #endregion
    #region Constructor
    /// <summary>
    /// Initializes the font list
    /// </summary>
    public SysFontList() {
      fonts = new GList();
    }
    #endregion

  #region Enums
    /// <summary>
    /// The following enumeration specifies the Win32 font family values.
    /// </summary>
    [Flags]
    internal enum FontPitchAndFamily : byte {

             DEFAULT_PITCH  = 0,
             FIXED_PITCH    = 1,
             VARIABLE_PITCH = 2,

             FF_DONTCARE    = (0<<4),  // Don't care or don't know.
             FF_ROMAN       = (1<<4),  // Variable stroke width, serifed.
             FF_SWISS       = (2<<4),  // Variable stroke width, sans-serifed.
             FF_MODERN      = (3<<4),  // Single stroke width, serifed or without serifs.
             FF_SCRIPT      = (4<<4),  // Cursive, etc.
             FF_DECORATIVE  = (5<<4),  // Old English, etc.
    }

    /// <summary>
    /// The following list specifies the Win32 character set values.
    /// </summary>
    internal enum FontCharSet : byte {

             ANSI_CHARSET                     = 0,
             DEFAULT_CHARSET                  = 1,
             SYMBOL_CHARSET                   = 2,
             SHIFTJIS_CHARSET                 = 128,
             HANGEUL_CHARSET                  = 129,
             HANGUL_CHARSET                   = 129,
             GB2312_CHARSET                   = 134,
             CHINESEBIG5_CHARSET              = 136,
             OEM_CHARSET                      = 255,
             JOHAB_CHARSET                    = 130,
             HEBREW_CHARSET                   = 177,
             ARABIC_CHARSET                   = 178,
             GREEK_CHARSET                    = 161,
             TURKISH_CHARSET                  = 162,
             VIETNAMESE_CHARSET               = 163,
             THAI_CHARSET                     = 222,
             EASTEUROPE_CHARSET               = 238,
             RUSSIAN_CHARSET                  = 204,
             MAC_CHARSET                      = 77,
             BALTIC_CHARSET                   = 186,
    }

    internal enum FontWeight :int
    {
       FW_DONTCARE                = 0,
       FW_THIN                    = 100,
       FW_EXTRALIGHT              = 200,
       FW_LIGHT                   = 300,
       FW_NORMAL                  = 400,
       FW_MEDIUM                  = 500,
       FW_SEMIBOLD                = 600,
       FW_BOLD                    = 700,
       FW_EXTRABOLD               = 800,
       FW_HEAVY                   = 900,
    }

        //
        // The following flags specify the required quality of rendering.
        //
    internal enum FontQuality : byte
    {
          DEFAULT_QUALITY        = 0,
          DRAFT_QUALITY          = 1,
          PROOF_QUALITY          = 2,
          NONANTIALIASED_QUALITY = 3,
          ANTIALIASED_QUALITY    = 4,
          CLEARTYPE_QUALITY      = 5,
          CLEARTYPE_NATURAL_QUALITY = 6
    }

    // The following constants specify the clipping precision for GDI.
    internal enum FontClipPrecision : byte
    {
             CLIP_DEFAULT_PRECIS     =0,
             CLIP_CHARACTER_PRECIS   =1,
             CLIP_STROKE_PRECIS      =2,
             CLIP_MASK               =0xf,
             CLIP_LH_ANGLES          =(1<<4),
            CLIP_TT_ALWAYS          =(2<<4),
            CLIP_DFA_DISABLE        =(4<<4),
            CLIP_EMBEDDED           =(8<<4),
    }

        // The following constants specify the output precision for GDI.
    internal enum FontPrecision : byte
    {
             OUT_DEFAULT_PRECIS      =0,
             OUT_STRING_PRECIS       =1,
             OUT_CHARACTER_PRECIS    =2,
             OUT_STROKE_PRECIS       =3,
             OUT_TT_PRECIS           =4,
             OUT_DEVICE_PRECIS       =5,
             OUT_RASTER_PRECIS       =6,
             OUT_TT_ONLY_PRECIS      =7,
             OUT_OUTLINE_PRECIS      =8,
            OUT_SCREEN_OUTLINE_PRECIS = 9,
            OUT_PS_ONLY_PRECIS        = 10,
    }
   #endregion

  #region Methods

    /// <summary>
    /// Finds the system font best matching the given font name
    /// </summary>
    public SysFontInfo find (string name) {
    string name2 = name;
      // The same stripping is applied by makeWindowsFont to registry names, so both sides compare
      // in the same squeezed form; changing one without the other breaks matching.
      name2 = name2.Replace (" ", "").Replace (",", "").Replace ("-", "");  // delete spaces, commas, and dashes
      bool bold;
      bool italic;
      SysFontInfo match = null;

      // n tracks name2.Length through every Remove below, so each suffix test must subtract
      // exactly the length it removed or later Remove calls cut the wrong span.
      int n = name2.Length;

      // remove trailing "MT", "Regular"
      if (name2.EndsWith ("MT")) {
	name2 = name2.Remove (n - 2);
	n -= 2;
      }
      if (name2.EndsWith ("Regular")) {
        name2 = name2.Remove (n - 7);
        n -= 7;
      }

      // look for "Italic"
      if (name2.EndsWith ("Italic")) {
        name2 = name2.Remove (n - 6);
        italic = true;
        n -= 6;
      } else {
        italic = false;
      }

      // look for "Bold"
      if (name2.EndsWith ("Bold")) {
        name2 = name2.Remove (n - 4);
        bold = true;
        n -= 4;
      } else {
        bold = false;
      }

      // remove trailing "MT", "PS"
      if (name2.EndsWith ("MT")) {
        name2 = name2.Remove (n - 2);
        n -= 2;
      }
      if (name2.EndsWith ("PS")) {
        name2 = name2.Remove (n - 2);
        n -= 2;
      }

      // remove trailing "IdentityH"
      if (name2.EndsWith ("IdentityH")) {
        name2 = name2.Remove (n - 9);
        n -= 9;
      }

      // look for an exact match first
      foreach (var fi in (System.Collections.Generic.IEnumerable<object>)fonts) {
          match = (SysFontInfo)fi;
      	if (match.match (name2, bold, italic)) {
      	  break;
      	}
      	match = null;
      }
      // A bold request first falls back to the same italic setting without bold, so "BoldItalic"
      // prefers plain italic over regular.
      if (match == null) {
      	if (bold) {
          foreach (var fi in (System.Collections.Generic.IEnumerable<object>)fonts) {
            match = (SysFontInfo)fi;
            if (match.match (name2, false, italic)) {
              break;
            }
            match = null;
          }
      	}
      }

      // not found, try the other possibilities
      if (match == null) {
      	if (bold || italic) {
          foreach (var fi in (System.Collections.Generic.IEnumerable<object>)fonts) {
            match = (SysFontInfo)fi;
            if (match.match (name2, false, false)) {
              break;
            }
            match = null;
          }
      	}
      }

      // Null when no face of the stripped name is listed; the list order decides which entry wins
      // when duplicates exist.
      return match;
    }
    #endregion
    #region Windows External Methods


    /// <summary>
    /// Scans all of the TrueType font files installed on windows
    /// </summary>
    /// <param name="winFontDir">Directory containing the font files</param>
    public void scanWindowsFonts (string winFontDir) {
    string kName;
    RegistryKey regKey;
    string fontPath;
    string fileExt;

      //
      // find the Windows font reg-key
      //
    string fontRoot = "SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion\\Fonts\\";
      regKey = Registry.LocalMachine.OpenSubKey(fontRoot, false);

      // No registry key leaves the list unchanged rather than failing.
      if (regKey == null)
      {
         return;
      } 

      // enumerate each installed font
      try {
      foreach(string tempRef1 in regKey.GetValueNames())
      {
         kName = tempRef1;

         // Non-string values are skipped so the cast to string below cannot throw on other value
         // kinds.
         if (regKey.GetValueKind(kName) == RegistryValueKind.String)
         {
           // We only care about TrueType ("*.TTF", "*.TTC") Fonts
            fontPath = (string)regKey.GetValue(kName, "");
            fileExt = Path.GetExtension(fontPath);
            if (!fileExt.Equals (".ttf", StringComparison.InvariantCultureIgnoreCase) &&
                !fileExt.Equals (".ttc", StringComparison.InvariantCultureIgnoreCase)) {
               continue;
            }

            // Registry values are usually bare file names; Path.Combine keeps an already rooted
            // path unchanged.
            fontPath = Path.Combine(winFontDir, fontPath);

            // the value name may hold a '&' delimited list of font names;
            //   each name whose character set is default or symbol is added.

            foreach (string strName in kName.Split (new char[] {'&'}, StringSplitOptions.RemoveEmptyEntries)) {
              // The file is loaded once per name, and only the first family is inspected, so every
              // name from a collection file gets the character set of that first family.
              PrivateFontCollection pfc = new PrivateFontCollection();
              Font font = null;
              try {
              pfc.AddFontFile(fontPath);
              FontFamily family = pfc.Families[0];
              // Probing styles in this order picks any style the family has, because constructing
              // a Font with an unavailable style throws.
              FontStyle fontStyle = FontStyle.Regular;
             if (family.IsStyleAvailable(FontStyle.Regular)){
                fontStyle = FontStyle.Regular;
              }
              else if (family.IsStyleAvailable(FontStyle.Italic)){
              fontStyle= FontStyle.Italic;
              }
              else if (family.IsStyleAvailable(FontStyle.Bold)){
              fontStyle= FontStyle.Bold;
              }
              else if (family.IsStyleAvailable(FontStyle.Bold | FontStyle.Italic)){
              fontStyle = FontStyle.Bold | FontStyle.Italic;
              }
              font = new Font(family, 10f, fontStyle);

              LOGFONT lf = new LOGFONT();
              font.ToLogFont(lf);

              if (lf.lfCharSet == FontCharSet.DEFAULT_CHARSET || lf.lfCharSet == FontCharSet.SYMBOL_CHARSET) {
               // fontNum is always 0, so collection files are recorded as their first font.
               fonts.append (makeWindowsFont (strName.Trim (), 0, fontPath));
              } 
              // Both objects are disposed per name; a Font built from a PrivateFontCollection must
              // be released before the collection.
              } catch (Exception) {
                // a font file that cannot be loaded or used is skipped
              } finally {
                if (font != null) {
                  font.Dispose();
                }
                pfc.Dispose();
              }
            }
         }
      }  // for each k
      } finally {
      regKey.Close();
      }
    }

    //------------------------------------------------------------------------
    // SysFontInfo
    //------------------------------------------------------------------------

      /// <summary>
      /// Creates the font info for the specified installed font.
      /// </summary>
      /// <param name="name">The font name</param>
      /// <param name="fontNum">For TrueType collections, this identifies which font to use in the collection.</param>
      /// <param name="path">The path font file</param>
    public SysFontInfo makeWindowsFont (string name, int fontNum, string path) {
    bool bold, italic;

      bold = italic = false;
      // Registry names look like "Arial Bold Italic (TrueType)"; the type tag is removed first so
      // the style suffixes become visible.
      if (name.EndsWith (" (TrueType)")) {
    	name = name.Substring (0, name.Length - 11);
      }
      // Italic is tested before Bold because registry names list Bold first, e.g. "Arial Bold
      // Italic" yields "Arial" with both flags.
      if (name.EndsWith (" Italic")) {
    	name = name.Substring (0, name.Length - 7);
    	italic = true;
      }
      if (name.EndsWith (" Bold")) {
    	name = name.Substring (0, name.Length - 5);
    	bold = true;
      }
      if (name.EndsWith (" Regular")) {
    	name = name.Substring (0, name.Length - 8);
      }

      string n1 = name.Replace (" ", "").Replace (",", "").Replace ("-", "");   // remove spaces, commas, dashes

      // The type comes only from the extension; anything not .ttc is treated as a single TrueType
      // file.
      GlobalParams.SysFontType type = Path.GetExtension(path).Equals (".ttc", StringComparison.InvariantCultureIgnoreCase)
        ? GlobalParams.SysFontType.sysFontTTC : GlobalParams.SysFontType.sysFontTTF;
      return new SysFontInfo (n1, bold, italic, path, type, fontNum);
    }

            /// <summary>
            /// The LOGFONT structure defines the attributes of a font.
            /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal class LOGFONT
            {
               public int      lfHeight;
               public int      lfWidth;
               public int      lfEscapement;
               public int      lfOrientation;
               public FontWeight lfWeight;
               [MarshalAs(UnmanagedType.U1)]
               public bool       lfItalic;
               [MarshalAs(UnmanagedType.U1)]
               public bool       lfUnderline;
               [MarshalAs(UnmanagedType.U1)]
               public bool       lfStrikeOut;
               public FontCharSet      lfCharSet;
               public FontPrecision    lfOutPrecision;
               public FontClipPrecision lfClipPrecision;
               public FontQuality      lfQuality;
               public FontPitchAndFamily      lfPitchAndFamily;
               /// <summary>
               /// The face name is marshalled as a fixed 32-character buffer.
               /// </summary>
               [MarshalAs(UnmanagedType.ByValTStr, SizeConst=32)]
               public string lfFaceName;

               public override string ToString()
               {
                  StringBuilder s = new StringBuilder();
                  s.Append("LOGFONT\n");
                  s.AppendFormat("   lfHeight: {0}\n", lfHeight);
                  s.AppendFormat("   lfWidth: {0}\n", lfWidth);
                  s.AppendFormat("   lfEscapement: {0}\n", lfEscapement);
                  s.AppendFormat("   lfOrientation: {0}\n", lfOrientation);
                  s.AppendFormat("   lfWeight: {0}\n", lfWeight);
                  s.AppendFormat("   lfItalic: {0}\n", lfItalic);
                  s.AppendFormat("   lfUnderline: {0}\n", lfUnderline);
                  s.AppendFormat("   lfStrikeOut: {0}\n", lfStrikeOut);
                  s.AppendFormat("   lfCharSet: {0}\n", lfCharSet);
                  s.AppendFormat("   lfOutPrecision: {0}\n", lfOutPrecision);
                  s.AppendFormat("   lfClipPrecision: {0}\n", lfClipPrecision);
                  s.AppendFormat("   lfQuality: {0}\n", lfQuality);
                  s.AppendFormat("   lfPitchAndFamily: {0}\n", lfPitchAndFamily);
                  s.AppendFormat("   lfFaceName: {0}\n", lfFaceName);
                  return s.ToString();
               }
            }
        #endregion
   }

    internal class PSFontParam16 : System.Object {
        public string name;		// PS font name prefix
        public int wMode;		// writing mode (0=horiz, 1=vert)
        public string psFontName;	// PS font name
        public string encoding;	// encoding

        public PSFontParam16(string nameA, int wModeA,
                string psFontNameA, string encodingA) {
            name = nameA;
            wMode = wModeA;
            psFontName = psFontNameA;
            encoding = encodingA;
        }
    };

  #endregion
}
