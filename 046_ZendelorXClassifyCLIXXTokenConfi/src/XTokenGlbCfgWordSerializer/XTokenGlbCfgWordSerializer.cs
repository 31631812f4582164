/*
 * Reads and writes XTokenGlbCfgWord objects as XML through the XmlSerializer extension points,
 * with explicit element handling rather than reflection. The serializer class picks a reader and
 * writer, either ones handed to its constructor or fresh base ones, and routes Serialize and
 * Deserialize to their top-level methods. The writer emits the root element plus those of the four
 * integer limits whose Specified flags are set. The reader accepts them in any order, each at most
 * once, and sets the matching flags. XmlSerializerContract publishes these entry points by type
 * key, and the derived reader raises an event after each object is read.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWordSerializer {
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    public delegate void XTokenGlbCfgWordDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord p1);
    
    /// <remarks/>
    internal abstract class XTokenGlbCfgWordSerializerBase : System.Xml.Serialization.XmlSerializer {
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new XTokenGlbCfgWordSerializer.BaseReader();
        }
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new XTokenGlbCfgWordSerializer.BaseWriter();
        }
    }
    
    /// <remarks/>
    internal sealed class XTokenGlbCfgWordSerializer : XTokenGlbCfgWordSerializerBase {
        
        /// <summary>
        /// Optional reader that is reused for every deserialization through this serializer; null
        /// means the base factory is used instead.
        /// </summary>
        private XTokenGlbCfgWordReader _reader;
        
        private XTokenGlbCfgWordWriter _writer;
        
        public XTokenGlbCfgWordSerializer() {
        }
        
        public XTokenGlbCfgWordSerializer(XTokenGlbCfgWordReader reader) {
            this._reader = reader;
        }
        
        public XTokenGlbCfgWordSerializer(XTokenGlbCfgWordWriter writer) {
            this._writer = writer;
        }
        
        public XTokenGlbCfgWordSerializer(XTokenGlbCfgWordReader reader, XTokenGlbCfgWordWriter writer) {
            this._reader = reader;
            this._writer = writer;
        }
        
        /// <summary>
        /// Returns the same supplied reader on each call rather than a new one, so handlers
        /// subscribed to it stay in place across calls.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if ((this._reader != null)) {
                return this._reader;
            }
            return base.CreateReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if ((this._writer != null)) {
                return this._writer;
            }
            return base.CreateWriter();
        }
        
        /// <summary>
        /// Checks only that the current node is a start element named XTokenGlbCfgWord in the
        /// schema namespace and does not examine its content; IsStartElement first skips whitespace
        /// and other non-content nodes.
        /// </summary>
        public override bool CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement("XTokenGlbCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd");
        }
        
        /// <summary>
        /// The cast to BaseWriter holds because both CreateWriter paths return a BaseWriter or a
        /// subclass of it.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((XTokenGlbCfgWordSerializer.BaseWriter)(writer)).Write3_XTokenGlbCfgWord(objectToSerialize);
        }
        
        /// <summary>
        /// Same cast on the reading side; the result is whatever Read3_XTokenGlbCfgWord returns,
        /// null included.
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((XTokenGlbCfgWordSerializer.BaseReader)(reader)).Read3_XTokenGlbCfgWord();
        }
        
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            
            /// <summary>
            /// Top-level write: starts the document, then writes the root element in the schema
            /// namespace.
            /// </summary>
            protected internal void Write3_XTokenGlbCfgWord(object o) {
                this.WriteStartDocument();
                // A null object still produces a root element, but an empty one, so the output
                // remains a well-formed document.
                if ((o == null)) {
                    this.WriteEmptyTag("XTokenGlbCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd");
                    return;
                }
                // Marks the coming element as the top-level one; the false, false arguments that
                // follow mean no nil tag and no xsi:type attribute.
                this.TopLevelElement();
                this.Write2_XTokenGlbCfgWord("XTokenGlbCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord)(o)), false, false);
            }
            
            private void Write2_XTokenGlbCfgWord(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord o, bool isNullable, bool needType) {
                // With isNullable false, as the top-level call passes, a null object writes
                // nothing here; the top-level null case is handled above.
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                // When no xsi:type is written, only the exact type is accepted, and a derived
                // object throws.
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                // Only when a type attribute is requested does xsi:type name XTokenGlbCfgWord in
                // the schema namespace.
                if ((needType == true)) {
                    this.WriteXsiType("XTokenGlbCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd");
                }
                // Each limit is written only when its Specified flag is true, always in this
                // order, so an instance with no flags set becomes an element with no children.
                // XmlConvert gives culture-independent text; for example, -1 becomes "-1".
                if ((o.__MaxLocDistSpecified == true)) {
                    this.WriteElementStringRaw("MaxLocDist", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd", System.Xml.XmlConvert.ToString(((int)(o.__MaxLocDist))));
                }
                if ((o.__MaxMappedLocDistSpecified == true)) {
                    this.WriteElementStringRaw("MaxMappedLocDist", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd", System.Xml.XmlConvert.ToString(((int)(o.__MaxMappedLocDist))));
                }
                if ((o.__MaxPercentSpecified == true)) {
                    this.WriteElementStringRaw("MaxPercent", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd", System.Xml.XmlConvert.ToString(((int)(o.__MaxPercent))));
                }
                if ((o.__MaxMappedPercentSpecified == true)) {
                    this.WriteElementStringRaw("MaxMappedPercent", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd", System.Xml.XmlConvert.ToString(((int)(o.__MaxMappedPercent))));
                }
                this.WriteEndElement(o);
            }
            
            protected override void InitCallbacks() {
            }
        }
        
        /// <summary>
        /// Reader for a single XTokenGlbCfgWord document; it matches element names by reference
        /// against strings atomized in the XmlReader's name table.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            /// <summary>
            /// Atomized names filled by InitIDs; id2_Item holds the schema namespace. The reference
            /// comparisons below rely on the XmlReader returning names from that same table.
            /// </summary>
            private string id2_Item;
            
            private string id5_MaxPercent;
            
            private string id1_XTokenGlbCfgWord;
            
            private string id4_MaxMappedLocDist;
            
            private string id3_MaxLocDist;
            
            private string id6_MaxMappedPercent;
            
            /// <summary>
            /// Top-level read: moves past the declaration and whitespace to the first content node.
            /// </summary>
            protected internal object Read3_XTokenGlbCfgWord() {
                object o = null;
                this.Reader.MoveToContent();
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // Comparing as object tests reference equality, which matches string equality
                    // here because both sides come from the same name table.
                    if (((object)(this.Reader.LocalName) == (object)(this.id1_XTokenGlbCfgWord) 
                                && (object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        o = this.Read2_XTokenGlbCfgWord(false, true);
                    }
                    else {
                        // A root element with any other name or namespace throws instead of
                        // yielding null.
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    // If no element is found, the node goes to UnknownNode and o stays null, so
                    // Deserialize returns null.
                    UnknownNode(null, "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:XTokenGlbCfgWord");
                }
                return (object)o;
            }
            
            /// <summary>
            /// Reads one XTokenGlbCfgWord element at the reader's current position. The method is
            /// virtual so that XTokenGlbCfgWordReader can observe each object it returns.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord Read2_XTokenGlbCfgWord(bool isNullable, bool checkType) {
                // The xsi:type attribute is looked up only when checkType is set; the top-level
                // call sets it.
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                // ReadNull detects an xsi:nil element; the top-level call passes isNullable false,
                // so that check is skipped there.
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                // When checking types, a missing xsi:type is accepted, but one that names any
                // other type or namespace throws.
                if ((checkType == true) 
                            && (((xsiType == null) 
                            || (((object)(xsiType.Name) == (object)(this.id1_XTokenGlbCfgWord)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) == false)) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
                // A nil element yields null only after the type check, so a wrongly typed nil
                // element still fails.
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord();
                // One slot per child element, in the order MaxLocDist, MaxMappedLocDist,
                // MaxPercent, MaxMappedPercent, recording which children have already been
                // consumed.
                bool[] paramsRead = new bool[4];
                // Attributes other than namespace declarations are handed to UnknownNode and never
                // change the object.
                while (this.Reader.MoveToNextAttribute()) {
                    if ((!IsXmlnsAttribute(this.Reader.Name) == true)) {
                        UnknownNode(o);
                    }
                }
                // Moves back from the attributes to the element itself, so IsEmptyElement and
                // ReadStartElement see the right node.
                this.Reader.MoveToElement();
                // A self-closing element yields the new object with no child values read into it.
                if (this.Reader.IsEmptyElement) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                // Counters for CheckReaderCount, which stops the loop if an iteration leaves the
                // reader where it was.
                int whileIterations1 = 0;
                int readerCount1 = this.ReaderCount;
                // Loops over the children until the closing tag or the end of input; text and
                // comment nodes fall through to the final else.
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        // A child is taken only while its slot is unread. For children MaxPercent,
                        // MaxLocDist, MaxPercent, slots 2 and 0 are filled, and the second
                        // MaxPercent fails every test and goes to UnknownNode, so the first
                        // occurrence wins.
                        if (((paramsRead[0] == false) 
                                    && ((((object)(this.Reader.LocalName) == (object)(this.id3_MaxLocDist)) 
                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) == true))) {
                            o.__MaxLocDistSpecified = true;
                            // The flag is set before the value is parsed; XmlConvert.ToInt32
                            // throws on text that is not a valid integer, such as "1.5", an empty
                            // string or an out-of-range number.
                            o.__MaxLocDist = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else {
                            if (((paramsRead[1] == false) 
                                        && ((((object)(this.Reader.LocalName) == (object)(this.id4_MaxMappedLocDist)) 
                                        && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) == true))) {
                                o.__MaxMappedLocDistSpecified = true;
                                o.__MaxMappedLocDist = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                paramsRead[1] = true;
                            }
                            else {
                                if (((paramsRead[2] == false) 
                                            && ((((object)(this.Reader.LocalName) == (object)(this.id5_MaxPercent)) 
                                            && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) == true))) {
                                    o.__MaxPercentSpecified = true;
                                    o.__MaxPercent = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                    paramsRead[2] = true;
                                }
                                else {
                                    if (((paramsRead[3] == false) 
                                                && ((((object)(this.Reader.LocalName) == (object)(this.id6_MaxMappedPercent)) 
                                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) == true))) {
                                        o.__MaxMappedPercentSpecified = true;
                                        o.__MaxMappedPercent = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                                        paramsRead[3] = true;
                                    }
                                    else {
                                        // Elements with no matching unread slot, whether or not
                                        // they are in the schema namespace, go to UnknownNode
                                        // along with the list of expected names.
                                        UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxLocDist, " +
                                                "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxMappedLocDist, " +
                                                "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxPercent, " +
                                                "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxMappedPercent");
                                    }
                                }
                            }
                        }
                    }
                    else {
                        // Non-element nodes inside the word element take the same path.
                        UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxLocDist, " +
                                "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxMappedLocDist, " +
                                "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxPercent, " +
                                "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd:MaxMappedPercent");
                    }
                    this.Reader.MoveToContent();
                    // After each child, the reader moves to the next content node and is checked
                    // for progress.
                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                }
                // Consumes the closing tag, so the reader ends up just after the whole element.
                this.ReadEndElement();
                return o;
            }
            
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Adds each name to the reader's name table and keeps the atomized copy, so the
            /// reference comparisons in the read methods match names taken from the document.
            /// </summary>
            protected override void InitIDs() {
                this.id2_Item = this.Reader.NameTable.Add("http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd");
                this.id5_MaxPercent = this.Reader.NameTable.Add("MaxPercent");
                this.id1_XTokenGlbCfgWord = this.Reader.NameTable.Add("XTokenGlbCfgWord");
                this.id4_MaxMappedLocDist = this.Reader.NameTable.Add("MaxMappedLocDist");
                this.id3_MaxLocDist = this.Reader.NameTable.Add("MaxLocDist");
                this.id6_MaxMappedPercent = this.Reader.NameTable.Add("MaxMappedPercent");
            }
        }
        
        /// <summary>
        /// Gives XmlSerializer the read and write entry points for XTokenGlbCfgWord, keyed by a
        /// string that joins the type name, the schema namespace, the element name and False.
        /// </summary>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation {
            
            private System.Collections.Hashtable readMethods;
            
            private System.Collections.Hashtable writeMethods;
            
            private System.Collections.Hashtable typedSerializers;

            /// <summary>
            /// Each get returns a new instance, so separate operations never share reader or writer
            /// state.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader {
                get {
                    return new XTokenGlbCfgWordSerializer.BaseReader();
                }
            }
            
            public override System.Xml.Serialization.XmlSerializationWriter Writer {
                get {
                    return new XTokenGlbCfgWordSerializer.BaseWriter();
                }
            }
            
            /// <summary>
            /// Built on first use in a local table that is stored only if the field is still null,
            /// so the field never holds a partly filled table.
            /// </summary>
            public override System.Collections.Hashtable ReadMethods {
                get {
                    if ((this.readMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Maps the key to the name of the top-level read method on BaseReader.
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord:http://schema.zendelor.de/XClassif" +
                            "y/CLIX/XTokenGlbCfgWord.xsd:XTokenGlbCfgWord:False:"] = "Read3_XTokenGlbCfgWord";
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if ((this.writeMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Maps the same key to the top-level write method on BaseWriter.
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord:http://schema.zendelor.de/XClassif" +
                            "y/CLIX/XTokenGlbCfgWord.xsd:XTokenGlbCfgWord:False:"] = "Write3_XTokenGlbCfgWord";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            /// <summary>
            /// Same lazy scheme; its one entry holds its own XTokenGlbCfgWordSerializer with no
            /// custom reader or writer, so that serializer never raises events.
            /// </summary>
            public override System.Collections.Hashtable TypedSerializers {
                get {
                    if ((this.typedSerializers == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp.Add("Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord:http://schema.zendelor.de/X" +
                                "Classify/CLIX/XTokenGlbCfgWord.xsd:XTokenGlbCfgWord:False:", new XTokenGlbCfgWordSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            /// <summary>
            /// True only for the exact XTokenGlbCfgWord type; derived types answer false.
            /// </summary>
            public override bool CanSerialize(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord))) {
                    return true;
                }
                return false;
            }
            
            /// <summary>
            /// Returns a new serializer for that exact type and null for any other type.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord))) {
                    return new XTokenGlbCfgWordSerializer();
                }
                return null;
            }
        }
    }
    
    /// <remarks/>
    internal class XTokenGlbCfgWordReader : XTokenGlbCfgWordSerializer.BaseReader {
        private XTokenGlbCfgWordDeserializedHandler _xTokenGlbCfgWordDeserialized;
        /// <summary>
        /// Lets the base parse the element, then hands the result, which is null for a nil element,
        /// to any subscribed handler before returning it.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord Read2_XTokenGlbCfgWord(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord ret = base.Read2_XTokenGlbCfgWord(isNullable, checkType);
            if ((this._xTokenGlbCfgWordDeserialized != null)) {
                this._xTokenGlbCfgWordDeserialized(ret);
            }
            return ret;
        }
        /// <summary>
        /// Reads a whole document through the top-level method and casts the result; null passes
        /// through the cast.
        /// </summary>
        internal Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord Read() {
            return ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord)(this.Read3_XTokenGlbCfgWord()));
        }
        /// <remarks/>
        public event XTokenGlbCfgWordDeserializedHandler XTokenGlbCfgWordDeserialized {
            // Synchronized locks add and remove on this reader, so concurrent subscriptions apply
            // one at a time; Combine appends value, and Remove drops its last occurrence.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this._xTokenGlbCfgWordDeserialized = ((XTokenGlbCfgWordDeserializedHandler)(System.Delegate.Combine(this._xTokenGlbCfgWordDeserialized, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._xTokenGlbCfgWordDeserialized = ((XTokenGlbCfgWordDeserializedHandler)(System.Delegate.Remove(this._xTokenGlbCfgWordDeserialized, value)));
            }
        }
    }
    
    /// <remarks/>
    internal class XTokenGlbCfgWordWriter : XTokenGlbCfgWordSerializer.BaseWriter {
        internal void Write(Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord value) {
            this.Write3_XTokenGlbCfgWord(value);
        }
    }
}
