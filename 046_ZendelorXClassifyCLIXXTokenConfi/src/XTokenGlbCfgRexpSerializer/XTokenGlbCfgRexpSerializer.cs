/*
 * Turns an XTokenGlbCfgRexp settings object into XML with a root element XTokenGlbCfgRexp in one
 * fixed schema namespace, and reads it back. XTokenGlbCfgRexpSerializer uses a reader or writer
 * passed to its constructor if it has one, and otherwise the BaseReader and BaseWriter from its
 * abstract base. Serialize and Deserialize cast these to BaseWriter and BaseReader and call Write3
 * and Read3. The writer emits each optional int or bool element only when its Specified flag is
 * set, and the reader accepts the child elements in any order, at most once each.
 * XTokenGlbCfgRexpReader adds a callback that fires after each object is read, and
 * XmlSerializerContract maps the type's lookup key to these methods and to a fresh serializer.
 */
using System;
using System.Xml.Serialization;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexpSerializer
{
    /// <summary>
    /// Default source of readers and writers: the sealed subclass falls back to these overrides
    /// when it was given no reader or writer of its own.
    /// </summary>
    abstract class XTokenGlbCfgRexpSerializerBase: XmlSerializer
    {
        protected override XmlSerializationReader CreateReader()
        {
            return new XTokenGlbCfgRexpSerializer.BaseReader();
        }
        
        protected override XmlSerializationWriter CreateWriter()
        {
            return new XTokenGlbCfgRexpSerializer.BaseWriter();
        }
    }

    /// <summary>
    /// Serializer bound to the single XTokenGlbCfgRexp root. The constructors let a caller inject a
    /// custom reader, a custom writer, or both.
    /// </summary>
    sealed class XTokenGlbCfgRexpSerializer: XTokenGlbCfgRexpSerializerBase
    {
        /// <summary>
        /// Null unless a constructor supplied it; CreateReader and CreateWriter fall back to the
        /// base class while these stay null.
        /// </summary>
        private XTokenGlbCfgRexpReader _reader;
        private XTokenGlbCfgRexpWriter _writer;

        public XTokenGlbCfgRexpSerializer()
        {
        }

        public XTokenGlbCfgRexpSerializer(XTokenGlbCfgRexpReader reader)
        {
            _reader = reader;
        }

        public XTokenGlbCfgRexpSerializer(XTokenGlbCfgRexpWriter writer)
        {
            _writer = writer;
        }

        public XTokenGlbCfgRexpSerializer(XTokenGlbCfgRexpReader reader, XTokenGlbCfgRexpWriter writer)
        {
            _reader = reader;
            _writer = writer;
        }

        /// <summary>
        /// The same injected instance is returned on every call, so handlers attached to an
        /// injected XTokenGlbCfgRexpReader fire for each deserialization done through this
        /// serializer.
        /// </summary>
        protected override XmlSerializationReader CreateReader()
        {
            if (_reader != null)
            {
                return _reader;
            }
            return base.CreateReader();
        }
        
        protected override XmlSerializationWriter CreateWriter()
        {
            if (_writer != null)
            {
                return _writer;
            }
            return base.CreateWriter();
        }
        
        /// <summary>
        /// Checks only the name and namespace of the first start element. Any other root, or the
        /// right name in another namespace, yields false.
        /// </summary>
        public override Boolean CanDeserialize(System.Xml.XmlReader xmlReader)
        {
            return xmlReader.IsStartElement(@"XTokenGlbCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd");
        }

        /// <summary>
        /// The cast holds for both sources of writers: the base's BaseWriter and an injected
        /// XTokenGlbCfgRexpWriter, which derives from it.
        /// </summary>
        protected override void Serialize(Object objectToSerialize, XmlSerializationWriter writer)
        {
            ((BaseWriter)writer).Write3_XTokenGlbCfgRexp(objectToSerialize);
        }

        protected override Object Deserialize(XmlSerializationReader reader)
        {
            return ((BaseReader)reader).Read3_XTokenGlbCfgRexp();
        }
        
        internal class BaseWriter: XmlSerializationWriter
        {
            /// <summary>
            /// Entry point for writing a whole document. It is also the method name that the
            /// contract's WriteMethods table points to.
            /// </summary>
            protected internal void Write3_XTokenGlbCfgRexp(Object o)
            {
                WriteStartDocument();
                // A null object becomes an empty root tag. Reading that back goes through the
                // IsEmptyElement branch of Read2, so Write3(null) round-trips to a default object,
                // not to null.
                if ((object)o == null) { WriteEmptyTag(@"XTokenGlbCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd"); return; }
                TopLevelElement();
                // Passes isNullable and needType as false, so Write2 never writes xsi:nil or
                // xsi:type for the root.
                Write2_XTokenGlbCfgRexp(@"XTokenGlbCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp)o), false, false);
            }
            
            private void Write2_XTokenGlbCfgRexp(String n, String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp o, Boolean isNullable, Boolean needType) {
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                // Requires the exact type. A subclass instance throws here rather than being
                // written with the base type's elements.
                if (!needType && ((object)(o.GetType()) != (object)typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp))) throw CreateUnknownTypeException(o);
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"XTokenGlbCfgRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd");
                // Each value element is guarded by its Specified flag. For example, with
                // StartPageSpecified false the element is omitted even if StartPage holds 5, and
                // with it true and value 5 the element text is "5".
                if (o.@__StartPageSpecified) {
                    WriteElementStringRaw(@"StartPage", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@__StartPage)));
                }
                if (o.@__PageBoundSpecified) {
                    WriteElementStringRaw(@"PageBound", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@__PageBound)));
                }
                if (o.@__MaxMatchesSpecified) {
                    WriteElementStringRaw(@"MaxMatches", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@__MaxMatches)));
                }
                if (o.@__MaxDistSpecified) {
                    WriteElementStringRaw(@"MaxDist", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@__MaxDist)));
                }
                if (o.@__MaxLocDistSpecified) {
                    WriteElementStringRaw(@"MaxLocDist", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@__MaxLocDist)));
                }
                if (o.@__MaxPercentSpecified) {
                    WriteElementStringRaw(@"MaxPercent", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@__MaxPercent)));
                }
                if (o.@__IgnoreCaseSpecified) {
                    // XmlConvert writes booleans in lower case, so true becomes "true".
                    WriteElementStringRaw(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@__IgnoreCase)));
                }
                if (o.@__IgnoreBlanksSpecified) {
                    WriteElementStringRaw(@"IgnoreBlanks", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@__IgnoreBlanks)));
                }
                {
                    // IgnoreChars has no Specified flag and is attempted every time.
                    // WriteElementString writes nothing for a null string, so only a null value
                    // leaves it out.
                    WriteElementString(@"IgnoreChars", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", ((global::System.String)o.@__IgnoreChars));
                }
                if (o.@__WordBoundOnlySpecified) {
                    WriteElementStringRaw(@"WordBoundOnly", @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@__WordBoundOnly)));
                }
                // Elements appear in this fixed order when written, but the reader does not depend
                // on that order.
                WriteEndElement(o);
            }
            
            /// <summary>
            /// Nothing to register here; the only type handled is written directly by the methods
            /// above.
            /// </summary>
            protected override void InitCallbacks()
            {
            }
        }

        internal class BaseReader: XmlSerializationReader
        {
            /// <summary>
            /// Returns null without throwing when the first content node is not an element. A root
            /// element with the wrong name or namespace throws instead.
            /// </summary>
            protected internal Object Read3_XTokenGlbCfgRexp()
            {
                Object o = null;
                Reader.MoveToContent();
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Reference comparison works because InitIDs put these strings into the
                    // reader's NameTable, and the reader hands out the same atomized instances for
                    // LocalName and NamespaceURI.
                    if (((object) Reader.LocalName == (object)id1_XTokenGlbCfgRexp) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                        o = Read2_XTokenGlbCfgRexp(false, true);
                    }
                    else throw CreateUnknownNodeException();
                }
                else {
                    UnknownNode(null, @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:XTokenGlbCfgRexp");
                }
                return (Object)o;
            }
            
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp Read2_XTokenGlbCfgRexp(Boolean isNullable, Boolean checkType)
            {
                // Read3 passes checkType as true, so an xsi:type on the root is accepted only if
                // it names this exact type and namespace.
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                Boolean isNull = false;
                // Read3 passes isNullable as false, so xsi:nil on the root is never honoured here.
                if (isNullable) isNull = ReadNull();
                if (checkType 
                && xsiType != null) {
                    if ((object) xsiType.Name != (object)id1_XTokenGlbCfgRexp || (object) xsiType.Namespace != (object)id2_Item) throw CreateUnknownTypeException(xsiType);
                }
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp o;
                o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp();
                // One flag per child element, indexed in the order of the if-chain below: 0 is
                // StartPage and so on through 9, WordBoundOnly. A set flag makes a later duplicate
                // of that element fall through to UnknownNode.
                Boolean[] paramsRead = new Boolean[10];

                // No attributes are mapped. paramsRead[0] is still false at this point, so every
                // attribute other than a namespace declaration is passed to UnknownNode.
                while (Reader.MoveToNextAttribute()) 
                    if (!paramsRead[0] && !IsXmlnsAttribute(Reader.Name)) UnknownNode(o);

                Reader.MoveToElement();
                // A self-closing root yields an object on which every Specified flag is false, and
                // IgnoreChars keeps the value it had after construction.
                if (Reader.IsEmptyElement) { 
                    Reader.Skip(); 
                    return o; 
                }

                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations0 = 0;
                // CheckReaderCount watches for iterations in which the reader did not advance, so
                // malformed input cannot spin this loop forever.
                int readerCount0 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        if (!paramsRead[0] 
                        && ((object) Reader.LocalName == (object)id3_StartPage)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__StartPageSpecified = true;
                            // XmlConvert.ToInt32 throws on text that is not a valid Int32. For
                            // example, "3000000000" overflows, and "5.0" is not an integer.
                            o.@__StartPage = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] 
                        && ((object) Reader.LocalName == (object)id4_PageBound)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__PageBoundSpecified = true;
                            o.@__PageBound = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] 
                        && ((object) Reader.LocalName == (object)id5_MaxMatches)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__MaxMatchesSpecified = true;
                            o.@__MaxMatches = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] 
                        && ((object) Reader.LocalName == (object)id6_MaxDist)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__MaxDistSpecified = true;
                            o.@__MaxDist = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] 
                        && ((object) Reader.LocalName == (object)id7_MaxLocDist)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__MaxLocDistSpecified = true;
                            o.@__MaxLocDist = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] 
                        && ((object) Reader.LocalName == (object)id8_MaxPercent)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__MaxPercentSpecified = true;
                            o.@__MaxPercent = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] 
                        && ((object) Reader.LocalName == (object)id9_IgnoreCase)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__IgnoreCaseSpecified = true;
                            // XmlConvert.ToBoolean accepts "true", "false", "1" and "0". Other
                            // text throws.
                            o.@__IgnoreCase = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else if (!paramsRead[7] 
                        && ((object) Reader.LocalName == (object)id10_IgnoreBlanks)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__IgnoreBlanksSpecified = true;
                            o.@__IgnoreBlanks = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[7] = true;
                        }
                        else if (!paramsRead[8] 
                        && ((object) Reader.LocalName == (object)id11_IgnoreChars)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            // Unlike the other fields, reading IgnoreChars sets no Specified flag.
                            o.@__IgnoreChars = Reader.ReadElementString();
                            paramsRead[8] = true;
                        }
                        else if (!paramsRead[9] 
                        && ((object) Reader.LocalName == (object)id12_WordBoundOnly)
                        && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__WordBoundOnlySpecified = true;
                            o.@__WordBoundOnly = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[9] = true;
                        }
                        else {
                            // Reached for unrecognized elements and for a second occurrence of an
                            // element already read. The list names the elements that were
                            // expected.
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:PageBound, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxMatches, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxDist, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxLocDist, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxPercent, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:IgnoreBlanks, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:IgnoreChars, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:WordBoundOnly");
                        }
                    }
                    else {
                        // Text, comments or other non-element nodes between the child elements are
                        // passed to UnknownNode as well.
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:PageBound, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxMatches, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxDist, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxLocDist, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:MaxPercent, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:IgnoreBlanks, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:IgnoreChars, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:WordBoundOnly");
                    }
                    // Skips whitespace and comments so the loop condition sees the next element or
                    // the closing tag.
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                // Consumes the root's closing tag, leaving the reader positioned after this
                // object.
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// No callbacks are needed; the only type handled is built directly in Read2.
            /// </summary>
            protected override void InitCallbacks()
            {
            }
            private System.String id10_IgnoreBlanks;
            private System.String id12_WordBoundOnly;
            private System.String id3_StartPage;
            private System.String id6_MaxDist;
            private System.String id8_MaxPercent;
            private System.String id4_PageBound;
            private System.String id5_MaxMatches;
            private System.String id2_Item;
            private System.String id11_IgnoreChars;
            private System.String id9_IgnoreCase;
            private System.String id1_XTokenGlbCfgRexp;
            private System.String id7_MaxLocDist;
            
            /// <summary>
            /// Adding every element name and the namespace to the reader's NameTable ahead of time
            /// makes the reference comparisons in Read2 and Read3 valid.
            /// </summary>
            protected override void InitIDs()
            {
                id10_IgnoreBlanks = Reader.NameTable.Add(@"IgnoreBlanks");
                id12_WordBoundOnly = Reader.NameTable.Add(@"WordBoundOnly");
                id3_StartPage = Reader.NameTable.Add(@"StartPage");
                id6_MaxDist = Reader.NameTable.Add(@"MaxDist");
                id8_MaxPercent = Reader.NameTable.Add(@"MaxPercent");
                id4_PageBound = Reader.NameTable.Add(@"PageBound");
                id5_MaxMatches = Reader.NameTable.Add(@"MaxMatches");
                id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd");
                id11_IgnoreChars = Reader.NameTable.Add(@"IgnoreChars");
                id9_IgnoreCase = Reader.NameTable.Add(@"IgnoreCase");
                id1_XTokenGlbCfgRexp = Reader.NameTable.Add(@"XTokenGlbCfgRexp");
                id7_MaxLocDist = Reader.NameTable.Add(@"MaxLocDist");
            }
        }
        
        internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation
        {
            /// <summary>
            /// Filled lazily on first access. The key joins the type's full name, the namespace,
            /// the root element name and a False flag, and its value is the name of the matching
            /// read method.
            /// </summary>
            private System.Collections.Hashtable readMethods = null;
            public override System.Collections.Hashtable ReadMethods {
                get {
                    if (readMethods == null) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp:http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:XTokenGlbCfgRexp:False:"] = @"Read3_XTokenGlbCfgRexp";
                        // The assignment happens only if no other call has filled the field in the
                        // meantime, so the first table stored stays in use.
                        if (readMethods == null) readMethods = _tmp;
                    }
                    return readMethods;
                }
            }
            
            private System.Collections.Hashtable writeMethods = null;
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if (writeMethods == null) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp:http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:XTokenGlbCfgRexp:False:"] = @"Write3_XTokenGlbCfgRexp";
                        if (writeMethods == null) writeMethods = _tmp;
                    }
                    return writeMethods;
                }
            }
            
            private System.Collections.Hashtable typedSerializers = null;
            public override System.Collections.Hashtable TypedSerializers {
                get {
                    if (typedSerializers == null) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Maps the same key as the read and write tables to a new serializer that
                        // has no injected reader or writer.
                        _tmp.Add(@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp:http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd:XTokenGlbCfgRexp:False:", new XTokenGlbCfgRexpSerializer());
                        if (typedSerializers == null) typedSerializers = _tmp;
                    }
                    return typedSerializers;
                }
            }
            
            /// <summary>
            /// Each access creates a new reader, so no state is shared between uses.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader {
                get {
                    return new XTokenGlbCfgRexpSerializer.BaseReader();
                }
            }
            
            public override System.Xml.Serialization.XmlSerializationWriter Writer {
                get {
                    return new XTokenGlbCfgRexpSerializer.BaseWriter();
                }
            }
            
            /// <summary>
            /// Only the exact XTokenGlbCfgRexp type qualifies; subclasses get false and a null
            /// serializer from GetSerializer.
            /// </summary>
            public override System.Boolean CanSerialize(System.Type type) {
                if (type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp)) return true;
                return false;
            }
            
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if (type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp)) return new XTokenGlbCfgRexpSerializer();
                return null;
            }
        }
    }

    /// <summary>
    /// Reader that reports every object produced by Read2 to subscribers. Read2 is virtual, so the
    /// callback also fires when the root is read through Read3.
    /// </summary>
    internal class XTokenGlbCfgRexpReader : XTokenGlbCfgRexpSerializer.BaseReader
    {

        private XTokenGlbCfgRexpDeserializedHandler handler;

        protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp Read2_XTokenGlbCfgRexp(global::System.Boolean isNullable, global::System.Boolean checkType)
        {
            global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp ret = base.Read2_XTokenGlbCfgRexp(isNullable, checkType);
            // Copies the delegate to a local first, so a subscriber removed on another thread
            // cannot leave a null between the check and the call.
            XTokenGlbCfgRexpDeserializedHandler h = this.handler;
            if (h != null) h(ret);
            return ret;
            
        } 
        
        
        /// <summary>
        /// Typed wrapper over Read3. It returns null when the input's first content node is not an
        /// element.
        /// </summary>
        internal global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp Read()
        {
            return (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp)Read3_XTokenGlbCfgRexp();
        }
        
        public event XTokenGlbCfgRexpDeserializedHandler XTokenGlbCfgRexpDeserialized {
            // Synchronized locks on the instance, so concurrent subscribe and unsubscribe calls
            // cannot lose each other's changes to the handler.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.handler = (XTokenGlbCfgRexpDeserializedHandler)System.Delegate.Combine(this.handler, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.handler = (XTokenGlbCfgRexpDeserializedHandler)System.Delegate.Remove(this.handler, value);
            }
        }
    }
    
    /// <summary>
    /// Writer with a typed Write method. Passing null writes an empty root tag, as in Write3.
    /// </summary>
    internal class XTokenGlbCfgRexpWriter : XTokenGlbCfgRexpSerializer.BaseWriter
    {
        
        internal void Write(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp value)
        {
            Write3_XTokenGlbCfgRexp(value);
        }
    }
}
