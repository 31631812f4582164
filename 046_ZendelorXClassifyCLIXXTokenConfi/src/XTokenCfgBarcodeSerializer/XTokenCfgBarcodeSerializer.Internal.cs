/*
 * Converts the barcode token configuration object graph (XTokenCfgBarcode with its Column,
 * MapColumn and Geometry list of Range entries, each with a Rectangle ROI) to and from XML
 * elements in one fixed schema namespace. XTokenCfgBarcodeSerializer is the XmlSerializer entry
 * point: CreateReader/CreateWriter pick the reader and writer, and Serialize/Deserialize cast them
 * to BaseWriter/BaseReader and call their top-level Write8/Read8 methods. BaseWriter walks the
 * object tree depth-first, one method per type, and BaseReader mirrors it, building each object as
 * its child elements arrive. BaseReader matches names by reference against strings that InitIDs
 * stores in the reader's name table, so InitIDs must run before any Read method.
 * XmlSerializerContract publishes the same entry points by key for XmlSerializer lookup.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcodeSerializer {
    using System.Xml.Serialization;

    /// <summary>
    /// Serializer restricted to the XTokenCfgBarcode root type; the optional reader and writer
    /// fields let callers inject their own instances in place of the ones the base class would
    /// create.
    /// </summary>
    internal sealed class XTokenCfgBarcodeSerializer : XTokenCfgBarcodeSerializerBase {
        /// <summary>
        /// Reader returned by CreateReader when set; stays null when one of the constructors
        /// without a reader is used, so the base class supplies one.
        /// </summary>
        private XTokenCfgBarcodeReader _reader;
        /// <summary>
        /// Writer returned by CreateWriter when set; null means the base class decides.
        /// </summary>
        private XTokenCfgBarcodeWriter _writer;

        /// <summary>
        /// Leaves both fields null, so CreateReader and CreateWriter always defer to the base
        /// class.
        /// </summary>
        public XTokenCfgBarcodeSerializer() {}

        /// <summary>
        /// Injects only a reader; writing still goes through the base class's writer.
        /// </summary>
        public XTokenCfgBarcodeSerializer(XTokenCfgBarcodeReader reader) {
            _reader = reader;
        }

        /// <summary>
        /// Injects only a writer; reading still goes through the base class's reader.
        /// </summary>
        public XTokenCfgBarcodeSerializer(XTokenCfgBarcodeWriter writer) {
            _writer = writer;
        }

        /// <summary>
        /// Injects both; either argument may be null, in which case that side falls back to the
        /// base class.
        /// </summary>
        public XTokenCfgBarcodeSerializer(XTokenCfgBarcodeReader reader, XTokenCfgBarcodeWriter writer) {
            _reader = reader;
            _writer = writer;
        }

        /// <summary>
        /// An injected reader wins; Deserialize later casts whatever is returned here to
        /// BaseReader, so a reader that is not a BaseReader makes that cast throw
        /// InvalidCastException.
        /// </summary>
        protected override XmlSerializationReader CreateReader() {
            if (_reader != null) return _reader;
            return base.CreateReader();
        }
        /// <summary>
        /// Same rule as CreateReader: the returned writer must be a BaseWriter for Serialize's cast
        /// to succeed.
        /// </summary>
        protected override XmlSerializationWriter CreateWriter() {
            if (_writer != null) return _writer;
            return base.CreateWriter();
        }
        /// <summary>
        /// Only checks that the reader sits on a start element named XTokenCfgBarcode in the schema
        /// namespace; the element's content is not examined, so a malformed body still passes here
        /// and fails later in Deserialize.
        /// </summary>
        public override System.Boolean CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement(@"XTokenCfgBarcode", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
        }

        /// <summary>
        /// Hands the whole object to Write8_XTokenCfgBarcode, which accepts null and otherwise
        /// expects an XTokenCfgBarcode exactly.
        /// </summary>
        protected override void Serialize(System.Object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((XTokenCfgBarcodeSerializer.BaseWriter)writer).Write8_XTokenCfgBarcode(objectToSerialize);
        }

        /// <summary>
        /// Returns null when the reader is not on an element at all (see Read8_XTokenCfgBarcode); a
        /// wrong root element throws instead.
        /// </summary>
        protected override System.Object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((XTokenCfgBarcodeSerializer.BaseReader)reader).Read8_XTokenCfgBarcode();
        }

        /// <summary>
        /// Writes the object graph top-down: each WriteN method emits one element and calls the
        /// next lower-numbered method for its child objects.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            /// <summary>
            /// Root write: a null object becomes an empty root element, and anything else must be
            /// an exact XTokenCfgBarcode.
            /// </summary>
            protected internal void Write8_XTokenCfgBarcode(System.Object o) {
                // Starts the XML document before the root, so this is the only method meant to be
                // called on a fresh writer.
                WriteStartDocument();
                // A null root still produces a root element, but an empty one; reading it back
                // through Read7_XTokenCfgBarcode yields a new object with an empty Geometry list,
                // not null.
                if (o == null) {
                    WriteEmptyTag(@"XTokenCfgBarcode", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                    return;
                }
                // Marks the next element as the document's top-level element so the base writer
                // can emit namespace declarations on it.
                TopLevelElement();
                // isNullable false and needType false: no xsi:nil is ever written for the root,
                // and no xsi:type is written, which forces the exact-type check in Write7.
                Write7_XTokenCfgBarcode(@"XTokenCfgBarcode", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode)o), false, false);
            }

            /// <summary>
            /// n and ns are the element name and namespace to write under; isNullable controls
            /// whether a null object leaves an xsi:nil element or nothing at all; needType controls
            /// whether xsi:type is written or, when false, whether the runtime type must match
            /// exactly.
            /// </summary>
            void Write7_XTokenCfgBarcode(System.String n, System.String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode o, bool isNullable, bool needType) {
                // Every caller in this writer passes isNullable false, so a null child object is
                // simply omitted from the output.
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                // When no xsi:type will be written, a subclass of XTokenCfgBarcode cannot be
                // described in the XML, so it is rejected with an exception rather than written as
                // its base type.
                if (!needType) { 
                    global::System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode)) throw CreateUnknownTypeException(o);
                }
                
                // Passing the object lets the base writer pair this start with the matching
                // WriteEndElement(o) for the same object.
                WriteStartElement(n, ns, o);
                // needType is false on every call in this file, so this branch is not taken from
                // here.
                if (needType) WriteXsiType(@"XTokenCfgBarcode", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                // The three string children are written in the order TypeRexp, ValueRexp, Table;
                // the reader accepts them in any order, so this order is only what the output
                // looks like.
                WriteElementString(@"TypeRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", (((global::System.String)o.@__TypeRexp)));
                WriteElementString(@"ValueRexp", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", (((global::System.String)o.@__ValueRexp)));
                WriteElementString(@"Table", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", (((global::System.String)o.@__Table)));
                // Column and MapColumn are single optional children; a null reference makes the
                // nested write method return without writing anything.
                Write2_Column(@"Column", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Column)o.@__Column), false, false);
                Write3_MapColumn(@"MapColumn", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.MapColumn)o.@__MapColumn), false, false);
                {
                    // The Geometry list is written as repeated Geometry elements directly under
                    // the root, with no wrapping element; a null list writes none, so null and
                    // empty lists look the same in the XML.
                    global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.GeometryCollection a = (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.GeometryCollection)((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.GeometryCollection)o.@__GeometryCollection);
                    if (a != null) {
                        // Index-based loop over the ICollection count; each element is cast to
                        // Geometry, so an entry of another type throws InvalidCastException here,
                        // and a null entry is skipped by Write6_Geometry.
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write6_Geometry(@"Geometry", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Geometry)a[ia]), false, false);
                        }
                    }
                }
                // Closes the XTokenCfgBarcode element opened above, after all children, including
                // every Geometry entry.
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes one Geometry element whose only content is its Range entries, using the same
            /// null and exact-type rules as Write7_XTokenCfgBarcode.
            /// </summary>
            void Write6_Geometry(System.String n, System.String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Geometry o, bool isNullable, bool needType) {
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) { 
                    global::System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Geometry)) throw CreateUnknownTypeException(o);
                }
                
                WriteStartElement(n, ns, o);
                if (needType) WriteXsiType(@"Geometry", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                {
                    // Ranges are written as repeated Range elements directly inside Geometry; for
                    // example a Geometry holding two ranges produces two sibling Range elements
                    // and no wrapper, and a null RangeCollection produces an empty Geometry
                    // element.
                    global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.RangeCollection a = (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.RangeCollection)((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.RangeCollection)o.@__RangeCollection);
                    if (a != null) {
                        for (int ia = 0; ia < ((global::System.Collections.ICollection)a).Count; ia++) {
                            Write5_Range(@"Range", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Range)a[ia]), false, false);
                        }
                    }
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes a Range with optional StartPage and PageCount integers and an optional ROI
            /// rectangle.
            /// </summary>
            void Write5_Range(System.String n, System.String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Range o, bool isNullable, bool needType) {
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) { 
                    global::System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Range)) throw CreateUnknownTypeException(o);
                }
                
                WriteStartElement(n, ns, o);
                if (needType) WriteXsiType(@"Range", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                // Each integer is written only when its Specified flag is true; for example
                // StartPage = 3 with StartPageSpecified false writes no StartPage element, and
                // reading that back leaves StartPageSpecified false.
                if (o.@__StartPageSpecified) {
                    WriteElementStringRaw(@"StartPage", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Int32)o.@__StartPage)));
                }
                if (o.@__PageCountSpecified) {
                    WriteElementStringRaw(@"PageCount", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Int32)o.@__PageCount)));
                }
                // The ROI element name differs from the Rectangle type name; Read5_Range looks for
                // ROI, and Read4_Rectangle checks any xsi:type against Rectangle.
                Write4_Rectangle(@"ROI", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", ((global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Rectangle)o.@__ROI), false, false);
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes each of Left, Top, Width and Height only when its Specified flag is set;
            /// values are plain Int32 and are not range-checked, so negative sizes are written as
            /// they are.
            /// </summary>
            void Write4_Rectangle(System.String n, System.String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Rectangle o, bool isNullable, bool needType) {
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) { 
                    global::System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Rectangle)) throw CreateUnknownTypeException(o);
                }
                
                WriteStartElement(n, ns, o);
                if (needType) WriteXsiType(@"Rectangle", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                // XmlConvert.ToString gives the culture-independent XML form, for example -5
                // becomes "-5", which is why the raw write variant needs no further escaping.
                if (o.@__LeftSpecified) {
                    WriteElementStringRaw(@"Left", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Int32)o.@__Left)));
                }
                if (o.@__TopSpecified) {
                    WriteElementStringRaw(@"Top", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Int32)o.@__Top)));
                }
                if (o.@__WidthSpecified) {
                    WriteElementStringRaw(@"Width", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Int32)o.@__Width)));
                }
                if (o.@__HeightSpecified) {
                    WriteElementStringRaw(@"Height", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Int32)o.@__Height)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes Name, the optional IgnoreCase flag and Value, in that order; Read3_MapColumn
            /// accepts the three in any order.
            /// </summary>
            void Write3_MapColumn(System.String n, System.String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.MapColumn o, bool isNullable, bool needType) {
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) { 
                    global::System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.MapColumn)) throw CreateUnknownTypeException(o);
                }
                
                WriteStartElement(n, ns, o);
                if (needType) WriteXsiType(@"MapColumn", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                // A null Name writes no Name element, so an absent Name and a null Name read back
                // the same.
                WriteElementString(@"Name", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", (((global::System.String)o.@__Name)));
                // IgnoreCase is written only when flagged as specified; XmlConvert writes a bool
                // as "true" or "false".
                if (o.@__IgnoreCaseSpecified) {
                    WriteElementStringRaw(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Boolean)o.@__IgnoreCase)));
                }
                WriteElementString(@"Value", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", (((global::System.String)o.@__Value)));
                WriteEndElement(o);
            }

            /// <summary>
            /// Same as Write3_MapColumn without the Value child; the two share element names, so
            /// what distinguishes them in XML is only the parent element name.
            /// </summary>
            void Write2_Column(System.String n, System.String ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Column o, bool isNullable, bool needType) {
                if ((object)o == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) { 
                    global::System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Column)) throw CreateUnknownTypeException(o);
                }
                
                WriteStartElement(n, ns, o);
                if (needType) WriteXsiType(@"Column", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                WriteElementString(@"Name", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", (((global::System.String)o.@__Name)));
                if (o.@__IgnoreCaseSpecified) {
                    WriteElementStringRaw(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", System.Xml.XmlConvert.ToString(((global::System.Boolean)o.@__IgnoreCase)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// No callbacks are registered; this writer handles only the types it writes directly.
            /// </summary>
            protected override void InitCallbacks() {
            }
        }

        /// <summary>
        /// Reads the element tree back into objects; each ReadN method consumes exactly the element
        /// it starts on, including its end tag, and leaves the reader on the following node.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            /// <summary>
            /// The idN fields hold name-table copies of the element names and the schema namespace;
            /// because the reader returns names from the same table, the Read methods compare names
            /// by reference rather than by string content, which only works once InitIDs has filled
            /// these fields.
            /// </summary>
            string id13_Rectangle;
            string id8_Geometry;
            string id4_ValueRexp;
            string id14_Left;
            string id16_Width;
            string id11_PageCount;
            string id19_IgnoreCase;
            string id20_Value;
            string id17_Height;
            string id1_XTokenCfgBarcode;
            string id6_Column;
            string id9_Range;
            string id18_Name;
            string id7_MapColumn;
            string id12_ROI;
            string id2_Item;
            string id10_StartPage;
            string id5_Table;
            string id3_TypeRexp;
            string id15_Top;

            /// <summary>
            /// Root read: moves past whitespace, comments and the XML declaration to the first
            /// content node, then requires it to be the XTokenCfgBarcode element.
            /// </summary>
            protected internal object Read8_XTokenCfgBarcode() {
                object o = null;
                // MoveToContent skips leading non-content nodes so that the NodeType test below
                // sees the root element rather than, say, a comment.
                Reader.MoveToContent();
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Both the local name and the namespace must match; a root named
                    // XTokenCfgBarcode in another namespace, or without one, fails this test and
                    // throws.
                    if (((object) Reader.LocalName == (object)id1_XTokenCfgBarcode) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                        o = Read7_XTokenCfgBarcode(false, true);
                    }
                    else {
                        throw CreateUnknownNodeException();
                    }
                }
                else {
                    // When no element is found at all, the node is passed to UnknownNode and o
                    // stays null, so Deserialize returns null instead of throwing.
                    UnknownNode(null, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:XTokenCfgBarcode");
                }
                return (object)o;
            }

            /// <summary>
            /// Builds one XTokenCfgBarcode from the element under the reader; checkType true makes
            /// it validate any xsi:type, and isNullable true would allow xsi:nil to yield null.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode Read7_XTokenCfgBarcode(bool isNullable, bool checkType) {
                // GetXsiType returns the qualified name from an xsi:type attribute, or null when
                // the element has none.
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                // Every caller passes isNullable false, so xsi:nil is not consulted from this file
                // and isNull stays false.
                if (isNullable) isNull = ReadNull();
                // An xsi:type is optional, but when present it must name exactly XTokenCfgBarcode
                // in the schema namespace; any other type name throws.
                if (checkType && !(xsiType == null)) {
                    if ((object)xsiType.Name != id1_XTokenCfgBarcode || (object)xsiType.Namespace != id2_Item)
                        throw CreateUnknownTypeException(xsiType);
                }
                
                // With isNull true the element is left where it is and null is returned to the
                // caller.
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode();
                // The Geometry list is created up front so that Geometry elements can be added as
                // they appear; the null test keeps a list that the constructor already made.
                if ((object)(o.@__GeometryCollection) == null) o.@__GeometryCollection = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.GeometryCollection();
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.GeometryCollection http___schema_zendelor_de_XClassify_CLIX_XTokenCfgBarcode_xsdGeometryCollection_a = (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.GeometryCollection)o.@__GeometryCollection;
                // One flag per single-valued child (TypeRexp, ValueRexp, Table, Column,
                // MapColumn); the sixth slot is not set in this method because Geometry may
                // repeat.
                bool[] paramsRead = new bool[6];
                // Attributes other than namespace declarations are reported through UnknownNode;
                // they do not stop the read.
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                // Returns from the attribute walk to the element itself before checking for
                // emptiness or reading its start tag.
                Reader.MoveToElement();
                // An empty element such as a self-closing XTokenCfgBarcode tag has no end tag to
                // read, so it is skipped and a fresh object with an empty Geometry list is
                // returned.
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                // From here each loop pass handles one child node until the matching end tag, or
                // the end of input, is reached.
                Reader.ReadStartElement();
                Reader.MoveToContent();
                // The iteration counter and the starting ReaderCount feed CheckReaderCount at the
                // bottom of the loop.
                int whileIterations0 = 0;
                int readerCount0 = ReaderCount;
                // NodeType None means the input ended before the end tag; the loop stops and
                // ReadEndElement below then deals with the truncated document.
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // The paramsRead guard accepts each scalar child once; for example a
                        // second TypeRexp element skips this branch and every later one, and ends
                        // in UnknownNode, so the first value is kept.
                        if (!paramsRead[0] && ((object) Reader.LocalName == (object)id3_TypeRexp && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__TypeRexp = Reader.ReadElementString();
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object) Reader.LocalName == (object)id4_ValueRexp && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__ValueRexp = Reader.ReadElementString();
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) Reader.LocalName == (object)id5_Table && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__Table = Reader.ReadElementString();
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object) Reader.LocalName == (object)id6_Column && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__Column = Read2_Column(false, true);
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object) Reader.LocalName == (object)id7_MapColumn && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__MapColumn = Read3_MapColumn(false, true);
                            paramsRead[4] = true;
                        }
                        else if (((object) Reader.LocalName == (object)id8_Geometry && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            // Any number of Geometry elements are accepted, interleaved with the
                            // other children in any order, and each is appended in document order;
                            // the Skip branch covers a list that is null, which the setup above
                            // does not produce.
                            if ((object)(http___schema_zendelor_de_XClassify_CLIX_XTokenCfgBarcode_xsdGeometryCollection_a) == null) Reader.Skip();
                            else http___schema_zendelor_de_XClassify_CLIX_XTokenCfgBarcode_xsdGeometryCollection_a.Add(Read6_Geometry(false, true));
                        }
                        else {
                            // An element with an unexpected name or namespace goes to UnknownNode
                            // together with the list of names this element accepts, which the base
                            // reader can use when reporting it.
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:TypeRexp, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:ValueRexp, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Table, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Column, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:MapColumn, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Geometry");
                        }
                    }
                    else {
                        // Non-element content such as text between children is also handed to
                        // UnknownNode, with the same list of expected names.
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:TypeRexp, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:ValueRexp, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Table, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Column, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:MapColumn, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Geometry");
                    }
                    // Skips comments and whitespace so the loop condition sees the next child or
                    // the end tag.
                    Reader.MoveToContent();
                    // CheckReaderCount guards the loop against a pass that consumes no input,
                    // which would otherwise loop forever.
                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                // Consumes the end tag, so the caller resumes after this element.
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Builds one Geometry whose only accepted children are Range elements; all other steps
            /// follow Read7_XTokenCfgBarcode.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Geometry Read6_Geometry(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType && !(xsiType == null)) {
                    if ((object)xsiType.Name != id8_Geometry || (object)xsiType.Namespace != id2_Item)
                        throw CreateUnknownTypeException(xsiType);
                }
                
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Geometry o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Geometry();
                // The Range list is created before reading so that ranges can be appended; an
                // empty Geometry element returns with this empty list, not a null one.
                if ((object)(o.@__RangeCollection) == null) o.@__RangeCollection = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.RangeCollection();
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.RangeCollection http___schema_zendelor_de_XClassify_CLIX_XTokenCfgBarcode_xsdRangeCollection_a = (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.RangeCollection)o.@__RangeCollection;
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations1 = 0;
                int readerCount1 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // Range may repeat without limit; each one read is appended in document
                        // order, so three Range elements give a list of three.
                        if (((object) Reader.LocalName == (object)id9_Range && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            if ((object)(http___schema_zendelor_de_XClassify_CLIX_XTokenCfgBarcode_xsdRangeCollection_a) == null) Reader.Skip();
                            else http___schema_zendelor_de_XClassify_CLIX_XTokenCfgBarcode_xsdRangeCollection_a.Add(Read5_Range(false, true));
                        }
                        else {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Range");
                        }
                    }
                    else {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Range");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Builds one Range from optional StartPage, PageCount and ROI children, accepting each
            /// at most once in any order.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Range Read5_Range(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType && !(xsiType == null)) {
                    if ((object)xsiType.Name != id9_Range || (object)xsiType.Namespace != id2_Item)
                        throw CreateUnknownTypeException(xsiType);
                }
                
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Range o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Range();
                // Three flags, one for each of StartPage, PageCount and ROI.
                bool[] paramsRead = new bool[3];
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations2 = 0;
                int readerCount2 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // Reading a StartPage element sets its Specified flag, so a value read
                        // here is written again by Write5_Range.
                        if (!paramsRead[0] && ((object) Reader.LocalName == (object)id10_StartPage && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__StartPageSpecified = true;
                            // XmlConvert.ToInt32 throws FormatException for non-numeric text such
                            // as "abc" and OverflowException for values beyond Int32, for example
                            // "3000000000"; either aborts the whole read.
                            o.@__StartPage = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object) Reader.LocalName == (object)id11_PageCount && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__PageCountSpecified = true;
                            o.@__PageCount = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) Reader.LocalName == (object)id12_ROI && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            // ROI is read as a Rectangle; checkType true means an xsi:type on ROI
                            // must name Rectangle, not ROI.
                            o.@__ROI = Read4_Rectangle(false, true);
                            paramsRead[2] = true;
                        }
                        else {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:PageCount, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:ROI");
                        }
                    }
                    else {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:PageCount, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:ROI");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations2, ref readerCount2);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Builds one Rectangle from optional Left, Top, Width and Height integers, each
            /// accepted once in any order.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Rectangle Read4_Rectangle(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType && !(xsiType == null)) {
                    if ((object)xsiType.Name != id13_Rectangle || (object)xsiType.Namespace != id2_Item)
                        throw CreateUnknownTypeException(xsiType);
                }
                
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Rectangle o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Rectangle();
                // Four flags, one per coordinate; for example two Left elements keep the first
                // value and send the second to UnknownNode.
                bool[] paramsRead = new bool[4];
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations3 = 0;
                int readerCount3 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // Each coordinate sets its Specified flag on reading and is parsed with
                        // XmlConvert.ToInt32, with the same exceptions on bad text as in
                        // Read5_Range.
                        if (!paramsRead[0] && ((object) Reader.LocalName == (object)id14_Left && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__LeftSpecified = true;
                            o.@__Left = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object) Reader.LocalName == (object)id15_Top && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__TopSpecified = true;
                            o.@__Top = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) Reader.LocalName == (object)id16_Width && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__WidthSpecified = true;
                            o.@__Width = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object) Reader.LocalName == (object)id17_Height && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__HeightSpecified = true;
                            o.@__Height = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Left, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Top, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Width, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Height");
                        }
                    }
                    else {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Left, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Top, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Width, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Height");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations3, ref readerCount3);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Builds one MapColumn from optional Name, IgnoreCase and Value children, each
            /// accepted once in any order.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.MapColumn Read3_MapColumn(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType && !(xsiType == null)) {
                    if ((object)xsiType.Name != id7_MapColumn || (object)xsiType.Namespace != id2_Item)
                        throw CreateUnknownTypeException(xsiType);
                }
                
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.MapColumn o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.MapColumn();
                // Three flags, one each for Name, IgnoreCase and Value.
                bool[] paramsRead = new bool[3];
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations4 = 0;
                int readerCount4 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        if (!paramsRead[0] && ((object) Reader.LocalName == (object)id18_Name && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__Name = Reader.ReadElementString();
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object) Reader.LocalName == (object)id19_IgnoreCase && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__IgnoreCaseSpecified = true;
                            // XmlConvert.ToBoolean accepts "true", "false", "1" and "0" and throws
                            // FormatException on anything else, for example "yes".
                            o.@__IgnoreCase = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object) Reader.LocalName == (object)id20_Value && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__Value = Reader.ReadElementString();
                            paramsRead[2] = true;
                        }
                        else {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Value");
                        }
                    }
                    else {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Value");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations4, ref readerCount4);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Builds one Column from optional Name and IgnoreCase children; a Value element, valid
            /// inside MapColumn, is not accepted here and goes to UnknownNode.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Column Read2_Column(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType && !(xsiType == null)) {
                    if ((object)xsiType.Name != id6_Column || (object)xsiType.Namespace != id2_Item)
                        throw CreateUnknownTypeException(xsiType);
                }
                
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Column o = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.Column();
                // Two flags, one for Name and one for IgnoreCase.
                bool[] paramsRead = new bool[2];
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations5 = 0;
                int readerCount5 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // Name is kept as read, including an empty string for an element with no
                        // text.
                        if (!paramsRead[0] && ((object) Reader.LocalName == (object)id18_Name && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__Name = Reader.ReadElementString();
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object) Reader.LocalName == (object)id19_IgnoreCase && (object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__IgnoreCaseSpecified = true;
                            o.@__IgnoreCase = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:IgnoreCase");
                        }
                    }
                    else {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:IgnoreCase");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations5, ref readerCount5);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// No callbacks are registered, matching the writer.
            /// </summary>
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Puts every element name and the namespace into the reader's name table and keeps the
            /// returned instances; the base reader calls this before reading, and the reference
            /// comparisons in the Read methods depend on it.
            /// </summary>
            protected override void InitIDs() {
                id13_Rectangle = Reader.NameTable.Add(@"Rectangle");
                id8_Geometry = Reader.NameTable.Add(@"Geometry");
                id4_ValueRexp = Reader.NameTable.Add(@"ValueRexp");
                id14_Left = Reader.NameTable.Add(@"Left");
                id16_Width = Reader.NameTable.Add(@"Width");
                id11_PageCount = Reader.NameTable.Add(@"PageCount");
                id19_IgnoreCase = Reader.NameTable.Add(@"IgnoreCase");
                id20_Value = Reader.NameTable.Add(@"Value");
                id17_Height = Reader.NameTable.Add(@"Height");
                id1_XTokenCfgBarcode = Reader.NameTable.Add(@"XTokenCfgBarcode");
                id6_Column = Reader.NameTable.Add(@"Column");
                id9_Range = Reader.NameTable.Add(@"Range");
                id18_Name = Reader.NameTable.Add(@"Name");
                id7_MapColumn = Reader.NameTable.Add(@"MapColumn");
                id12_ROI = Reader.NameTable.Add(@"ROI");
                // The namespace goes into the same table so that NamespaceURI can also be compared
                // by reference against id2_Item.
                id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd");
                id10_StartPage = Reader.NameTable.Add(@"StartPage");
                id5_Table = Reader.NameTable.Add(@"Table");
                id3_TypeRexp = Reader.NameTable.Add(@"TypeRexp");
                id15_Top = Reader.NameTable.Add(@"Top");
            }
        }

        /// <summary>
        /// Lists what this assembly can serialize, keyed by one string that combines the type name,
        /// namespace, root element name and a False flag, and maps that key to the read and write
        /// method names and to a serializer instance.
        /// </summary>
        internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation {
            /// <summary>
            /// Built on first access and then kept for the lifetime of this contract object.
            /// </summary>
            global::System.Collections.Hashtable readMethods = null;
            public override global::System.Collections.Hashtable ReadMethods { get {
                    // The table is filled in a local first and assigned only while the field is
                    // still null, so a caller never sees a half-filled table through the field.
                    if (readMethods == null) {
                        global::System.Collections.Hashtable _tmp = new global::System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:XTokenCfgBarcode:False:"] = @"Read8_XTokenCfgBarcode";
                        // If the field was set in the meantime, the earlier table is kept and this
                        // one is dropped.
                        if (readMethods == null) readMethods = _tmp;
                    }
                    return readMethods;
                } }
            
            global::System.Collections.Hashtable writeMethods = null;
            public override global::System.Collections.Hashtable WriteMethods { get {
                    if (writeMethods == null) {
                        global::System.Collections.Hashtable _tmp = new global::System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:XTokenCfgBarcode:False:"] = @"Write8_XTokenCfgBarcode";
                        if (writeMethods == null) writeMethods = _tmp;
                    }
                    return writeMethods;
                } }
            
            /// <summary>
            /// Maps the same key to a serializer instance; like the other two tables it holds a
            /// single entry.
            /// </summary>
            global::System.Collections.Hashtable typedSerializers = null;
            public override global::System.Collections.Hashtable TypedSerializers { get {
                    if (typedSerializers == null) {
                        global::System.Collections.Hashtable _tmp = new global::System.Collections.Hashtable();
                        // The stored serializer is built with no injected reader or writer, so it
                        // uses the base class's choices.
                        _tmp.Add(@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd:XTokenCfgBarcode:False:", new XTokenCfgBarcodeSerializer());
                        if (typedSerializers == null) typedSerializers = _tmp;
                    }
                    return typedSerializers;
                } }
            
            /// <summary>
            /// Only the exact XTokenCfgBarcode type answers true; its nested types such as Range or
            /// Geometry answer false because they are only written as part of a root.
            /// </summary>
            public override System.Boolean CanSerialize(System.Type type) {
                if (type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode)) return true;
                return false;
            }

            /// <summary>
            /// Returns a new serializer per call for the supported type and null for every other
            /// type, including subclasses.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if (type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode)) return new XTokenCfgBarcodeSerializer();
                return null;
            }
            /// <summary>
            /// A new BaseReader on each access, so reader state such as the name-table ids is not
            /// shared between reads.
            /// </summary>
            public override XmlSerializationReader Reader {
                get { return new XTokenCfgBarcodeSerializer.BaseReader(); }
            }

            /// <summary>
            /// Likewise a new BaseWriter on each access.
            /// </summary>
            public override XmlSerializationWriter Writer {
                get { return new XTokenCfgBarcodeSerializer.BaseWriter(); }
            }
        }
    }
}
