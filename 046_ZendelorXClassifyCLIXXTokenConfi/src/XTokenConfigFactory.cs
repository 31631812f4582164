/*
 * Creates, parses and writes XML token configurations keyed by an integer type id and an isGlobal
 * flag, covering six per-document kinds and four global ones. The three public dispatch methods
 * cast the id to the private enum and hand off to a typed Create, FromXmlString or ToXmlString
 * method, and each typed group adds file read and write methods. Parsing goes through a serializer
 * wrapper built fresh on every call. Per-document objects, parsed or new, then pass through a
 * fixParsed helper, which for Word, Layout, Regexp and PageGeom forces specified flags to true.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig {

	using System;
	using System.Xml.Serialization;
	using System.IO;
	using Zendelor.XClassify.CLIX.Config.XToken;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWordSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWordSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayoutSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayoutSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexpSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexpSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeomSerializer;
	using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeomSerializer;
    using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer;
    using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcodeSerializer;
    /// <summary>
    /// Keeps no state: every member is static, and each call builds its own serializer wrapper and
    /// reader or writer, so calls share nothing.
    /// </summary>
    public class XTokenConfigFactory {
        /// <summary>
        /// Ids follow declaration order: PageGeom 0, Layout 1, Word 2, Regexp 3, Invalid1 4,
        /// Database 5, Barcode 6. Inserting or reordering members changes which configuration a
        /// stored id selects. Id 4 has no case in any switch below and always reaches a default
        /// that throws.
        /// </summary>
        private enum XTokenInternalType {
            eXTokenPageGeom,
            eXTokenLayout,
            eXTokenWord,
            eXTokenRegexp,
            eXTokenInvalid1,
            eXTokenDatabase,
            eXTokenBarcode
        };

        /// <summary>
        /// Returns a new default configuration for the id and scope. Casting an int to an enum
        /// never fails, so an id such as 9 passes the cast and is rejected only by the default
        /// branch, which throws InvalidOperationException naming the id.
        /// </summary>
        public static IXTokenConfigurationBase CreateXTokenConfiguration( int xtokenTypeId,
                                                                  bool isGlobal ) {
            // The global side supports Layout, Word, Regexp and PageGeom only. Ids 5 (Database)
            // and 6 (Barcode) fall through to the default and throw.
            if( isGlobal ) {
                XTokenInternalType xtype = (XTokenInternalType)xtokenTypeId;
                switch( xtype ) {
                    case XTokenInternalType.eXTokenLayout:
                        return CreateXTokenGlbCfgLayout();
                    case XTokenInternalType.eXTokenWord:
                        return CreateXTokenGlbCfgWord();
                    case XTokenInternalType.eXTokenRegexp:
                        return CreateXTokenGlbCfgRexp();
                    case XTokenInternalType.eXTokenPageGeom:
                        return CreateXTokenGlbCfgPageGeom();
                    default:
                        throw new System.InvalidOperationException( "invalid xtokenTypeId=" + xtokenTypeId );
                }
            } else {
                XTokenInternalType xtype = (XTokenInternalType)xtokenTypeId;
                // Per-document scope supports all six real kinds. For example, id 6 becomes
                // eXTokenBarcode and returns CreateXTokenCfgBarcode().
                switch( xtype ) {
                    case XTokenInternalType.eXTokenLayout:
                        return CreateXTokenCfgLayout();
                    case XTokenInternalType.eXTokenWord:
                        return CreateXTokenCfgWord();
                    case XTokenInternalType.eXTokenRegexp:
                        return CreateXTokenCfgRexp();
                    case XTokenInternalType.eXTokenPageGeom:
                        return CreateXTokenCfgPageGeom();
                    case XTokenInternalType.eXTokenBarcode:
                        return CreateXTokenCfgBarcode();
                    case XTokenInternalType.eXTokenDatabase:
                        return CreateXTokenCfgDatabase();
                    default:
                        throw new System.InvalidOperationException( "invalid xtokenTypeId=" + xtokenTypeId );
                }
            }
        }

        /// <summary>
        /// Parses xtokenCfgString as the kind chosen by id and scope. Per-document results come
        /// back through the matching fixParsed helper, global ones through a plain cast, and parse
        /// errors from XmlSerializer propagate to the caller.
        /// </summary>
        public static IXTokenConfigurationBase XTokenConfigurationFromXmlString(int xtokenTypeId,
                                                                            bool isGlobal,
                                                                            string xtokenCfgString ) {
            if( isGlobal ) {
                XTokenInternalType xtype = (XTokenInternalType)xtokenTypeId;
                switch( xtype ) {
                    case XTokenInternalType.eXTokenLayout:
                        return XTokenGlbCfgLayoutFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenWord:
                        return XTokenGlbCfgWordFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenRegexp:
                        return XTokenGlbCfgRexpFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenPageGeom:
                        return XTokenGlbCfgPageGeomFromXmlString( xtokenCfgString );
                    // Here, global Database and Barcode ids return null instead of throwing as the
                    // create and write dispatchers do, so callers must test the result before
                    // using it.
                    case XTokenInternalType.eXTokenDatabase:
                        return null;
                    case XTokenInternalType.eXTokenBarcode:
                        return null;
                    default:
                        throw new System.InvalidOperationException( "invalid xtokenTypeId=" + xtokenTypeId );
                }
            } else {
                XTokenInternalType xtype = (XTokenInternalType)xtokenTypeId;
                // Same per-document set as CreateXTokenConfiguration: id 2 parses a Word
                // configuration and id 5 a Database one.
                switch( xtype ) {
                    case XTokenInternalType.eXTokenLayout:
                        return XTokenCfgLayoutFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenWord:
                        return XTokenCfgWordFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenRegexp:
                        return XTokenCfgRexpFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenPageGeom:
                        return XTokenCfgPageGeomFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenBarcode:
                        return XTokenCfgBarcodeFromXmlString( xtokenCfgString );
                    case XTokenInternalType.eXTokenDatabase:
                        return XTokenCfgDatabaseFromXmlString( xtokenCfgString );
                    default:
                        throw new System.InvalidOperationException( "invalid xtokenTypeId=" + xtokenTypeId );
                }
            }
        }

        /// <summary>
        /// Writes xtokenCfg as an XML string. Each branch casts to the concrete type the id
        /// selects, so passing a Word configuration with id 1 (Layout) throws InvalidCastException
        /// before anything is written.
        /// </summary>
        public static string XTokenConfigurationToXmlString( int xtokenTypeId,
                                                                           bool isGlobal,
                                                                            IXTokenConfigurationBase xtokenCfg ) {
            if( isGlobal ) {
                XTokenInternalType xtype = (XTokenInternalType)xtokenTypeId;
                // Only the four global kinds are accepted; global ids 5 and 6 throw here, as they
                // do on create.
                switch( xtype ) {
                    case XTokenInternalType.eXTokenLayout:
                        return XTokenGlbCfgLayoutToXmlString( (XTokenGlbCfgLayout.XTokenGlbCfgLayout) xtokenCfg );
                    case XTokenInternalType.eXTokenWord:
                        return XTokenGlbCfgWordToXmlString( (XTokenGlbCfgWord.XTokenGlbCfgWord) xtokenCfg );
                    case XTokenInternalType.eXTokenRegexp:
                        return XTokenGlbCfgRexpToXmlString( (XTokenGlbCfgRexp.XTokenGlbCfgRexp) xtokenCfg );
                    case XTokenInternalType.eXTokenPageGeom:
                        return XTokenGlbCfgPageGeomToXmlString( (XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom) xtokenCfg );
                    default:
                        throw new System.InvalidOperationException( "invalid xtokenTypeId=" + xtokenTypeId );
                }
            } else {
                XTokenInternalType xtype = (XTokenInternalType)xtokenTypeId;
                switch( xtype ) {
                    case XTokenInternalType.eXTokenLayout:
                        return XTokenCfgLayoutToXmlString( (XTokenCfgLayout.XTokenCfgLayout) xtokenCfg );
                    case XTokenInternalType.eXTokenWord:
                        return XTokenCfgWordToXmlString( (XTokenCfgWord.XTokenCfgWord) xtokenCfg );
                    case XTokenInternalType.eXTokenRegexp:
                        return XTokenCfgRexpToXmlString( (XTokenCfgRexp.XTokenCfgRexp) xtokenCfg );
                    case XTokenInternalType.eXTokenPageGeom:
                        return XTokenCfgPageGeomToXmlString( (XTokenCfgPageGeom.XTokenCfgPageGeom) xtokenCfg );
                    case XTokenInternalType.eXTokenBarcode:
                        return XTokenCfgBarcodeToXmlString( (XTokenCfgBarcode.XTokenCfgBarcode) xtokenCfg );
                    case XTokenInternalType.eXTokenDatabase:
                        return XTokenCfgDatabaseToXmlString( (XTokenCfgDatabase.XTokenCfgDatabase) xtokenCfg );

                    default:
                        throw new System.InvalidOperationException( "invalid xtokenTypeId=" + xtokenTypeId );
                }
            }
        }

        #region WORD
        /// <summary>
        /// Converts with as, so an object of another type becomes null and the first assignment
        /// throws NullReferenceException. Each of the four members must already be non-null. The
        /// flags are set to true whatever the source held, and the same instance is returned.
        /// </summary>
        private static XTokenCfgWord.XTokenCfgWord fixParsedXTokenCfgWord( object oo ) {
            XTokenCfgWord.XTokenCfgWord o = oo as XTokenCfgWord.XTokenCfgWord;
            
            o.MaxLocDist.__ValueSpecified = true;
            o.MaxMappedLocDist.__ValueSpecified = true;
            o.MaxPercent.__ValueSpecified = true;
            o.MaxMappedPercent.__ValueSpecified = true;

            return o;
        }

		/// <summary>
		/// MakeSchemaCompliant runs first and the parse fix-up second, so a new Word object ends
		/// with the same four flags set as one loaded from XML.
		/// </summary>
		public static XTokenCfgWord.XTokenCfgWord CreateXTokenCfgWord() {
			XTokenCfgWord.XTokenCfgWord XTokenCfgWord = new XTokenCfgWord.XTokenCfgWord();
			XTokenCfgWord.MakeSchemaCompliant();
            XTokenCfgWord = fixParsedXTokenCfgWord(XTokenCfgWord);
            return XTokenCfgWord;
		}

		/// <summary>
		/// XmlSerializer throws InvalidOperationException when the text is not well-formed or its
		/// root does not match the Word type. Only a successful parse reaches the fix-up.
		/// </summary>
		public static XTokenCfgWord.XTokenCfgWord XTokenCfgWordFromXmlString(string XTokenCfgWordString) {
            
			StringReader stringReader = new StringReader(XTokenCfgWordString);
			XTokenCfgWordSerializer.XTokenCfgWordSerializer serializer = new XTokenCfgWordSerializer.XTokenCfgWordSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
            return XTokenConfigFactory.fixParsedXTokenCfgWord(xcfg);
		}

		/// <summary>
		/// Serialize goes through the wrapper, which omits the default xsi and xsd declarations.
		/// Reading ToString after Close still works because a closed StringWriter keeps its
		/// buffered text.
		/// </summary>
		public static string XTokenCfgWordToXmlString(XTokenCfgWord.XTokenCfgWord XTokenCfgWord) {
			StringWriter stringWriter = new StringWriter();
			XTokenCfgWordSerializer.XTokenCfgWordSerializer serializer = new XTokenCfgWordSerializer.XTokenCfgWordSerializer();
			serializer.Serialize(stringWriter, XTokenCfgWord);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// The reader is closed once Deserialize returns, before the Word fix-up runs. A missing
		/// path raises FileNotFoundException from the StreamReader constructor.
		/// </summary>
		public static XTokenCfgWord.XTokenCfgWord XTokenCfgWordFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenCfgWordSerializer.XTokenCfgWordSerializer serializer = new XTokenCfgWordSerializer.XTokenCfgWordSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
            return XTokenConfigFactory.fixParsedXTokenCfgWord(xcfg);
		}

		/// <summary>
		/// StreamWriter(filePath) creates the file or overwrites an existing one, and Close flushes
		/// the buffered XML to disk.
		/// </summary>
		public static void XTokenCfgWordToXmlFile(XTokenCfgWord.XTokenCfgWord XTokenCfgWord, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenCfgWordSerializer.XTokenCfgWordSerializer serializer = new XTokenCfgWordSerializer.XTokenCfgWordSerializer();
			serializer.Serialize(streamWriter, XTokenCfgWord);
			streamWriter.Close();
		}
		#endregion

		#region LAYOUT
        /// <summary>
        /// Forces the specified flags of StartPage and PageBound to true. As with Word, a
        /// non-Layout object turns into null and the first assignment throws.
        /// </summary>
        private static XTokenCfgLayout.XTokenCfgLayout fixParsedXTokenCfgLayout( object oo ) {
            XTokenCfgLayout.XTokenCfgLayout o = oo as XTokenCfgLayout.XTokenCfgLayout;
            o.StartPage.__ValueSpecified = true;
            o.PageBound.__ValueSpecified = true;

            return o;
        }

        /// <summary>
        /// The fix-up's return value is discarded here. That is harmless because the helper mutates
        /// and returns the very instance it receives.
        /// </summary>
        public static XTokenCfgLayout.XTokenCfgLayout CreateXTokenCfgLayout() {
            XTokenCfgLayout.XTokenCfgLayout XTokenCfgLayout = new XTokenCfgLayout.XTokenCfgLayout();
            XTokenCfgLayout.MakeSchemaCompliant();
            XTokenConfigFactory.fixParsedXTokenCfgLayout( XTokenCfgLayout );
            return XTokenCfgLayout;
        }

		/// <summary>
		/// Parses through a fresh Layout serializer wrapper, then sets the two page flags via
		/// fixParsedXTokenCfgLayout.
		/// </summary>
		public static XTokenCfgLayout.XTokenCfgLayout XTokenCfgLayoutFromXmlString(string XTokenCfgLayoutString) {
			StringReader stringReader = new StringReader(XTokenCfgLayoutString);
			XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer serializer = new XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
            return XTokenConfigFactory.fixParsedXTokenCfgLayout(xcfg);
		}

		/// <summary>
		/// Same string pattern as Word: the writer is closed first and its text is read afterwards.
		/// </summary>
		public static string XTokenCfgLayoutToXmlString(XTokenCfgLayout.XTokenCfgLayout XTokenCfgLayout) {
			StringWriter stringWriter = new StringWriter();
			XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer serializer = new XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer();
			serializer.Serialize(stringWriter, XTokenCfgLayout);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// Closes the reader after parsing, then applies the Layout fix-up to the result.
		/// </summary>
		public static XTokenCfgLayout.XTokenCfgLayout XTokenCfgLayoutFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer serializer = new XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
            return XTokenConfigFactory.fixParsedXTokenCfgLayout(xcfg);
		}

		/// <summary>
		/// Overwrites any existing file at filePath. No flags are adjusted on the way out, so the
		/// object is written as it stands.
		/// </summary>
		public static void XTokenCfgLayoutToXmlFile(XTokenCfgLayout.XTokenCfgLayout XTokenCfgLayout, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer serializer = new XTokenCfgLayoutSerializer.XTokenCfgLayoutSerializer();
			serializer.Serialize(streamWriter, XTokenCfgLayout);
			streamWriter.Close();
		}
		#endregion

        #region Global WORD
		/// <summary>
		/// Global objects get MakeSchemaCompliant only; nothing on the global side touches
		/// specified flags.
		/// </summary>
		public static XTokenGlbCfgWord.XTokenGlbCfgWord CreateXTokenGlbCfgWord() {
			XTokenGlbCfgWord.XTokenGlbCfgWord XTokenGlbCfgWord = new XTokenGlbCfgWord.XTokenGlbCfgWord();
			XTokenGlbCfgWord.MakeSchemaCompliant();
			return XTokenGlbCfgWord;
		}

		/// <summary>
		/// Uses a direct cast rather than as, so an object of the wrong type raises
		/// InvalidCastException instead of becoming null, and no fix-up follows.
		/// </summary>
		public static XTokenGlbCfgWord.XTokenGlbCfgWord XTokenGlbCfgWordFromXmlString(string XTokenGlbCfgWordString) {
			StringReader stringReader = new StringReader(XTokenGlbCfgWordString);
			XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer serializer = new XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
            return (XTokenGlbCfgWord.XTokenGlbCfgWord) xcfg;
		}

		/// <summary>
		/// Writes through the global Word wrapper; as elsewhere, ToString is read after Close.
		/// </summary>
		public static string XTokenGlbCfgWordToXmlString(XTokenGlbCfgWord.XTokenGlbCfgWord XTokenGlbCfgWord) {
			StringWriter stringWriter = new StringWriter();
			XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer serializer = new XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer();
			serializer.Serialize(stringWriter, XTokenGlbCfgWord);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// File variant of the string parser: the reader is closed after Deserialize and the result
		/// is cast directly.
		/// </summary>
		public static XTokenGlbCfgWord.XTokenGlbCfgWord XTokenGlbCfgWordFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer serializer = new XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
			return (XTokenGlbCfgWord.XTokenGlbCfgWord) xcfg;
		}

		/// <summary>
		/// Creates or overwrites the file and flushes it on Close.
		/// </summary>
		public static void XTokenGlbCfgWordToXmlFile(XTokenGlbCfgWord.XTokenGlbCfgWord XTokenGlbCfgWord, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer serializer = new XTokenGlbCfgWordSerializer.XTokenGlbCfgWordSerializer();
			serializer.Serialize(streamWriter, XTokenGlbCfgWord);
			streamWriter.Close();
		}
		#endregion

		#region Global LAYOUT
		/// <summary>
		/// Returns a global Layout prepared by MakeSchemaCompliant, with no further adjustment.
		/// </summary>
		public static XTokenGlbCfgLayout.XTokenGlbCfgLayout CreateXTokenGlbCfgLayout() {
			XTokenGlbCfgLayout.XTokenGlbCfgLayout XTokenGlbCfgLayout = new XTokenGlbCfgLayout.XTokenGlbCfgLayout();
			XTokenGlbCfgLayout.MakeSchemaCompliant();
			return XTokenGlbCfgLayout;
		}

		/// <summary>
		/// Parses and casts directly. An unexpected root makes Deserialize throw before the cast is
		/// reached.
		/// </summary>
		public static XTokenGlbCfgLayout.XTokenGlbCfgLayout XTokenGlbCfgLayoutFromXmlString(string XTokenGlbCfgLayoutString) {
			StringReader stringReader = new StringReader(XTokenGlbCfgLayoutString);
			XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer serializer = new XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
			return (XTokenGlbCfgLayout.XTokenGlbCfgLayout) xcfg;
		}

		/// <summary>
		/// Output omits the default xsi and xsd prefixes, as the wrapper's Serialize arranges.
		/// </summary>
		public static string XTokenGlbCfgLayoutToXmlString(XTokenGlbCfgLayout.XTokenGlbCfgLayout XTokenGlbCfgLayout) {
			StringWriter stringWriter = new StringWriter();
			XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer serializer = new XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer();
			serializer.Serialize(stringWriter, XTokenGlbCfgLayout);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// The reader is closed after parsing, and the cast result is returned with no fix-up.
		/// </summary>
		public static XTokenGlbCfgLayout.XTokenGlbCfgLayout XTokenGlbCfgLayoutFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer serializer = new XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
			return (XTokenGlbCfgLayout.XTokenGlbCfgLayout) xcfg;
		}

		public static void XTokenGlbCfgLayoutToXmlFile(XTokenGlbCfgLayout.XTokenGlbCfgLayout XTokenGlbCfgLayout, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer serializer = new XTokenGlbCfgLayoutSerializer.XTokenGlbCfgLayoutSerializer();
			serializer.Serialize(streamWriter, XTokenGlbCfgLayout);
			streamWriter.Close();
		}
		#endregion

		#region Global REGEXP
		/// <summary>
		/// Global Regexp objects get only MakeSchemaCompliant. The eight flags forced on the
		/// per-document kind are not touched here.
		/// </summary>
		public static XTokenGlbCfgRexp.XTokenGlbCfgRexp CreateXTokenGlbCfgRexp() {
			XTokenGlbCfgRexp.XTokenGlbCfgRexp XTokenGlbCfgRexp = new XTokenGlbCfgRexp.XTokenGlbCfgRexp();
			XTokenGlbCfgRexp.MakeSchemaCompliant();
			return XTokenGlbCfgRexp;
		}

		/// <summary>
		/// A direct cast without fix-up, matching the other global parsers.
		/// </summary>
		public static XTokenGlbCfgRexp.XTokenGlbCfgRexp XTokenGlbCfgRexpFromXmlString(string XTokenGlbCfgRexpString) {
			StringReader stringReader = new StringReader(XTokenGlbCfgRexpString);
			XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer serializer = new XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
			return (XTokenGlbCfgRexp.XTokenGlbCfgRexp) xcfg;
		}

		/// <summary>
		/// Serialized through the global Regexp wrapper into a StringWriter that is closed before
		/// its text is taken.
		/// </summary>
		public static string XTokenGlbCfgRexpToXmlString(XTokenGlbCfgRexp.XTokenGlbCfgRexp XTokenGlbCfgRexp) {
			StringWriter stringWriter = new StringWriter();
			XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer serializer = new XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer();
			serializer.Serialize(stringWriter, XTokenGlbCfgRexp);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// Reads from disk, closes the reader, and casts the result.
		/// </summary>
		public static XTokenGlbCfgRexp.XTokenGlbCfgRexp XTokenGlbCfgRexpFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer serializer = new XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
			return (XTokenGlbCfgRexp.XTokenGlbCfgRexp) xcfg;
		}

		public static void XTokenGlbCfgRexpToXmlFile(XTokenGlbCfgRexp.XTokenGlbCfgRexp XTokenGlbCfgRexp, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer serializer = new XTokenGlbCfgRexpSerializer.XTokenGlbCfgRexpSerializer();
			serializer.Serialize(streamWriter, XTokenGlbCfgRexp);
			streamWriter.Close();
		}
		#endregion

		#region REGEXP
        /// <summary>
        /// Forces eight specified flags: StartPage, PageBound, MaxDist, MaxLocDist, MaxPercent,
        /// MaxMatches, IgnoreBlanks and IgnoreCase. Each member must be non-null, and a non-Regexp
        /// argument becomes null, so either case throws NullReferenceException at the first failing
        /// line.
        /// </summary>
        private static XTokenCfgRexp.XTokenCfgRexp fixParsedXTokenCfgRexp( object oo ) {
            XTokenCfgRexp.XTokenCfgRexp o = oo as XTokenCfgRexp.XTokenCfgRexp;
            o.StartPage.__ValueSpecified = true;
            o.PageBound.__ValueSpecified = true;
            o.MaxDist.__ValueSpecified = true;
            o.MaxLocDist.__ValueSpecified = true;
            o.MaxPercent.__ValueSpecified = true;
            o.MaxMatches.__ValueSpecified = true;
            o.IgnoreBlanks.__ValueSpecified = true;
            o.IgnoreCase.__ValueSpecified = true;

            return o;
        }

		/// <summary>
		/// Unlike the Layout create path, the fix-up's result is assigned back; either way, the
		/// same object is returned.
		/// </summary>
		public static XTokenCfgRexp.XTokenCfgRexp CreateXTokenCfgRexp() {
			XTokenCfgRexp.XTokenCfgRexp XTokenCfgRexp = new XTokenCfgRexp.XTokenCfgRexp();
			XTokenCfgRexp.MakeSchemaCompliant();
            XTokenCfgRexp = XTokenConfigFactory.fixParsedXTokenCfgRexp( XTokenCfgRexp );
			return XTokenCfgRexp;
		}

		/// <summary>
		/// Successful parses get all eight Regexp flags forced before they are returned.
		/// </summary>
		public static XTokenCfgRexp.XTokenCfgRexp XTokenCfgRexpFromXmlString(string XTokenCfgRexpString) {
			StringReader stringReader = new StringReader(XTokenCfgRexpString);
			XTokenCfgRexpSerializer.XTokenCfgRexpSerializer serializer = new XTokenCfgRexpSerializer.XTokenCfgRexpSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
            return XTokenConfigFactory.fixParsedXTokenCfgRexp( xcfg );
		}

		/// <summary>
		/// Flags forced at parse or create time are part of the object and are serialized as they
		/// stand.
		/// </summary>
		public static string XTokenCfgRexpToXmlString(XTokenCfgRexp.XTokenCfgRexp XTokenCfgRexp) {
			StringWriter stringWriter = new StringWriter();
			XTokenCfgRexpSerializer.XTokenCfgRexpSerializer serializer = new XTokenCfgRexpSerializer.XTokenCfgRexpSerializer();
			serializer.Serialize(stringWriter, XTokenCfgRexp);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// The reader is closed before the Regexp fix-up runs on the parsed object.
		/// </summary>
		public static XTokenCfgRexp.XTokenCfgRexp XTokenCfgRexpFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenCfgRexpSerializer.XTokenCfgRexpSerializer serializer = new XTokenCfgRexpSerializer.XTokenCfgRexpSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
            return XTokenConfigFactory.fixParsedXTokenCfgRexp( xcfg );
		}

		/// <summary>
		/// Creates or overwrites filePath; Close flushes the output.
		/// </summary>
		public static void XTokenCfgRexpToXmlFile(XTokenCfgRexp.XTokenCfgRexp XTokenCfgRexp, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenCfgRexpSerializer.XTokenCfgRexpSerializer serializer = new XTokenCfgRexpSerializer.XTokenCfgRexpSerializer();
			serializer.Serialize(streamWriter, XTokenCfgRexp);
			streamWriter.Close();
		}
		#endregion

		#region PAGE GEOMETRY
		/// <summary>
		/// Global PageGeom objects, like the other global kinds, skip the flag fix-up.
		/// </summary>
		public static XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom CreateXTokenGlbCfgPageGeom() {
			XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom XTokenGlbCfgPageGeom = new XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom();
			XTokenGlbCfgPageGeom.MakeSchemaCompliant();
			return XTokenGlbCfgPageGeom;
		}

		/// <summary>
		/// A wrong-type object raises InvalidCastException at the direct cast rather than yielding
		/// null.
		/// </summary>
		public static XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom XTokenGlbCfgPageGeomFromXmlString(string XTokenGlbCfgPageGeomString) {
			StringReader stringReader = new StringReader(XTokenGlbCfgPageGeomString);
			XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer serializer = new XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
			return (XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom) xcfg;
		}

		public static string XTokenGlbCfgPageGeomToXmlString(XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom XTokenGlbCfgPageGeom) {
			StringWriter stringWriter = new StringWriter();
			XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer serializer = new XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer();
			serializer.Serialize(stringWriter, XTokenGlbCfgPageGeom);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// Reads the file, closes the reader, and casts the result with no flag changes.
		/// </summary>
		public static XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom XTokenGlbCfgPageGeomFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer serializer = new XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
			return (XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom) xcfg;
		}

		public static void XTokenGlbCfgPageGeomToXmlFile(XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom XTokenGlbCfgPageGeom, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer serializer = new XTokenGlbCfgPageGeomSerializer.XTokenGlbCfgPageGeomSerializer();
			serializer.Serialize(streamWriter, XTokenGlbCfgPageGeom);
			streamWriter.Close();
		}

        /// <summary>
        /// Forces the StartPage and PageBound specified flags, the same pair as Layout. A
        /// non-PageGeom argument becomes null and the first assignment throws.
        /// </summary>
        private static XTokenCfgPageGeom.XTokenCfgPageGeom fixParsedXTokenCfgPageGeom( object oo ) {
            XTokenCfgPageGeom.XTokenCfgPageGeom o = oo as XTokenCfgPageGeom.XTokenCfgPageGeom;
            o.StartPage.__ValueSpecified = true;
            o.PageBound.__ValueSpecified = true;

            return o;
        }

		/// <summary>
		/// MakeSchemaCompliant first, then the PageGeom fix-up, so new and parsed objects carry the
		/// same two flags.
		/// </summary>
		public static XTokenCfgPageGeom.XTokenCfgPageGeom CreateXTokenCfgPageGeom() {
			XTokenCfgPageGeom.XTokenCfgPageGeom XTokenCfgPageGeom = new XTokenCfgPageGeom.XTokenCfgPageGeom();
			XTokenCfgPageGeom.MakeSchemaCompliant();
            XTokenCfgPageGeom = fixParsedXTokenCfgPageGeom( XTokenCfgPageGeom );
			return XTokenCfgPageGeom;
		}

		/// <summary>
		/// Parse errors propagate from XmlSerializer; successful results get both page flags
		/// forced.
		/// </summary>
		public static XTokenCfgPageGeom.XTokenCfgPageGeom XTokenCfgPageGeomFromXmlString(string XTokenCfgPageGeomString) {
			StringReader stringReader = new StringReader(XTokenCfgPageGeomString);
			XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer serializer = new XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer();
		    object xcfg = serializer.Deserialize(stringReader);
			return XTokenConfigFactory.fixParsedXTokenCfgPageGeom( xcfg );
		}

		public static string XTokenCfgPageGeomToXmlString(XTokenCfgPageGeom.XTokenCfgPageGeom XTokenCfgPageGeom) {
			StringWriter stringWriter = new StringWriter();
			XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer serializer = new XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer();
			serializer.Serialize(stringWriter, XTokenCfgPageGeom);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// The reader is closed before the fix-up is applied to the parsed object.
		/// </summary>
		public static XTokenCfgPageGeom.XTokenCfgPageGeom XTokenCfgPageGeomFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer serializer = new XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer();
		    object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
            return XTokenConfigFactory.fixParsedXTokenCfgPageGeom( xcfg );
		}

		/// <summary>
		/// Creates or overwrites the file at filePath.
		/// </summary>
		public static void XTokenCfgPageGeomToXmlFile(XTokenCfgPageGeom.XTokenCfgPageGeom XTokenCfgPageGeom, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer serializer = new XTokenCfgPageGeomSerializer.XTokenCfgPageGeomSerializer();
			serializer.Serialize(streamWriter, XTokenCfgPageGeom);
			streamWriter.Close();
		}
		#endregion

		#region DATABASE
		/// <summary>
		/// Only converts with as and sets no flags, so a Database object comes back unchanged and
		/// any other object comes back as null.
		/// </summary>
		private static XTokenCfgDatabase.XTokenCfgDatabase fixParsedXTokenCfgDatabase( object oo ) {
			XTokenCfgDatabase.XTokenCfgDatabase o = oo as XTokenCfgDatabase.XTokenCfgDatabase;

			return o;
		}

		/// <summary>
		/// The fix-up passes the prepared object straight through, so this returns exactly what
		/// MakeSchemaCompliant left.
		/// </summary>
		public static XTokenCfgDatabase.XTokenCfgDatabase CreateXTokenCfgDatabase() {
			XTokenCfgDatabase.XTokenCfgDatabase XTokenCfgDatabase = new XTokenCfgDatabase.XTokenCfgDatabase();
			XTokenCfgDatabase.MakeSchemaCompliant();
			XTokenCfgDatabase = fixParsedXTokenCfgDatabase( XTokenCfgDatabase );
			return XTokenCfgDatabase;
		}

		/// <summary>
		/// The Database helper sets nothing, so the returned object is the one the serializer
		/// built.
		/// </summary>
		public static XTokenCfgDatabase.XTokenCfgDatabase XTokenCfgDatabaseFromXmlString(string XTokenCfgDatabaseString) {
			StringReader stringReader = new StringReader(XTokenCfgDatabaseString);
			XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer serializer = new XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer();
			object xcfg = serializer.Deserialize(stringReader);
			return XTokenConfigFactory.fixParsedXTokenCfgDatabase( xcfg );
		}

		/// <summary>
		/// Serialized through the Database wrapper; ToString is read after Close.
		/// </summary>
		public static string XTokenCfgDatabaseToXmlString(XTokenCfgDatabase.XTokenCfgDatabase XTokenCfgDatabase) {
			StringWriter stringWriter = new StringWriter();
			XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer serializer = new XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer();
			serializer.Serialize(stringWriter, XTokenCfgDatabase);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// Reads the file, closes the reader, and returns the parsed object after the no-op fix-up.
		/// </summary>
		public static XTokenCfgDatabase.XTokenCfgDatabase XTokenCfgDatabaseFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer serializer = new XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer();
			object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
			return XTokenConfigFactory.fixParsedXTokenCfgDatabase( xcfg );
		}

		/// <summary>
		/// Overwrites any existing file and flushes on Close.
		/// </summary>
		public static void XTokenCfgDatabaseToXmlFile(XTokenCfgDatabase.XTokenCfgDatabase XTokenCfgDatabase, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer serializer = new XTokenCfgDatabaseSerializer.XTokenCfgDatabaseSerializer();
			serializer.Serialize(streamWriter, XTokenCfgDatabase);
			streamWriter.Close();
		}
		#endregion

		#region BARCODE
		/// <summary>
		/// Same effect as the Database helper: an as conversion with no flags set.
		/// </summary>
		private static XTokenCfgBarcode.XTokenCfgBarcode fixParsedXTokenCfgBarcode( object oo ) {
			XTokenCfgBarcode.XTokenCfgBarcode o = oo as XTokenCfgBarcode.XTokenCfgBarcode;

			return o;
		}

		/// <summary>
		/// Returns the object MakeSchemaCompliant prepared; the Barcode fix-up leaves it as is.
		/// </summary>
		public static XTokenCfgBarcode.XTokenCfgBarcode CreateXTokenCfgBarcode() {
			XTokenCfgBarcode.XTokenCfgBarcode XTokenCfgBarcode = new XTokenCfgBarcode.XTokenCfgBarcode();
			XTokenCfgBarcode.MakeSchemaCompliant();
			XTokenCfgBarcode = fixParsedXTokenCfgBarcode( XTokenCfgBarcode );
			return XTokenCfgBarcode;
		}

		/// <summary>
		/// Errors from XmlSerializer propagate to the caller; a successful parse is returned
		/// unchanged.
		/// </summary>
		public static XTokenCfgBarcode.XTokenCfgBarcode XTokenCfgBarcodeFromXmlString(string XTokenCfgBarcodeString) {
			StringReader stringReader = new StringReader(XTokenCfgBarcodeString);
			XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer serializer = new XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer();
			object xcfg = serializer.Deserialize(stringReader);
			return XTokenConfigFactory.fixParsedXTokenCfgBarcode( xcfg );
		}

		public static string XTokenCfgBarcodeToXmlString(XTokenCfgBarcode.XTokenCfgBarcode XTokenCfgBarcode) {
			StringWriter stringWriter = new StringWriter();
			XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer serializer = new XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer();
			serializer.Serialize(stringWriter, XTokenCfgBarcode);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		/// <summary>
		/// The reader is closed before the result passes through the Barcode helper.
		/// </summary>
		public static XTokenCfgBarcode.XTokenCfgBarcode XTokenCfgBarcodeFromXmlFile(string filePath) {
			StreamReader streamReader = new StreamReader(filePath);
			XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer serializer = new XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer();
			object xcfg = serializer.Deserialize(streamReader);
			streamReader.Close();
			return XTokenConfigFactory.fixParsedXTokenCfgBarcode( xcfg );
		}

		/// <summary>
		/// Creates or overwrites filePath and flushes the XML on Close.
		/// </summary>
		public static void XTokenCfgBarcodeToXmlFile(XTokenCfgBarcode.XTokenCfgBarcode XTokenCfgBarcode, string filePath) {
			StreamWriter streamWriter = new StreamWriter(filePath);
			XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer serializer = new XTokenCfgBarcodeSerializer.XTokenCfgBarcodeSerializer();
			serializer.Serialize(streamWriter, XTokenCfgBarcode);
			streamWriter.Close();
		}
		#endregion

	}
}
