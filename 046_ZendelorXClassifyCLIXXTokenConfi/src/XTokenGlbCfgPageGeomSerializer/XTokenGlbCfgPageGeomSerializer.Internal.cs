/*
 * Reads and writes the page geometry config, an element holding up to two optional integers,
 * StartPage and PageBound. XTokenGlbCfgPageGeomSerializer plugs into XmlSerializer: it supplies a
 * default or caller-supplied reader or writer, and routes Serialize and Deserialize to the
 * top-level Write3 and Read3 methods. BaseWriter emits each integer only when its Specified flag
 * is set. BaseReader sets that flag for each element it reads, so values absent from the document
 * stay unspecified. XmlSerializerContract describes the serializer to the XmlSerializer
 * infrastructure, and the reader and writer subclasses add a deserialized event and direct entry
 * points.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeomSerializer
{
    using System;
    using System.Xml.Serialization;
    using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom;

    /// <summary>
    /// Called with each page geometry object that XTokenGlbCfgPageGeomReader reads, after the base
    /// read has built it.
    /// </summary>
    internal delegate void XTokenGlbCfgPageGeomDeserializedHandler(XTokenGlbCfgPageGeom value);

    /// <summary>
    /// Default factory: each serialize or deserialize call gets a new BaseReader or BaseWriter, so
    /// no reader or writer state carries over between documents.
    /// </summary>
    internal abstract class XTokenGlbCfgPageGeomSerializerBase : System.Xml.Serialization.XmlSerializer
    {
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader()
        {
            return new XTokenGlbCfgPageGeomSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter()
        {
            return new XTokenGlbCfgPageGeomSerializer.BaseWriter();
        }
    }
    
    /// <summary>
    /// Serializer for the page geometry type that can take its own reader or writer, for example an
    /// XTokenGlbCfgPageGeomReader whose event a caller has subscribed to.
    /// </summary>
    internal sealed class XTokenGlbCfgPageGeomSerializer : XTokenGlbCfgPageGeomSerializerBase
    {
        /// <summary>
        /// Reader and writer supplied through the constructors. Either may stay null, and then the
        /// base class creates a new one for each call.
        /// </summary>
        private XTokenGlbCfgPageGeomReader _reader;

        private XTokenGlbCfgPageGeomWriter _writer;

        public XTokenGlbCfgPageGeomSerializer()
        {
        }

        public XTokenGlbCfgPageGeomSerializer(XTokenGlbCfgPageGeomReader reader)
        {
            this._reader = reader;
        }

        public XTokenGlbCfgPageGeomSerializer(XTokenGlbCfgPageGeomWriter writer)
        {
            this._writer = writer;
        }

        public XTokenGlbCfgPageGeomSerializer(XTokenGlbCfgPageGeomReader reader, XTokenGlbCfgPageGeomWriter writer)
        {
            this._reader = reader;
            this._writer = writer;
        }

        protected override System.Xml.Serialization.XmlSerializationReader CreateReader()
        {
            // A supplied reader is returned on every call, so every Deserialize on this serializer
            // uses that same instance. Without one, the base class makes a new BaseReader.
            if ((this._reader != null)) {
                return this._reader;
            }
            return base.CreateReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter()
        {
            if ((this._writer != null)) {
                return this._writer;
            }
            return base.CreateWriter();
        }

        /// <summary>
        /// Accepts the input only when the next content node is a start element named
        /// XTokenGlbCfgPageGeom in the schema namespace. IsStartElement first moves past whitespace
        /// and comments, so the reader position can change.
        /// </summary>
        public override bool CanDeserialize(System.Xml.XmlReader xmlReader)
        {
            return xmlReader.IsStartElement("XTokenGlbCfgPageGeom", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd");
        }

        /// <summary>
        /// The writer is cast to BaseWriter, which holds for the default writer and for
        /// XTokenGlbCfgPageGeomWriter; any other writer type throws InvalidCastException.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer)
        {
            ((BaseWriter)(writer)).Write3_XTokenGlbCfgPageGeom(objectToSerialize);
        }

        /// <summary>
        /// The reader is cast to BaseReader, which holds for the default reader and for
        /// XTokenGlbCfgPageGeomReader.
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader)
        {
            return ((BaseReader)(reader)).Read3_XTokenGlbCfgPageGeom();
        }
        
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter
        {
            
            /// <summary>
            /// Writes the XML declaration, then either an empty root element for null or the full
            /// element. The root is written with isNullable and needType false, so it carries no
            /// xsi:nil and no xsi:type.
            /// </summary>
            protected internal void Write3_XTokenGlbCfgPageGeom(object o)
            {
                this.WriteStartDocument();
                if ((o == null)) {
                    this.WriteEmptyTag("XTokenGlbCfgPageGeom", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd");
                    return;
                }
                TopLevelElement();
                this.Write2_XTokenGlbCfgPageGeom("XTokenGlbCfgPageGeom", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd", ((XTokenGlbCfgPageGeom)(o)), false, false);
            }
            
            private void Write2_XTokenGlbCfgPageGeom(string n, string ns, XTokenGlbCfgPageGeom o, bool isNullable, bool needType)
            {
                // A null value produces an xsi:nil element only when isNullable is true; otherwise
                // nothing is written.
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                // Without a type attribute the object must be exactly XTokenGlbCfgPageGeom. An
                // instance of a derived class throws rather than being written as the base type.
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(XTokenGlbCfgPageGeom))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("XTokenGlbCfgPageGeom", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd");
                }
                // Each integer is written only when its Specified flag is true, StartPage before
                // PageBound. For example, a StartPage of 3 with its flag set gives
                // <StartPage>3</StartPage>, and with the flag clear gives no element at all.
                if ((o.__StartPageSpecified == true)) {
                    this.WriteElementStringRaw("StartPage", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd", System.Xml.XmlConvert.ToString(((int)(o.__StartPage))));
                }
                if ((o.__PageBoundSpecified == true)) {
                    this.WriteElementStringRaw("PageBound", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd", System.Xml.XmlConvert.ToString(((int)(o.__PageBound))));
                }
                WriteEndElement(o);
            }
            
            protected override void InitCallbacks()
            {
            }
        }
        
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader
        {
            /// <summary>
            /// Name-table atoms for the names this reader matches, set by InitIDs. The reader's
            /// LocalName and NamespaceURI come from the same name table, so equal names are the
            /// same string object and the code can compare them by reference.
            /// </summary>
            private string _id2_Item;

            private string _id1_XTokenGlbCfgPageGeom;

            private string _id3_StartPage;

            private string _id4_PageBound;
            
            protected internal object Read3_XTokenGlbCfgPageGeom()
            {
                object o = null;
                // Skips to the first content node. Anything other than an element there, such as
                // the end of input, goes to UnknownNode and the method returns null.
                Reader.MoveToContent();
                if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // Only the expected root name in the expected namespace is read. Any other
                    // root element throws, so a document for another config type fails here
                    // instead of producing an empty object.
                    if (((object)(Reader.LocalName) == (object)(this._id1_XTokenGlbCfgPageGeom)) && ((object)(Reader.NamespaceURI) == (object)(this._id2_Item))) {
                        // The root is read with isNullable false, so xsi:nil is not honoured on
                        // it, and with checkType true, so an xsi:type naming another type throws.
                        o = Read2_XTokenGlbCfgPageGeom(false, true);
                    }
                    else {
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    UnknownNode(null, "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:XTokenGlbCfgPageGeom");
                }
                return ((object)(o));
            }
            
            protected virtual XTokenGlbCfgPageGeom Read2_XTokenGlbCfgPageGeom(bool isNullable, bool checkType)
            {
                // xsi:type is looked up only when checkType is set, and the nil marker only when
                // isNullable is set. Both checks happen before any object is created.
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = ReadNull();
                }
                if (((checkType == true) 
                            && (xsiType != null))) {
                    if ((((object)(xsiType.Name) != (object)(this._id1_XTokenGlbCfgPageGeom)) 
                                || ((object)(xsiType.Namespace) != (object)(this._id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                XTokenGlbCfgPageGeom o;
                o = new XTokenGlbCfgPageGeom();
                // One flag per child element: index 0 for StartPage, 1 for PageBound. Once an
                // element has been read its flag blocks a second match, so a repeated StartPage
                // falls through to UnknownNode and the first value is kept.
                bool[] paramsRead = new bool[2];
                // Every attribute except namespace declarations goes to UnknownNode, so unexpected
                // attributes are reported but do not stop the read.
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                // A self-closing element has no children, so it is skipped and returned with both
                // Specified flags false.
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return ((XTokenGlbCfgPageGeom)(o));
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                // These counters let CheckReaderCount detect a loop pass that does not move the
                // reader, which would otherwise loop forever on input it cannot consume.
                int whileIterations0 = 0;
                int readerCount0 = ReaderCount;
                while (((Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        // Children may come in either order, because both branches are tested on
                        // each pass. A match needs the local name and the schema namespace, so a
                        // StartPage in another namespace is treated as unknown.
                        if (((paramsRead[0] == false) 
                                    && ((object)(Reader.LocalName) == (object)(this._id3_StartPage)) 
                                    && ((object)(Reader.NamespaceURI) == (object)(this._id2_Item)))) {
                            o.__StartPageSpecified = true;
                            // The element text is parsed as an invariant Int32: text 12 gives 12,
                            // while text that is not an integer or is out of Int32 range throws
                            // and ends the read.
                            o.__StartPage = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (((paramsRead[1] == false) 
                                    && ((object)(Reader.LocalName) == (object)(this._id4_PageBound)) 
                                    && ((object)(Reader.NamespaceURI) == (object)(this._id2_Item)))) {
                            o.__PageBoundSpecified = true;
                            o.__PageBound = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:StartPage, htt" +
                                    "p://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:PageBound");
                        }
                    }
                    else {
                        // Text, comments and other non-element nodes between children also go to
                        // UnknownNode.
                        UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:StartPage, htt" +
                                "p://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:PageBound");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                // Consumes the closing tag, so the reader sits after this element when the caller
                // resumes.
                ReadEndElement();
                return ((XTokenGlbCfgPageGeom)(o));
            }
            
            protected override void InitCallbacks()
            {
            }
            
            /// <summary>
            /// Must run before any read so the atoms exist. Add returns the existing string when a
            /// name is already in the table, which is what makes the reference comparisons valid.
            /// </summary>
            protected override void InitIDs()
            {
                this._id2_Item = Reader.NameTable.Add("http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd");
                this._id1_XTokenGlbCfgPageGeom = Reader.NameTable.Add("XTokenGlbCfgPageGeom");
                this._id3_StartPage = Reader.NameTable.Add("StartPage");
                this._id4_PageBound = Reader.NameTable.Add("PageBound");
            }
        }
        
        /// <summary>
        /// Lookup object for the XmlSerializer infrastructure: it maps the type's key to the
        /// top-level method names and to a serializer, and reports which types it handles.
        /// </summary>
        internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation
        {
            
            private System.Collections.Hashtable readMethods = null;
            
            private System.Collections.Hashtable writeMethods = null;
            
            private System.Collections.Hashtable typedSerializers = null;
            
            /// <summary>
            /// Each access returns a new reader instead of a cached one; the Writer property does
            /// the same for writers.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader
            {
                get
                {
                    return new BaseReader();
                }
            }

            public override System.Xml.Serialization.XmlSerializationWriter Writer
            {
                get
                {
                    return new BaseWriter();
                }
            }
            
            public override System.Collections.Hashtable ReadMethods
            {
                get
                {
                    // The table is built on first access and kept. It is stored only if no other
                    // call stored one in the meantime, and every table holds the same single
                    // entry.
                    if ((this.readMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom:http://schema" +
                                ".zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:XTokenGlbCfgPageGeom:False:"] = "Read3_XTokenGlbCfgPageGeom";
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            public override System.Collections.Hashtable WriteMethods
            {
                get
                {
                    if ((this.writeMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom:http://schema" +
                                ".zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:XTokenGlbCfgPageGeom:False:"] = "Write3_XTokenGlbCfgPageGeom";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            public override System.Collections.Hashtable TypedSerializers
            {
                get
                {
                    if ((this.typedSerializers == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Maps the same key used by the method tables to a serializer instance,
                        // created once together with the table.
                        _tmp.Add("Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom:http://sche" +
                                "ma.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd:XTokenGlbCfgPageGeom:False:" +
                                "", new XTokenGlbCfgPageGeomSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            /// <summary>
            /// Only the exact XTokenGlbCfgPageGeom type is handled. A derived type gets false here
            /// and null from GetSerializer.
            /// </summary>
            public override bool CanSerialize(System.Type type)
            {
                if ((type == typeof(XTokenGlbCfgPageGeom))) {
                    return true;
                }
                return false;
            }
            
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type)
            {
                if ((type == typeof(XTokenGlbCfgPageGeom))) {
                    return new XTokenGlbCfgPageGeomSerializer();
                }
                return null;
            }
        }
    }

    /// <summary>
    /// Reader that raises XTokenGlbCfgPageGeomDeserialized after each page geometry object is read;
    /// pass it to the serializer constructor so Deserialize uses it.
    /// </summary>
    internal class XTokenGlbCfgPageGeomReader : XTokenGlbCfgPageGeomSerializer.BaseReader
    {
        private XTokenGlbCfgPageGeomDeserializedHandler XTokenGlbCfgPageGeomDeserializedHandlerDelegate;
        
        protected override XTokenGlbCfgPageGeom Read2_XTokenGlbCfgPageGeom(bool isNullable, bool checkType)
        {
            // The handler runs after the base read returns and gets the same value, including null
            // for a nil element read with isNullable. It is copied to a local first so a
            // concurrent unsubscribe cannot null it between the test and the call.
            XTokenGlbCfgPageGeom object_ = base.Read2_XTokenGlbCfgPageGeom(isNullable, checkType);
            XTokenGlbCfgPageGeomDeserializedHandler handler = this.XTokenGlbCfgPageGeomDeserializedHandlerDelegate;
            if ((handler != null)) {
                handler(object_);
            }

            return object_;
        }

        /// <summary>
        /// Reads the root element through Read3 and casts the result, which is null when Read3
        /// finds no element.
        /// </summary>
        internal XTokenGlbCfgPageGeom Read()
        {
            return ((XTokenGlbCfgPageGeom)(this.Read3_XTokenGlbCfgPageGeom()));
        }
        
        /// <summary>
        /// Add and remove lock on this reader instance, so concurrent subscriptions do not lose
        /// updates; invoking the handlers takes no lock.
        /// </summary>
        public event XTokenGlbCfgPageGeomDeserializedHandler XTokenGlbCfgPageGeomDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.XTokenGlbCfgPageGeomDeserializedHandlerDelegate += value;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.XTokenGlbCfgPageGeomDeserializedHandlerDelegate -= value;
            }
        }
    }

    /// <summary>
    /// Writer whose Write passes the value straight to Write3, including the empty root element
    /// written for null.
    /// </summary>
    internal class XTokenGlbCfgPageGeomWriter : XTokenGlbCfgPageGeomSerializer.BaseWriter
    {
        internal void Write(XTokenGlbCfgPageGeom value)
        {
            this.Write3_XTokenGlbCfgPageGeom(value);
        }
    }
}
