/*
 * Maps the layout object graph to and from XML in the layout schema namespace. The sealed
 * XmlSerializer subclass picks a reader and writer: a supplied XTokenCfgLayoutReader or
 * XTokenCfgLayoutWriter when given, otherwise the base class's. It tests the root element for
 * CanDeserialize and hands the actual work to BaseWriter.Write6_XTokenCfgLayout or
 * BaseReader.Read6_XTokenCfgLayout. BaseWriter writes the root, an optional ClusterId, then
 * StartPage, PageBound and Mode, each with an optional Global attribute and a text value.
 * BaseReader reverses this, accepting those children in any order but each only once, and
 * comparing names against strings that InitIDs must atomize before any read. XmlSerializerContract
 * registers the single root type with its entry points.
 */
using System;
using System.Xml.Serialization;


namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayoutSerializer {

    internal sealed class XTokenCfgLayoutSerializer : XTokenCfgLayoutSerializerBase {
        
        /// <summary>
        /// Null means the base class supplies the reader. The field is set only by the
        /// constructors, so one serializer hands the same reader to every Deserialize call.
        /// </summary>
        private XTokenCfgLayoutReader _reader;
        
        /// <summary>
        /// Null means the base class supplies the writer; otherwise this instance is reused for
        /// every Serialize call.
        /// </summary>
        private XTokenCfgLayoutWriter _writer;
        
        /// <summary>
        /// Leaves both fields null, so both directions use the base reader and writer;
        /// XmlSerializerContract creates instances this way.
        /// </summary>
        public XTokenCfgLayoutSerializer() {
        }
        
        /// <summary>
        /// Supplying an XTokenCfgLayoutReader is what makes its Deserialized events fire, because
        /// CreateReader then returns it instead of a base reader.
        /// </summary>
        public XTokenCfgLayoutSerializer(XTokenCfgLayoutReader reader) {
            this._reader = reader;
        }
        
        public XTokenCfgLayoutSerializer(XTokenCfgLayoutWriter writer) {
            this._writer = writer;
        }
        
        public XTokenCfgLayoutSerializer(XTokenCfgLayoutReader reader, XTokenCfgLayoutWriter writer) {
            this._reader = reader;
            this._writer = writer;
        }

        /// <summary>
        /// Returns the stored reader itself, so subscriptions made on it stay in effect across
        /// calls.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if ((this._reader == null)) {
                return base.CreateReader();
            }
            return this._reader;
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if ((this._writer == null)) {
                return base.CreateWriter();
            }
            return this._writer;
        }

        /// <summary>
        /// True only when the next content node is a start element named XTokenCfgLayout in the
        /// layout namespace. IsStartElement moves to content first, so leading whitespace or
        /// comments do not change the answer.
        /// </summary>
        public override bool CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement("XTokenCfgLayout", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
        }
        
        /// <summary>
        /// The cast requires the writer from CreateWriter to derive from BaseWriter, as
        /// XTokenCfgLayoutWriter does; any other writer type fails here with InvalidCastException.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((XTokenCfgLayoutSerializer.BaseWriter)(writer)).Write6_XTokenCfgLayout(objectToSerialize);
        }
        
        /// <summary>
        /// The cast requires a BaseReader, such as XTokenCfgLayoutReader. The result is the layout
        /// object, or null when the reader is not on an element.
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((XTokenCfgLayoutSerializer.BaseReader)(reader)).Read6_XTokenCfgLayout();
        }

        /// <summary>
        /// Writes one layout document. Each WriteN method takes the element name and namespace,
        /// plus flags for nil output and xsi:type output.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            
            /// <summary>
            /// Writes the document start, then either an empty root element for a null value or the
            /// full root through Write5. Passing false for both flags means no xsi:nil and no
            /// xsi:type attribute is emitted.
            /// </summary>
            protected internal void Write6_XTokenCfgLayout(object o) {
                this.WriteStartDocument();
                if ((o == null)) {
                    this.WriteEmptyTag("XTokenCfgLayout", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
                    return;
                }
                this.TopLevelElement();
                // A derived instance passes this cast but is rejected by the exact type check
                // inside Write5.
                this.Write5_XTokenCfgLayout("XTokenCfgLayout", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout)(o)), false, false);
            }
            
            /// <summary>
            /// With isNullable false a null object produces no output at all, unlike the root case
            /// in Write6, which still writes an empty tag.
            /// </summary>
            private void Write5_XTokenCfgLayout(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                // Without an xsi:type the reader could not tell a subclass apart, so anything but
                // the exact class throws instead of being written in the base shape.
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("XTokenCfgLayout", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
                }
                // ClusterId depends only on its Specified flag: __ClusterId 7 with the flag set
                // writes a ClusterId element with text 7, and with the flag clear nothing is
                // written, whatever the number.
                if (o.__ClusterIdSpecified) {
                    this.WriteElementStringRaw("ClusterId", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd", System.Xml.XmlConvert.ToString(((int)(o.__ClusterId))));
                }
                // Children always go out in the fixed order StartPage, PageBound, Mode, and a null
                // child writes nothing because isNullable is false.
                this.Write2_StartPage("StartPage", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd", o.__StartPage, false, false);
                this.Write3_PageBound("PageBound", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd", o.__PageBound, false, false);
                this.Write4_Mode("Mode", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd", o.__Mode, false, false);
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Unlike PageBound and StartPage, the Mode value is a string, so its presence is
            /// decided by null rather than by a Specified flag.
            /// </summary>
            private void Write4_Mode(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("Mode", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
                }
                // Global is written with no namespace, only when __GlobalSpecified is set, and
                // XmlConvert renders the bool as true or false.
                if (o.__GlobalSpecified) {
                    this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // The string goes out as is, and a null __Value leaves the element empty.
                if ((o.__Value != null)) {
                    this.WriteValue(o.__Value);
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// The same shape as Write4_Mode, except that the value is an Int32 gated by
            /// __ValueSpecified. XmlConvert formats it without culture, so 12 becomes the text 12.
            /// </summary>
            private void Write3_PageBound(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("PageBound", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
                }
                if (o.__GlobalSpecified) {
                    this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                // Without __ValueSpecified the element is written empty.
                if (o.__ValueSpecified) {
                    this.WriteValue(System.Xml.XmlConvert.ToString(o.__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Identical to Write3_PageBound apart from the element and type names.
            /// </summary>
            private void Write2_StartPage(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if ((isNullable == true)) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("StartPage", "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
                }
                if (o.__GlobalSpecified) {
                    this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString(((bool)(o.__Global))));
                }
                if (o.__ValueSpecified) {
                    this.WriteValue(System.Xml.XmlConvert.ToString(o.__Value));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Left empty because the write methods above call each other directly.
            /// </summary>
            protected override void InitCallbacks() {
            }
        }
        
        /// <summary>
        /// Each ReadN method reads the element at the current position and returns with the reader
        /// past its end tag. Names are compared against the id fields, so InitIDs must have filled
        /// them first.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            /// <summary>
            /// id2_Item holds the layout namespace and id8_Item the namespace used for the Global
            /// attribute; the other id fields hold local names.
            /// </summary>
            private string id2_Item;
            
            private string id4_StartPage;
            
            private string id7_Global;
            
            private string id1_XTokenCfgLayout;
            
            private string id5_PageBound;
            
            private string id8_Item;
            
            private string id6_Mode;
            
            private string id3_ClusterId;
            
            /// <summary>
            /// Entry point for a whole document: it positions on content and reads the root with
            /// nil not allowed and xsi:type checked.
            /// </summary>
            protected internal object Read6_XTokenCfgLayout() {
                object o = null;
                this.Reader.MoveToContent();
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // A root with the wrong name or namespace throws. If the content node is not
                    // an element at all, it goes to UnknownNode and the method returns null.
                    if (((this.Reader.LocalName == this.id1_XTokenCfgLayout) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        o = this.Read5_XTokenCfgLayout(false, true);
                    }
                    else {
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    this.UnknownNode(null, "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:XTokenCfgLayout");
                }
                return o;
            }
            
            /// <summary>
            /// When checkType is true it reads xsi:type and throws for any type other than
            /// XTokenCfgLayout in the layout namespace. When isNullable is true, an xsi:nil element
            /// yields null; Read6 passes false for this.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout Read5_XTokenCfgLayout(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType != null))) {
                    if (((xsiType.Name != this.id1_XTokenCfgLayout) 
                                || (xsiType.Namespace != this.id2_Item))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout();
                // Slots 0 to 3 track ClusterId, StartPage, PageBound and Mode. Once a slot is set,
                // a repeat of that element fails every branch and goes to UnknownNode, so the
                // first occurrence wins.
                bool[] paramsRead = new bool[4];
                // The root defines no attributes, so every attribute other than a namespace
                // declaration is reported as unknown.
                while (this.Reader.MoveToNextAttribute()) {
                    if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                        this.UnknownNode(o);
                    }
                }
                // Moves back from the attributes to the element so that the empty check and
                // ReadStartElement act on it.
                this.Reader.MoveToElement();
                // An empty root yields a layout with default members and every Specified flag
                // false.
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations466 = 0;
                int readerCount466 = this.ReaderCount;
                // Children are matched by name rather than position, so any order is accepted even
                // though the writer always uses one order.
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        if (((paramsRead[0] == false) 
                                    && ((this.Reader.LocalName == this.id3_ClusterId) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            // The flag is set before the text is parsed, so text that is not a
                            // valid Int32, such as 1.5, throws from XmlConvert.ToInt32 and ends
                            // the read.
                            o.__ClusterIdSpecified = true;
                            o.__ClusterId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id4_StartPage) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.__StartPage = this.Read2_StartPage(false, true);
                            paramsRead[1] = true;
                        }
                        else if (((paramsRead[2] == false) 
                                    && ((this.Reader.LocalName == this.id5_PageBound) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.__PageBound = this.Read3_PageBound(false, true);
                            paramsRead[2] = true;
                        }
                        else if (((paramsRead[3] == false) 
                                    && ((this.Reader.LocalName == this.id6_Mode) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.__Mode = this.Read4_Mode(false, true);
                            paramsRead[3] = true;
                        }
                        else {
                            // Elements with other names or namespaces, and repeats, are passed to
                            // UnknownNode together with the list of expected names.
                            this.UnknownNode(o, "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:ClusterId, http:" +
                                    "//schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:StartPage, http://schema" +
                                    ".xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:PageBound, http://schema.xclassify" +
                                    ".example/XClassify/CLIX/XTokenCfgLayout.xsd:Mode");
                        }
                    }
                    else {
                        // Non-element nodes, such as stray text between the children, are reported
                        // as unknown as well.
                        this.UnknownNode(o, "http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:ClusterId, http:" +
                                "//schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:StartPage, http://schema" +
                                ".xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd:PageBound, http://schema.xclassify" +
                                ".example/XClassify/CLIX/XTokenCfgLayout.xsd:Mode");
                    }
                    this.Reader.MoveToContent();
                    // Lets the base class detect a pass of the loop that did not advance the
                    // reader.
                    this.CheckReaderCount(ref whileIterations466, ref readerCount466);
                }
                // Consumes the root's end tag, so the caller continues after the element.
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads the Global attribute and the raw text content of a Mode element into a new
            /// Mode.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode Read4_Mode(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType != null))) {
                    if (((xsiType.Name != this.id6_Mode) 
                                || (xsiType.Namespace != this.id2_Item))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode();
                bool[] paramsRead = new bool[2];
                // Only a Global attribute with no namespace is accepted. XmlConvert.ToBoolean
                // takes true, false, 1 or 0 and throws on anything else, such as yes.
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id7_Global) 
                                && (this.Reader.NamespaceURI == this.id8_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                        this.UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                // An empty Mode element leaves __Value null, which the writer turns back into an
                // empty element.
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations467 = 0;
                int readerCount467 = this.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    // tmp468 restarts at null on every pass, so each text run replaces __Value
                    // instead of being appended to it.
                    string tmp468 = null;
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        this.UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        // Passing false for trimming keeps leading and trailing spaces in the
                        // stored text.
                        tmp468 = this.ReadString(tmp468, false);
                        o.__Value = tmp468;
                    }
                    else {
                        this.UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations467, ref readerCount467);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads PageBound like Read4_Mode, but converts the text to an Int32 and records that
            /// it was present.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound Read3_PageBound(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType != null))) {
                    if (((xsiType.Name != this.id5_PageBound) 
                                || (xsiType.Namespace != this.id2_Item))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound();
                bool[] paramsRead = new bool[2];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id7_Global) 
                                && (this.Reader.NamespaceURI == this.id8_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                        this.UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                // An empty PageBound keeps __ValueSpecified false, so writing it again produces an
                // empty element.
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations469 = 0;
                int readerCount469 = this.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        this.UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        // XmlConvert.ToInt32 allows surrounding whitespace, so 12 padded with
                        // spaces gives 12, while 3000000000 is out of range and throws.
                        o.__Value = System.Xml.XmlConvert.ToInt32(this.Reader.ReadString());
                        o.__ValueSpecified = true;
                    }
                    else {
                        this.UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations469, ref readerCount469);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Same steps as Read3_PageBound, differing only in the element and type names.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage Read2_StartPage(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType != null))) {
                    if (((xsiType.Name != this.id4_StartPage) 
                                || (xsiType.Namespace != this.id2_Item))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if ((isNull == true)) {
                    return null;
                }
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage();
                bool[] paramsRead = new bool[2];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id7_Global) 
                                && (this.Reader.NamespaceURI == this.id8_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                        this.UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations470 = 0;
                int readerCount470 = this.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        this.UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        o.__Value = System.Xml.XmlConvert.ToInt32(this.Reader.ReadString());
                        o.__ValueSpecified = true;
                    }
                    else {
                        this.UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations470, ref readerCount470);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Left empty because the read methods call each other directly.
            /// </summary>
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Adding each string to the reader's NameTable returns the shared atomized instance,
            /// which is the one the reader reports for matching names.
            /// </summary>
            protected override void InitIDs() {
                this.id2_Item = this.Reader.NameTable.Add("http://schema.xclassify.example/XClassify/CLIX/XTokenCfgLayout.xsd");
                this.id4_StartPage = this.Reader.NameTable.Add("StartPage");
                this.id7_Global = this.Reader.NameTable.Add("Global");
                this.id1_XTokenCfgLayout = this.Reader.NameTable.Add("XTokenCfgLayout");
                this.id5_PageBound = this.Reader.NameTable.Add("PageBound");
                this.id8_Item = this.Reader.NameTable.Add("");
                this.id6_Mode = this.Reader.NameTable.Add("Mode");
                this.id3_ClusterId = this.Reader.NameTable.Add("ClusterId");
            }
        }
        
        /// <summary>
        /// Registers this serializer's single root type, together with factories for its reader,
        /// its writer and its entry-point names.
        /// </summary>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation {
            
            private System.Collections.Hashtable readMethods;
            
            private System.Collections.Hashtable writeMethods;
            
            private System.Collections.Hashtable typedSerializers;
            
            /// <summary>
            /// Each access returns a new base reader, so no state or subscriptions carry between
            /// uses.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader {
                get {
                    return new XTokenCfgLayoutSerializer.BaseReader();
                }
            }
            
            public override System.Xml.Serialization.XmlSerializationWriter Writer {
                get {
                    return new XTokenCfgLayoutSerializer.BaseWriter();
                }
            }
            
            /// <summary>
            /// Built on first access: one key naming the layout type maps to the read entry point.
            /// </summary>
            public override System.Collections.Hashtable ReadMethods {
                get {
                    if ((this.readMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout:http://schema.xclassify.example/" +
                                "XClassify/CLIX/XTokenCfgLayout.xsd:XTokenCfgLayout:False:"] = "Read6_XTokenCfgLayout";
                        // The table is filled in a local and stored only when none is stored yet,
                        // so the field never points at a half-built table.
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            /// <summary>
            /// Mirrors ReadMethods for the write entry point, under the same key.
            /// </summary>
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if ((this.writeMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout:http://schema.xclassify.example/" +
                                "XClassify/CLIX/XTokenCfgLayout.xsd:XTokenCfgLayout:False:"] = "Write6_XTokenCfgLayout";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            /// <summary>
            /// Maps the same key to a parameterless XTokenCfgLayoutSerializer, which uses the base
            /// reader and writer, so no Deserialized events fire through it.
            /// </summary>
            public override System.Collections.Hashtable TypedSerializers {
                get {
                    if ((this.typedSerializers == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp.Add("Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout:http://schema.xclass" +
                                "ify.example/XClassify/CLIX/XTokenCfgLayout.xsd:XTokenCfgLayout:False:", new XTokenCfgLayoutSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            /// <summary>
            /// Requires an exact type match, so a class derived from XTokenCfgLayout gives false.
            /// </summary>
            public override bool CanSerialize(System.Type type) {
                if ((type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout))) {
                    return true;
                }
                return false;
            }
            
            /// <summary>
            /// Returns a new serializer for the layout type and null for every other type,
            /// including subclasses.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if ((type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout))) {
                    return new XTokenCfgLayoutSerializer();
                }
                return null;
            }
        }
    }
}
