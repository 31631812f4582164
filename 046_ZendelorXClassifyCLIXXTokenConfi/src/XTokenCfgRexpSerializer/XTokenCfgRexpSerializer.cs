#pragma warning disable 1591

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexpSerializer {
    using System.Xml.Serialization;

    /// <summary>
    /// Serializer for exactly one root type, XTokenCfgRexp. A reader and a writer can be supplied
    /// through the constructors; when neither is supplied, creation is left to
    /// XTokenCfgRexpSerializerBase.
    /// </summary>
    internal sealed class XTokenCfgRexpSerializer : XTokenCfgRexpSerializerBase {
        
        /// <summary>
        /// Reader returned by CreateReader when not null; the same instance is handed out on every
        /// call rather than a new one per deserialization.
        /// </summary>
        private XTokenCfgRexpReader _reader;
        
        /// <summary>
        /// Writer returned by CreateWriter when not null; like _reader, the same instance is
        /// returned on every call.
        /// </summary>
        private XTokenCfgRexpWriter _writer;
        
        /// <summary>
        /// Leaves both fields null, so CreateReader and CreateWriter always defer to the base
        /// class; XmlSerializerContract builds its instances this way.
        /// </summary>
        public XTokenCfgRexpSerializer() {
        }

        /// <summary>
        /// Supplies only a reader, so deserialization uses it while serialization still gets its
        /// writer from the base class.
        /// </summary>
        public XTokenCfgRexpSerializer(XTokenCfgRexpReader reader) {
            this._reader = reader;
        }
        
        /// <summary>
        /// Supplies only a writer, so serialization uses it while deserialization still gets its
        /// reader from the base class.
        /// </summary>
        public XTokenCfgRexpSerializer(XTokenCfgRexpWriter writer) {
            this._writer = writer;
        }
        
        /// <summary>
        /// Supplies both directions at once; passing null for either argument gives the same
        /// fallback as leaving that field unset.
        /// </summary>
        public XTokenCfgRexpSerializer(XTokenCfgRexpReader reader, XTokenCfgRexpWriter writer) {
            this._reader = reader;
            this._writer = writer;
        }
        
        /// <summary>
        /// Returns the supplied reader when one was given, otherwise whatever the base class
        /// creates. Deserialize casts the result to BaseReader, so whatever is returned here has to
        /// be a BaseReader or derive from it, or the cast throws InvalidCastException.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if ((this._reader != null)) {
                return this._reader;
            }
            return base.CreateReader();
        }
        
        /// <summary>
        /// Returns the supplied writer when one was given, otherwise the base class's writer.
        /// Serialize casts the result to BaseWriter, so the same type requirement as in
        /// CreateReader applies.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if ((this._writer != null)) {
                return this._writer;
            }
            return base.CreateWriter();
        }

        /// <summary>
        /// Returns a value indicating whether the XmlSerializer can deserialize a specified XML document.
        /// </summary>
        /// <param name="xmlReader"><see cref="T:System.Xml.XmlReader" /> that points to the XML document to deserialize. </param>
        /// <returns>true if this XmlSerializer can deserialize the object that the <see cref="T:System.Xml.XmlReader" /> points to; otherwise, false.</returns>
        public override bool CanDeserialize(System.Xml.XmlReader xmlReader) {
            // IsStartElement first calls MoveToContent, so leading whitespace and comments are
            // consumed even when the answer is false. Both the local name and the namespace must
            // match, so an XTokenCfgRexp element in any other namespace gives false.
            return xmlReader.IsStartElement(@"XTokenCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
        }

        /// <summary>
        /// The cast to BaseWriter throws InvalidCastException for a writer of any other type.
        /// objectToSerialize is passed on untyped; its type is checked only inside
        /// Write12_XTokenCfgRexp.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((BaseWriter)(writer)).Write12_XTokenCfgRexp(objectToSerialize);
        }
        
        /// <summary>
        /// Same cast requirement as Serialize, with BaseReader. The result is null when the input
        /// has no element at the current position; see Read12_XTokenCfgRexp.
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((BaseReader)(reader)).Read12_XTokenCfgRexp();
        }

        /// <summary>
        /// Writes an XTokenCfgRexp tree as XML. Every element goes into the schema namespace, while
        /// the Global attribute is written with an empty namespace argument. A null child property
        /// leaves its element out, and optional scalars appear only when their Specified flag is
        /// true.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            
            /// <summary>
            /// Entry point for one document: starts the document, then writes either an empty root
            /// element for null input or the full tree. The cast of o to XTokenCfgRexp throws
            /// InvalidCastException when a different unrelated type is passed in.
            /// </summary>
            protected internal void Write12_XTokenCfgRexp(object o) {
                this.WriteStartDocument();
                if ((o == null)) {
                    // A null root still produces an element, just with no children or attributes.
                    // Read11_XTokenCfgRexp turns an empty root into a freshly constructed object,
                    // so serializing null and reading it back yields a non-null object with every
                    // field at its default.
                    this.WriteEmptyTag(@"XTokenCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                    return;
                }
                this.TopLevelElement();
                // Called with isNullable false and needType false. The null case was already
                // handled above, no xsi:type is written, and the exact-type check in
                // Write11_XTokenCfgRexp therefore always runs.
                this.Write11_XTokenCfgRexp(@"XTokenCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp)(o)), false, false);
            }
            
            /// <summary>
            /// Writes one XTokenCfgRexp element named n in namespace ns. Children always follow
            /// this order: Definition, then StartPage, PageBound, MaxMatches, MaxDist, MaxLocDist,
            /// MaxPercent, IgnoreCase, IgnoreBlanks, IgnoreChars, then StartAtWord and StopAtWord.
            /// The reader in this file accepts them in any order.
            /// </summary>
            private void Write11_XTokenCfgRexp(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp o, bool isNullable, bool needType) {
                if ((o == null)) {
                    // Every call in this file passes isNullable false, so a null object writes
                    // nothing at all; only a true value would produce an element marked with
                    // xsi:nil.
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                // With needType false the runtime type must be exactly XTokenCfgRexp. A derived
                // instance throws the exception built by CreateUnknownTypeException, since no
                // xsi:type would tell a reader which class to create.
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                // needType is false on every call here, so this xsi:type branch is never reached
                // from the code in this file.
                if ((needType == true)) {
                    this.WriteXsiType(@"XTokenCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                // Definition is a plain string child. When __Definition is null,
                // WriteElementString writes nothing, so the element is absent rather than empty
                // and the reader keeps the constructor's value.
                this.WriteElementString(@"Definition", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((string)(o.__Definition)));
                // Each wrapper child goes through its own WriteN method with isNullable false, so
                // a null property such as __StartPage simply leaves that element out of the
                // output.
                this.Write2_StartPage(@"StartPage", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage)(o.__StartPage)), false, false);
                this.Write3_PageBound(@"PageBound", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound)(o.__PageBound)), false, false);
                this.Write4_MaxMatches(@"MaxMatches", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches)(o.__MaxMatches)), false, false);
                this.Write5_MaxDist(@"MaxDist", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist)(o.__MaxDist)), false, false);
                this.Write6_MaxLocDist(@"MaxLocDist", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist)(o.__MaxLocDist)), false, false);
                this.Write7_MaxPercent(@"MaxPercent", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent)(o.__MaxPercent)), false, false);
                this.Write8_IgnoreCase(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase)(o.__IgnoreCase)), false, false);
                this.Write9_IgnoreBlanks(@"IgnoreBlanks", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks)(o.__IgnoreBlanks)), false, false);
                this.Write10_IgnoreChars(@"IgnoreChars", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars)(o.__IgnoreChars)), false, false);
                // Presence of StartAtWord is carried by __StartAtWordSpecified, not by null. When
                // the flag is false nothing is written and a reader leaves its default. Example:
                // flag true and value true writes StartAtWord with the text true.
                if (((bool)(o.__StartAtWordSpecified))) {
                    bool __o__StartAtWord = ((bool)(o.__StartAtWord));
                    // XmlConvert.ToString(bool) yields only the lowercase words true and false,
                    // which XmlConvert.ToBoolean in the reader parses back; that fixed output is
                    // why the raw, unescaped write is used here.
                    this.WriteElementStringRaw(@"StartAtWord", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", System.Xml.XmlConvert.ToString(__o__StartAtWord));
                }
                // Same rule as StartAtWord: the element appears only when __StopAtWordSpecified is
                // true, and BaseReader sets that flag whenever it reads the element.
                if (((bool)(o.__StopAtWordSpecified))) {
                    bool __o__StopAtWord = ((bool)(o.__StopAtWord));
                    this.WriteElementStringRaw(@"StopAtWord", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd", System.Xml.XmlConvert.ToString(__o__StopAtWord));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the IgnoreChars wrapper, the one whose value is a string rather than a number
            /// or boolean. It writes the Global attribute when specified, then __Value as text when
            /// it is not null. An empty string gives an element with no text, which reads back with
            /// __Value left as the constructor set it.
            /// </summary>
            private void Write10_IgnoreChars(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"IgnoreChars", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                // Global is written only when __GlobalSpecified is true; otherwise the attribute
                // is left off, and the reader then leaves both __Global and __GlobalSpecified
                // untouched.
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // Here null, not a Specified flag, decides whether text is written. WriteValue
                // escapes markup characters, so a value such as a less-than sign comes back
                // unchanged after reading.
                if (((string)(o.__Value)) != null) {
                    this.WriteValue(((string)(o.__Value)));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the IgnoreBlanks wrapper: the optional Global attribute, then the boolean
            /// __Value as text, but only when __ValueSpecified is true. Example: Global unset,
            /// ValueSpecified true and Value false give an IgnoreBlanks element whose text is
            /// false. With ValueSpecified false the element is written empty.
            /// </summary>
            private void Write9_IgnoreBlanks(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"IgnoreBlanks", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                // Global is emitted independently of the value, so an element can carry Global
                // alone, the value alone, both, or neither.
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // The boolean text comes from XmlConvert.ToString, so it is always true or false,
                // never 1 or 0, even if the value was read from a 1 or a 0.
                if (((bool)(o.__ValueSpecified))) {
                    bool __o__Value = ((bool)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the IgnoreCase wrapper in the same way as IgnoreBlanks. Example:
            /// __GlobalSpecified true with __Global true and __ValueSpecified false give an empty
            /// IgnoreCase element with Global set to true, which reads back with Global set and
            /// __Value at its default.
            /// </summary>
            private void Write8_IgnoreCase(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // Without __ValueSpecified the boolean __Value is skipped even when it is true, so
                // setting __Value alone has no effect on the output.
                if (((bool)(o.__ValueSpecified))) {
                    bool __o__Value = ((bool)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the MaxPercent wrapper: the optional Global attribute, then the integer
            /// __Value as text when __ValueSpecified is true. No range is enforced here, so any
            /// int, including negatives or values above 100, is written as given.
            /// </summary>
            private void Write7_MaxPercent(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"MaxPercent", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // XmlConvert.ToString(int) uses invariant formatting, so 75 becomes 75 and -5
                // becomes -5, with no group separators whatever the current culture.
                if (((bool)(o.__ValueSpecified))) {
                    int __o__Value = ((int)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the MaxLocDist wrapper with the same layout as MaxPercent: optional Global
            /// attribute, then the integer value only when its Specified flag is set.
            /// </summary>
            private void Write6_MaxLocDist(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"MaxLocDist", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // Example: __ValueSpecified true and __Value 1500 write the text 1500; with
                // __ValueSpecified false the element is written with no text, even though __Value
                // still holds 1500.
                if (((bool)(o.__ValueSpecified))) {
                    int __o__Value = ((int)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the MaxDist wrapper: optional Global attribute and, when specified, the
            /// integer value as invariant text.
            /// </summary>
            private void Write5_MaxDist(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"MaxDist", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // The value is written as element content, not as an attribute, so the reader has
                // to pick it up from the text loop in Read5_MaxDist.
                if (((bool)(o.__ValueSpecified))) {
                    int __o__Value = ((int)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the MaxMatches wrapper: optional Global attribute, then the integer value
            /// when __ValueSpecified is true.
            /// </summary>
            private void Write4_MaxMatches(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"MaxMatches", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // Example: __Value 0 with __ValueSpecified true writes the text 0, which differs
                // from leaving the element empty; only the flag separates a real zero from an
                // unset value.
                if (((bool)(o.__ValueSpecified))) {
                    int __o__Value = ((int)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the PageBound wrapper: optional Global attribute, then the integer value when
            /// specified. Read3_PageBound sets __ValueSpecified when it parses text, so a bound
            /// that was read in is written back out again on the next save.
            /// </summary>
            private void Write3_PageBound(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"PageBound", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // The integer is copied into a local before conversion; XmlConvert.ToString keeps
                // negative values as written, so -1 goes out as -1.
                if (((bool)(o.__ValueSpecified))) {
                    int __o__Value = ((int)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the StartPage wrapper, the first child after Definition. It writes the
            /// optional Global attribute, then the integer value when specified. Read2_StartPage
            /// sets __ValueSpecified when it reads text, so a parsed start page survives a
            /// read-then-write cycle.
            /// </summary>
            private void Write2_StartPage(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType(@"StartPage", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                }
                if (((bool)(o.__GlobalSpecified))) {
                    this.WriteAttribute(@"Global", @"", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // Example: __ValueSpecified true and __Value 3 write StartPage with the text 3,
                // which Read2_StartPage turns back into 3 with the flag set again.
                if (((bool)(o.__ValueSpecified))) {
                    int __o__Value = ((int)(o.__Value));
                    this.WriteValue(System.Xml.XmlConvert.ToString(__o__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Registers nothing; no method in BaseWriter looks up a callback.
            /// </summary>
            protected override void InitCallbacks() {
            }
        }

        /// <summary>
        /// Rebuilds an XTokenCfgRexp from XML. Each ReadN method follows the same steps: optional
        /// xsi:nil and xsi:type checks, then attributes, an early return for an empty element, and
        /// a loop over content until the matching end tag. Element and attribute names are compared
        /// against the id fields filled by InitIDs.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            private string id11_IgnoreBlanks;
            
            private string id14_StopAtWord;
            
            private string id4_StartPage;
            
            private string id7_MaxDist;
            
            private string id9_MaxPercent;
            
            /// <summary>
            /// Atom for the attribute name Global, shared by all nine wrapper readers.
            /// </summary>
            private string id15_Global;
            
            private string id5_PageBound;
            
            private string id6_MaxMatches;
            
            /// <summary>
            /// Atom for the schema namespace. Every element name here is accepted only when its
            /// NamespaceURI equals this value.
            /// </summary>
            private string id2_Item;
            
            private string id3_Definition;
            
            /// <summary>
            /// Atom for the namespace that the Global attribute must carry, added from the same
            /// literal that BaseWriter passes when it writes Global.
            /// </summary>
            private string id16_Item;
            
            private string id12_IgnoreChars;
            
            private string id10_IgnoreCase;
            
            private string id13_StartAtWord;
            
            private string id8_MaxLocDist;
            
            /// <summary>
            /// Atom for the root element name, also used when checking an xsi:type on the root.
            /// </summary>
            private string id1_XTokenCfgRexp;
            
            /// <summary>
            /// Entry point for deserialization. It moves past leading whitespace and comments to
            /// the first content node, which must be the XTokenCfgRexp element in the schema
            /// namespace.
            /// </summary>
            protected internal object Read12_XTokenCfgRexp() {
                object o = null;
                // MoveToContent is needed because the input may start with a declaration,
                // whitespace or comments before the root.
                Reader.MoveToContent();
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((Reader.LocalName == id1_XTokenCfgRexp) 
                                && (Reader.NamespaceURI == id2_Item))) {
                        // isNullable false means xsi:nil on the root is not checked; checkType
                        // true means any xsi:type present must name XTokenCfgRexp.
                        o = this.Read11_XTokenCfgRexp(false, true);
                    }
                    else {
                        // An element with a different name or namespace throws the exception built
                        // by CreateUnknownNodeException instead of returning null.
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    // A non-element node, for example at end of input, is only reported through
                    // UnknownNode with the expected qualified name, and o stays null as the
                    // result.
                    this.UnknownNode(null, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:XTokenCfgRexp");
                }
                return ((object)(o));
            }
            
            /// <summary>
            /// Builds one XTokenCfgRexp from the current element and leaves the reader just after
            /// its end tag, or after the element itself when it is empty.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp Read11_XTokenCfgRexp(bool isNullable, bool checkType) {
                // xsi:type is read only when checkType is true; GetXsiType returns null when the
                // attribute is absent.
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                // ReadNull is used only for nullable callers. The one caller,
                // Read12_XTokenCfgRexp, passes false, so isNull stays false.
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                // The empty branch accepts a missing xsi:type. A present one must match both the
                // name atom and the namespace atom, or CreateUnknownTypeException's exception is
                // thrown.
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id1_XTokenCfgRexp) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                // The object is created before any content is read, so every child absent from the
                // XML keeps the value the XTokenCfgRexp constructor gives it.
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp();
                // One flag per child, in the order Definition, StartPage, PageBound, MaxMatches,
                // MaxDist, MaxLocDist, MaxPercent, IgnoreCase, IgnoreBlanks, IgnoreChars,
                // StartAtWord, StopAtWord. A set flag sends a repeat of that child to UnknownNode.
                // Example: two Definition elements keep the first text and report the second.
                bool[] paramsRead = new bool[12];
                // The root defines no attributes, so each attribute other than an xmlns
                // declaration is handed to UnknownNode and reading goes on.
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                // Returns from the last attribute to the element node, so IsEmptyElement and
                // ReadStartElement look at the element itself.
                Reader.MoveToElement();
                // An empty root has no end tag to consume, so Skip moves past it and the fresh
                // object is returned with defaults. This is how the null-root output of
                // Write12_XTokenCfgRexp reads back.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                // Consumes the start tag; MoveToContent then skips whitespace and comments, so the
                // loop begins on a child element, text or the end tag.
                Reader.ReadStartElement();
                Reader.MoveToContent();
                // whileIterations0 and readerCount0 are passed to CheckReaderCount on every pass,
                // which lets the base class end the loop with an exception if passes stop
                // consuming input.
                int whileIterations0 = 0;
                int readerCount0 = ReaderCount;
                // Runs until the closing root tag or the end of input, shown by NodeType None.
                // Each pass looks at one node and either reads it into o or reports it.
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        if (((paramsRead[0] == false) 
                                    && ((Reader.LocalName == id3_Definition) 
                                    && (Reader.NamespaceURI == id2_Item)))) {
                            // ReadElementString returns the element's text and moves past its end
                            // tag; it throws an XmlException if Definition contains a child
                            // element.
                            o.__Definition = Reader.ReadElementString();
                            paramsRead[0] = true;
                        }
                        else {
                            if (((paramsRead[1] == false) 
                                        && ((Reader.LocalName == id4_StartPage) 
                                        && (Reader.NamespaceURI == id2_Item)))) {
                                // Nested wrappers are read with isNullable false and checkType
                                // true, so xsi:nil is not checked, and an xsi:type naming anything
                                // other than the wrapper's own type throws.
                                o.__StartPage = this.Read2_StartPage(false, true);
                                paramsRead[1] = true;
                            }
                            else {
                                if (((paramsRead[2] == false) 
                                            && ((Reader.LocalName == id5_PageBound) 
                                            && (Reader.NamespaceURI == id2_Item)))) {
                                    o.__PageBound = this.Read3_PageBound(false, true);
                                    paramsRead[2] = true;
                                }
                                else {
                                    if (((paramsRead[3] == false) 
                                                && ((Reader.LocalName == id6_MaxMatches) 
                                                && (Reader.NamespaceURI == id2_Item)))) {
                                        o.__MaxMatches = this.Read4_MaxMatches(false, true);
                                        paramsRead[3] = true;
                                    }
                                    else {
                                        if (((paramsRead[4] == false) 
                                                    && ((Reader.LocalName == id7_MaxDist) 
                                                    && (Reader.NamespaceURI == id2_Item)))) {
                                            o.__MaxDist = this.Read5_MaxDist(false, true);
                                            paramsRead[4] = true;
                                        }
                                        else {
                                            if (((paramsRead[5] == false) 
                                                        && ((Reader.LocalName == id8_MaxLocDist) 
                                                        && (Reader.NamespaceURI == id2_Item)))) {
                                                o.__MaxLocDist = this.Read6_MaxLocDist(false, true);
                                                paramsRead[5] = true;
                                            }
                                            else {
                                                if (((paramsRead[6] == false) 
                                                            && ((Reader.LocalName == id9_MaxPercent) 
                                                            && (Reader.NamespaceURI == id2_Item)))) {
                                                    o.__MaxPercent = this.Read7_MaxPercent(false, true);
                                                    paramsRead[6] = true;
                                                }
                                                else {
                                                    if (((paramsRead[7] == false) 
                                                                && ((Reader.LocalName == id10_IgnoreCase) 
                                                                && (Reader.NamespaceURI == id2_Item)))) {
                                                        o.__IgnoreCase = this.Read8_IgnoreCase(false, true);
                                                        paramsRead[7] = true;
                                                    }
                                                    else {
                                                        if (((paramsRead[8] == false) 
                                                                    && ((Reader.LocalName == id11_IgnoreBlanks) 
                                                                    && (Reader.NamespaceURI == id2_Item)))) {
                                                            o.__IgnoreBlanks = this.Read9_IgnoreBlanks(false, true);
                                                            paramsRead[8] = true;
                                                        }
                                                        else {
                                                            if (((paramsRead[9] == false) 
                                                                        && ((Reader.LocalName == id12_IgnoreChars) 
                                                                        && (Reader.NamespaceURI == id2_Item)))) {
                                                                o.__IgnoreChars = this.Read10_IgnoreChars(false, true);
                                                                paramsRead[9] = true;
                                                            }
                                                            else {
                                                                if (((paramsRead[10] == false) 
                                                                            && ((Reader.LocalName == id13_StartAtWord) 
                                                                            && (Reader.NamespaceURI == id2_Item)))) {
                                                                    // The Specified flag is what later makes BaseWriter
                                                                    // write StartAtWord again. XmlConvert.ToBoolean
                                                                    // accepts true, false, 1 and 0, so a StartAtWord
                                                                    // with the text 1 reads as true and is written back
                                                                    // as true. Other text throws FormatException.
                                                                    o.__StartAtWordSpecified = true;
                                                                    o.__StartAtWord = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                    paramsRead[10] = true;
                                                                }
                                                                else {
                                                                    if (((paramsRead[11] == false) 
                                                                                && ((Reader.LocalName == id14_StopAtWord) 
                                                                                && (Reader.NamespaceURI == id2_Item)))) {
                                                                        // Same handling as StartAtWord: the flag is set,
                                                                        // then the text is parsed as a boolean.
                                                                        o.__StopAtWordSpecified = true;
                                                                        o.__StopAtWord = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                                                                        paramsRead[11] = true;
                                                                    }
                                                                    else {
                                                                        // Reached by any element that is not one of the
                                                                        // twelve children, or that repeats one already read.
                                                                        // The string lists the expected qualified names for
                                                                        // the unknown-element report, and reading then
                                                                        // continues with the next node.
                                                                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:Definition, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:PageBound, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxMatches, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxDist, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxLocDist, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxPercent, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:IgnoreBlanks, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:IgnoreChars, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:StartAtWord, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:StopAtWord");
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else {
                        // Text, CDATA or other non-element content directly under the root is not
                        // part of the model and is reported the same way.
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:Definition, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:PageBound, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxMatches, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxDist, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxLocDist, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:MaxPercent, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:IgnoreBlanks, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:IgnoreChars, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:StartAtWord, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:StopAtWord");
                    }
                    // Skips whitespace and comments between children so the loop condition sees
                    // the next element or the end tag.
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                // Consumes the closing root tag, leaving the reader on whatever follows the root
                // element.
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the IgnoreChars wrapper: the Global attribute first, then the element's text
            /// kept as a string without parsing.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars Read10_IgnoreChars(bool isNullable, bool checkType) {
                // The xsi:type check matches Read11_XTokenCfgRexp, using the IgnoreChars name
                // atom.
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id12_IgnoreChars) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars();
                bool[] paramsRead = new bool[2];
                // Global is matched by the id15_Global and id16_Item atoms. XmlConvert.ToBoolean
                // turns the attribute text 1 into true and throws FormatException on text such as
                // yes; on success __GlobalSpecified becomes true, so the writer emits Global
                // again.
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        // Namespace declarations are ignored; any other attribute is reported with
                        // Global given as the expected name.
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // Attributes are read before this check, so an empty IgnoreChars with Global set
                // to false still keeps Global false with __GlobalSpecified true, while __Value
                // stays as constructed.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                // Whitespace-only content is skipped by the MoveToContent that follows, so an
                // IgnoreChars holding only spaces leaves __Value unchanged.
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations1 = 0;
                int readerCount1 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    string tmp2 = null;
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        // A child element inside IgnoreChars is not part of this type; it is
                        // reported, not read.
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // ReadString is called with trim false, so spaces inside the text,
                            // including leading and trailing ones, are kept in __Value.
                            tmp2 = this.ReadString(tmp2, false);
                            o.__Value = tmp2;
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    // Moves past comments or whitespace after the text so the loop ends on the
                    // closing tag.
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                }
                // Consumes the IgnoreChars end tag and returns control to the loop in
                // Read11_XTokenCfgRexp.
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the IgnoreBlanks wrapper: the Global attribute, then the text parsed as a
            /// boolean. Example: IgnoreBlanks with Global set to true and text 0 gives __Global
            /// true, __GlobalSpecified true and __Value false.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks Read9_IgnoreBlanks(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id11_IgnoreBlanks) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                // A new object is built for each element, so anything not present in the XML keeps
                // the IgnoreBlanks constructor's value.
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // An empty element returns here with only the attribute values applied.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations2 = 0;
                int readerCount2 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    // Nested elements are not allowed inside IgnoreBlanks and are reported as
                    // unknown.
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // XmlConvert.ToBoolean accepts true, false, 1 and 0, with surrounding
                            // whitespace; any other text throws FormatException and aborts the
                            // whole deserialization.
                            o.__Value = System.Xml.XmlConvert.ToBoolean(Reader.ReadString());
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations2, ref readerCount2);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the IgnoreCase wrapper in the same way as IgnoreBlanks: the Global attribute,
            /// then the boolean text.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase Read8_IgnoreCase(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id10_IgnoreCase) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                // Each call builds a new IgnoreCase, so values from an earlier document never
                // carry over.
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // Example: an empty IgnoreCase with no attributes returns an object with every
                // field at its constructor default.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations3 = 0;
                int readerCount3 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // Text such as TRUE is outside what XmlConvert.ToBoolean accepts and
                            // throws FormatException; only lowercase true and false, or 1 and 0,
                            // parse.
                            o.__Value = System.Xml.XmlConvert.ToBoolean(Reader.ReadString());
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations3, ref readerCount3);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the MaxPercent wrapper: the Global attribute, then the text parsed as a 32-bit
            /// integer. No range is checked, so 250 or -1 are stored as given.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent Read7_MaxPercent(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id9_MaxPercent) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // An empty MaxPercent returns here with the value left as constructed.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations4 = 0;
                int readerCount4 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // XmlConvert.ToInt32 parses culture-independently: 75 gives 75, 7.5
                            // throws FormatException, and 3000000000 throws OverflowException
                            // because it exceeds the int range.
                            o.__Value = System.Xml.XmlConvert.ToInt32(Reader.ReadString());
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations4, ref readerCount4);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the MaxLocDist wrapper: the Global attribute, then the integer text, following
            /// the same steps as Read7_MaxPercent.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist Read6_MaxLocDist(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id8_MaxLocDist) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // Attributes were already applied above, so an empty MaxLocDist with Global set
                // still reports Global as specified.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations5 = 0;
                int readerCount5 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // Example: text 12 gives __Value 12; an empty string or letters throw
                            // FormatException from XmlConvert.ToInt32.
                            o.__Value = System.Xml.XmlConvert.ToInt32(Reader.ReadString());
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations5, ref readerCount5);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the MaxDist wrapper: the Global attribute, then the integer text.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist Read5_MaxDist(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id7_MaxDist) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // Returns the new object without entering the loop when the element has no
                // content.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations6 = 0;
                int readerCount6 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // Surrounding whitespace in the text is allowed by XmlConvert.ToInt32,
                            // so a padded 40 still parses as 40.
                            o.__Value = System.Xml.XmlConvert.ToInt32(Reader.ReadString());
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations6, ref readerCount6);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the MaxMatches wrapper: the Global attribute, then the integer text.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches Read4_MaxMatches(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id6_MaxMatches) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // With no content, MaxMatches keeps whatever value its constructor gives.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations7 = 0;
                int readerCount7 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // A leading plus or minus sign is accepted, so -3 parses to -3; no
                            // check rejects negative counts here.
                            o.__Value = System.Xml.XmlConvert.ToInt32(Reader.ReadString());
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations7, ref readerCount7);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the PageBound wrapper: the Global attribute, then the integer text, and it
            /// also marks the value as specified.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound Read3_PageBound(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id5_PageBound) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // For an empty PageBound, __ValueSpecified is left alone, so Write3_PageBound
                // writes it back without text unless the constructor set the flag.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations8 = 0;
                int readerCount8 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // The text is parsed before the flag is set, so text that fails to
                            // parse throws before __ValueSpecified changes.
                            o.__Value = System.Xml.XmlConvert.ToInt32(Reader.ReadString());
                            // Setting __ValueSpecified makes Write3_PageBound emit the number
                            // again. Example: PageBound with the text 10 gives __Value 10 with the
                            // flag true, which is written back as 10.
                            o.__ValueSpecified = true;
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations8, ref readerCount8);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the StartPage wrapper: the Global attribute, then the integer text, marking
            /// the value as specified just as Read3_PageBound does.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage Read2_StartPage(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType == null))) {
                }
                else {
                    if (((checkType == true) 
                                && ((xsiType.Name != id4_StartPage) 
                                || (xsiType.Namespace != id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage();
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((Reader.LocalName == id15_Global) 
                                && (Reader.NamespaceURI == id16_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        if (!IsXmlnsAttribute(Reader.Name)) {
                            UnknownNode(o, @":Global");
                        }
                    }
                }
                Reader.MoveToElement();
                // For an empty StartPage the attribute values are kept, and the value and its flag
                // stay as constructed.
                if ((Reader.IsEmptyElement == true)) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations9 = 0;
                int readerCount9 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, @":");
                    }
                    else {
                        if (((((Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.Whitespace)) 
                                    || (Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))) {
                            // Example: StartPage with the text 2 gives __Value 2; text 2.0 throws
                            // FormatException because XmlConvert.ToInt32 accepts no decimal point.
                            o.__Value = System.Xml.XmlConvert.ToInt32(Reader.ReadString());
                            o.__ValueSpecified = true;
                        }
                        else {
                            UnknownNode(o, @":");
                        }
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations9, ref readerCount9);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Registers nothing; no method in BaseReader looks up a callback.
            /// </summary>
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Adds each name to the reader's NameTable and keeps the returned atom; the fields
            /// stay null until this runs. The Read methods compare names against these atoms, so a
            /// name must be spelled exactly as in the XML, case included, to be recognized.
            /// </summary>
            protected override void InitIDs() {
                this.id11_IgnoreBlanks = Reader.NameTable.Add(@"IgnoreBlanks");
                this.id14_StopAtWord = Reader.NameTable.Add(@"StopAtWord");
                this.id4_StartPage = Reader.NameTable.Add(@"StartPage");
                this.id7_MaxDist = Reader.NameTable.Add(@"MaxDist");
                this.id9_MaxPercent = Reader.NameTable.Add(@"MaxPercent");
                this.id15_Global = Reader.NameTable.Add(@"Global");
                this.id5_PageBound = Reader.NameTable.Add(@"PageBound");
                this.id6_MaxMatches = Reader.NameTable.Add(@"MaxMatches");
                // The schema namespace goes into id2_Item, the one namespace every element
                // comparison uses.
                this.id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd");
                this.id3_Definition = Reader.NameTable.Add(@"Definition");
                // This atom is only compared with the namespace of the Global attribute, never
                // with element namespaces.
                this.id16_Item = Reader.NameTable.Add(@"");
                this.id12_IgnoreChars = Reader.NameTable.Add(@"IgnoreChars");
                this.id10_IgnoreCase = Reader.NameTable.Add(@"IgnoreCase");
                this.id13_StartAtWord = Reader.NameTable.Add(@"StartAtWord");
                this.id8_MaxLocDist = Reader.NameTable.Add(@"MaxLocDist");
                this.id1_XTokenCfgRexp = Reader.NameTable.Add(@"XTokenCfgRexp");
            }
        }

        /// <summary>
        /// Provides an interface to create, initialize, and use XmlSerializer instances.
        /// </summary>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation {
            
            /// <summary>
            /// Table from type key to BaseReader method name, built the first time ReadMethods is
            /// read.
            /// </summary>
            private System.Collections.Hashtable readMethods;
            
            /// <summary>
            /// Table from type key to BaseWriter method name, built the first time WriteMethods is
            /// read.
            /// </summary>
            private System.Collections.Hashtable writeMethods;
            
            /// <summary>
            /// Table from type key to a ready serializer instance, built the first time
            /// TypedSerializers is read.
            /// </summary>
            private System.Collections.Hashtable typedSerializers;
            
            /// <summary>
            /// Gets an instance of the class that the XmlSerializer uses to deserialize instances of your class.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader {
                // A new BaseReader on each access, so no reader state is shared between
                // deserializations.
                get {
                    return new BaseReader();
                }
            }
            
            /// <summary>
            /// Gets an instance of the class that the XmlSerializer uses to serialize objects.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationWriter Writer {
                // A new BaseWriter on each access, so no writer state is shared between
                // serializations.
                get {
                    return new BaseWriter();
                }
            }
            
            /// <summary>
            /// Gets a list of the methods that the XmlSerializer is capable of using to deserialize instances.
            /// </summary>
            public override System.Collections.Hashtable ReadMethods {
                // The single key maps the root type to the name of its reader entry method. The
                // key string must match the keys in WriteMethods and TypedSerializers character
                // for character.
                get {
                    if ((this.readMethods == null)) {
                        // The table is filled locally and stored only if the field is still null,
                        // so a table already stored is never replaced.
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:XTokenCfgRexp:False:"] = @"Read12_XTokenCfgRexp";
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            /// <summary>
            /// Gets list of the methods that the the XmlSerializer is capable of using to serialize instances.
            /// </summary>
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if ((this.writeMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // The same key as in ReadMethods, here mapped to the name of BaseWriter's
                        // entry method.
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:XTokenCfgRexp:False:"] = @"Write12_XTokenCfgRexp";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            /// <summary>
            /// Gets a list of the typed XmlSerializer resource classes.
            /// </summary>
            public override System.Collections.Hashtable TypedSerializers {
                // Maps the same key to a serializer object instead of a method name, built lazily
                // like the other two tables.
                get {
                    if ((this.typedSerializers == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // The instance comes from the parameterless constructor, so it supplies no
                        // reader or writer of its own and defers to the base class for both.
                        _tmp.Add(@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgRexp.xsd:XTokenCfgRexp:False:", new XTokenCfgRexpSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            /// <summary>
            /// Indicates whether the serializer can serialize the specified type.
            /// </summary>
            /// <param name="type">The <see cref="T:System.Type" /> to be serialized. </param>
            /// <returns>true if the serializer can serialize the <see cref="T:System.Type" />; otherwise, false.</returns>
            public override bool CanSerialize(System.Type type) {
                // The comparison is on exact type, so a class derived from XTokenCfgRexp gets
                // false.
                if ((type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp))) {
                    return true;
                }
                return false;
            }
            
            /// <summary>
            /// Gets an instance of the serializer that can serialize objects of the specified type.
            /// </summary>
            /// <param name="type">The .NET Framework type that can be serialized. </param>
            /// <returns>An <see cref="T:System.Xml.Serialization.XmlSerializer" /> that can serialize the specified type.</returns>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                // Returns a new serializer on each call for the exact root type, and null for any
                // other type, including derived ones.
                if ((type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp))) {
                    return new XTokenCfgRexpSerializer();
                }
                return null;
            }
        }
    }
}

#pragma warning restore 1591
