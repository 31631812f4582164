/*
 * Converts a custom rule object and its tree of nested Arg objects to and from XML in one fixed
 * schema namespace. CustomRuleSerializer is the XmlSerializer entry point. Serialize passes the
 * object to BaseWriter.Write4_CustomRule, and Deserialize passes the reader to
 * BaseReader.Read4_CustomRule, which goes down through Read3_CustomRule and the recursive
 * Read2_Arg. A caller can inject a CustomRuleReader or CustomRuleWriter through the constructors,
 * and CreateReader and CreateWriter then return those instances instead of fresh base ones.
 * CustomRuleReader raises an event after each Arg and each CustomRule is built, and
 * XmlSerializerContract maps the CustomRule type to this serializer.
 */
#pragma warning disable 1591

namespace Zendelor.XClassify.CLIX.Config.CustomRulesSerializer {
    using System;
    using System.Xml.Serialization;
    using System.Collections;
    using System.Xml.Schema;
    using System.Xml;

    /// <summary>
    /// Fallback factory: when no reader or writer is injected, CustomRuleSerializer calls these
    /// through base, so each serialize or deserialize gets a new plain BaseReader or BaseWriter.
    /// </summary>
    internal abstract class CustomRuleSerializerBase : System.Xml.Serialization.XmlSerializer {
        
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new CustomRuleSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new CustomRuleSerializer.BaseWriter();
        }
    }
    
    /// <summary>
    /// Pass a CustomRuleReader to receive deserialization events or a CustomRuleWriter to handle
    /// writing; otherwise the base reader and writer are used.
    /// </summary>
    internal sealed class CustomRuleSerializer : CustomRuleSerializerBase {
        
        /// <summary>
        /// Optional injected instances; a null value makes CreateReader or CreateWriter fall back
        /// to a new base object. Both stay null with the parameterless constructor, which is the
        /// one XmlSerializerContract uses.
        /// </summary>
        private CustomRuleReader _reader;
        private CustomRuleWriter _writer;
        
        public CustomRuleSerializer() { }

        public CustomRuleSerializer(CustomRuleReader reader) { _reader = reader; }

        public CustomRuleSerializer(CustomRuleWriter writer) { _writer = writer; }

        public CustomRuleSerializer(CustomRuleReader reader, CustomRuleWriter writer)
        {
            _reader = reader;
            _writer = writer;
        }
        
        /// <summary>
        /// Returns the injected reader when there is one, so its overridden Read methods and events
        /// take part in Deserialize; the same instance is handed out on every call.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if (_reader != null)
                return _reader;
            else
                return base.CreateReader();
        }

        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if (_writer != null)
                return _writer;
            else
                return base.CreateWriter();
        }
        
        /// <summary>
        /// Returns true only when the reader can move to a CustomRule start element in the schema
        /// namespace, so a document with any other root is refused before parsing begins.
        /// </summary>
        public override bool CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement("CustomRule", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd");
        }
        
        /// <summary>
        /// The cast works for any writer from CreateWriter because CustomRuleWriter derives from
        /// BaseWriter; a writer of any other type would fail the cast.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((CustomRuleSerializer.BaseWriter)(writer)).Write4_CustomRule(objectToSerialize);
        }
        
        /// <summary>
        /// Also relies on CreateReader having produced a BaseReader or CustomRuleReader; the result
        /// is a CustomRule as object, or null when the content is not an element.
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((CustomRuleSerializer.BaseReader)(reader)).Read4_CustomRule();
        }

        /// <summary>
        /// Writes a CustomRule as one element holding the Excluding attribute, at most one Arg
        /// child tree, and the rule's text value.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            
            /// <summary>
            /// A null rule becomes an empty CustomRule element rather than nothing, so the output
            /// still has the expected root element.
            /// </summary>
            protected internal void Write4_CustomRule(object o) {
                this.WriteStartDocument();
                if ((o == null)) {
                    this.WriteEmptyTag("CustomRule", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd");
                    return;
                }
                this.TopLevelElement();
                this.Write3_CustomRule("CustomRule", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd", ((Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule)(o)), false, false);
            }
            
            /// <summary>
            /// Write4_CustomRule passes false for both isNullable and needType, so a null rule
            /// writes nothing here and the exact-type check below applies.
            /// </summary>
            private void Write3_CustomRule(string n, string ns, Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                // Without xsi:type output, only the exact CustomRule type can be written; an
                // instance of a derived class makes CreateUnknownTypeException throw.
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t == typeof(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule))) {
                    }
                    else {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("CustomRule", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd");
                }
                // Excluding is written only when its Specified flag is set, so a rule read without
                // the attribute is written back without it; XmlConvert writes true as "true".
                if ((o.__ExcludingSpecified == true)) {
                    this.WriteAttribute("Excluding", "", System.Xml.XmlConvert.ToString(((bool)(o.__Excluding))));
                }
                // A null __Arg writes no Arg element because isNullable is false. The Arg tree is
                // written before the text value, so the value follows the child elements in the
                // output.
                this.Write2_Arg("Arg", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd", ((Zendelor.XClassify.CLIX.Config.CustomRules.Arg)(o.__Arg)), false, false);
                this.WriteValue(o.__Value);
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes one Arg element and then calls itself for each child Arg, so the XML nesting
            /// follows the ArgCollection tree depth first.
            /// </summary>
            private void Write2_Arg(string n, string ns, Zendelor.XClassify.CLIX.Config.CustomRules.Arg o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t == typeof(Zendelor.XClassify.CLIX.Config.CustomRules.Arg))) {
                    }
                    else {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == true)) {
                    this.WriteXsiType("Arg", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd");
                }
                // Fct has no Specified flag, unlike Negate and Conf, so it is passed to
                // WriteAttribute for every Arg that is written.
                this.WriteAttribute("Fct", "", o.__Fct);
                if ((o.__NegateSpecified == true)) {
                    this.WriteAttribute("Negate", "", System.Xml.XmlConvert.ToString(((bool)(o.__Negate))));
                }
                if ((o.__ConfSpecified == true)) {
                    this.WriteAttribute("Conf", "", System.Xml.XmlConvert.ToString(((double)(o.__Conf))));
                }
                // Children are visited in index order, and a null collection writes no child
                // elements. For example, an Arg with two children produces two nested Arg
                // elements, each written by this same method, before the parent's own text.
                Zendelor.XClassify.CLIX.Config.CustomRules.ArgCollection a1_0 = ((Zendelor.XClassify.CLIX.Config.CustomRules.ArgCollection)(o.__ArgCollection));
                if ((a1_0 != null)) {
                    for (int ai = 0; (ai < ((System.Collections.ICollection)(a1_0)).Count); ai = (ai + 1)) {
                        this.Write2_Arg("Arg", "http://schema.zendelor.de/xclassify/config/CustomRule.xsd", a1_0[ai], false, false);
                    }
                }
                this.WriteValue(o.__Value);
                this.WriteEndElement(o);
            }
            
            protected override void InitCallbacks() {
            }
        }
        
        /// <summary>
        /// Builds CustomRule and Arg objects from an XmlReader. The id fields are name-table
        /// entries filled by InitIDs and used in every element, attribute and xsi:type comparison.
        /// The Read methods are virtual so that CustomRuleReader can see each finished object.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            private string id7_Negate;
            
            private string id1_CustomRule;
            
            private string id2_Item;
            
            private string id8_Conf;
            
            private string id4_Item;
            
            private string id3_Excluding;
            
            private string id5_Arg;
            
            private string id6_Fct;
            
            /// <summary>
            /// Root entry: skips to the first content node and accepts only a CustomRule element in
            /// the schema namespace, throwing for any other element. When the content is not an
            /// element at all, UnknownNode reports it and null is returned.
            /// </summary>
            protected internal object Read4_CustomRule() {
                object o = null;
                this.Reader.MoveToContent();
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id1_CustomRule) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // checkType is true at the root, so an xsi:type attribute, if present,
                        // must name CustomRule in the schema namespace or the read throws.
                        o = this.Read3_CustomRule(false, true);
                    }
                    else {
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    this.UnknownNode(null, "http://schema.zendelor.de/xclassify/config/CustomRule.xsd:CustomRule");
                }
                return ((object)(o));
            }
            
            /// <summary>
            /// Reads one CustomRule: its attributes first, then child content up to the matching
            /// end element. With isNullable false, as from Read4_CustomRule, the xsi:nil check is
            /// skipped and a new object is always returned.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule Read3_CustomRule(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                if (checkType) {
                    if (((xsiType == null) 
                                || ((xsiType.Name == this.id1_CustomRule) 
                                && (xsiType.Namespace == this.id2_Item)))) {
                    }
                    else {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule o = new Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule();
                // Slot 0 marks Excluding and slot 1 the Arg child. Only the first Arg element is
                // stored; any later Arg element goes to UnknownNode.
                bool[] paramsRead = new bool[3];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id3_Excluding) 
                                && (this.Reader.NamespaceURI == this.id4_Item)))) {
                        o.__Excluding = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__ExcludingSpecified = true;
                        paramsRead[0] = true;
                    }
                    else {
                        // xmlns declarations are skipped silently. Any other unrecognised
                        // attribute goes to UnknownNode, which raises the serializer's
                        // unknown-node events instead of throwing.
                        if ((this.IsXmlnsAttribute(this.Reader.Name) == false)) {
                            this.UnknownNode(o, ":Excluding");
                        }
                    }
                }
                // The reader has to return from the last attribute to the element before
                // IsEmptyElement and ReadStartElement give valid results. A self-closing
                // CustomRule is skipped whole and returned with only its attributes set.
                this.Reader.MoveToElement();
                if (this.Reader.IsEmptyElement) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                // CheckReaderCount uses these two counters to detect a pass in which the reader
                // did not move, so malformed content cannot keep the loop running forever.
                int whileIterations7 = 0;
                int readerCount7 = base.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    string tmp20 = null;
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id5_Arg) 
                                    && (this.Reader.NamespaceURI == this.id2_Item)))) {
                            o.__Arg = this.Read2_Arg(false, true);
                            paramsRead[1] = true;
                        }
                        else {
                            this.UnknownNode(o, "http://schema.zendelor.de/xclassify/config/CustomRule.xsd:Arg");
                        }
                    }
                    else {
                        // Text, CDATA and whitespace nodes become the rule's __Value. Any other
                        // node type goes to UnknownNode.
                        if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                    || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                    || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                            tmp20 = this.ReadString(tmp20, false);
                            o.__Value = tmp20;
                        }
                        else {
                            this.UnknownNode(o, "http://schema.zendelor.de/xclassify/config/CustomRule.xsd:Arg");
                        }
                    }
                    this.Reader.MoveToContent();
                    base.CheckReaderCount(ref whileIterations7, ref readerCount7);
                }
                // Consumes the CustomRule end tag, leaving the reader on the node after this
                // element.
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads one Arg and, recursively, its nested Arg children. Each child is read through
            /// the virtual Read2_Arg, so with CustomRuleReader the innermost Args finish and raise
            /// their events before their parent does.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.Config.CustomRules.Arg Read2_Arg(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                if (checkType) {
                    if (((xsiType == null) 
                                || ((xsiType.Name == this.id5_Arg) 
                                && (xsiType.Namespace == this.id2_Item)))) {
                    }
                    else {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.Config.CustomRules.Arg o = new Zendelor.XClassify.CLIX.Config.CustomRules.Arg();
                // The collection is created before any attribute or child is read, so an Arg read
                // from XML always has a non-null ArgCollection, which may be empty.
                if ((o.__ArgCollection == null)) {
                    o.__ArgCollection = new Zendelor.XClassify.CLIX.Config.CustomRules.ArgCollection();
                }
                Zendelor.XClassify.CLIX.Config.CustomRules.ArgCollection a2 = (o.__ArgCollection);
                // Slots 0 to 2 mark Fct, Negate and Conf. Attributes are matched only in the empty
                // namespace held by id4_Item, so a namespace-qualified Fct is not recognised.
                bool[] paramsRead = new bool[5];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id6_Fct) 
                                && (this.Reader.NamespaceURI == this.id4_Item)))) {
                        o.__Fct = this.Reader.Value;
                        paramsRead[0] = true;
                    }
                    else {
                        if (((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id7_Negate) 
                                    && (this.Reader.NamespaceURI == this.id4_Item)))) {
                            o.__Negate = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                            o.__NegateSpecified = true;
                            paramsRead[1] = true;
                        }
                        else {
                            if (((paramsRead[2] == false) 
                                        && ((this.Reader.LocalName == this.id8_Conf) 
                                        && (this.Reader.NamespaceURI == this.id4_Item)))) {
                                o.__Conf = System.Xml.XmlConvert.ToDouble(this.Reader.Value);
                                o.__ConfSpecified = true;
                                paramsRead[2] = true;
                            }
                            else {
                                if ((this.IsXmlnsAttribute(this.Reader.Name) == false)) {
                                    this.UnknownNode(o, ":Fct, :Negate, :Conf");
                                }
                            }
                        }
                    }
                }
                this.Reader.MoveToElement();
                // A self-closing Arg keeps its attributes, an empty child collection and no value.
                if (this.Reader.IsEmptyElement) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations8 = 0;
                int readerCount8 = base.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    string tmp22 = null;
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        // Unlike the single Arg under CustomRule, every Arg child here is read and
                        // added, so repeats are kept in document order.
                        if (((this.Reader.LocalName == this.id5_Arg) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            if ((a2 == null)) {
                                this.Reader.Skip();
                            }
                            else {
                                a2.Add(this.Read2_Arg(false, true));
                            }
                        }
                        else {
                            this.UnknownNode(o, "http://schema.zendelor.de/xclassify/config/CustomRule.xsd:Arg");
                        }
                    }
                    else {
                        if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                    || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                    || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                    || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                            tmp22 = this.ReadString(tmp22, false);
                            o.__Value = tmp22;
                        }
                        else {
                            this.UnknownNode(o, "http://schema.zendelor.de/xclassify/config/CustomRule.xsd:Arg");
                        }
                    }
                    this.Reader.MoveToContent();
                    base.CheckReaderCount(ref whileIterations8, ref readerCount8);
                }
                this.ReadEndElement();
                return o;
            }
            
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Adds each element, attribute and namespace name to the reader's name table once.
            /// These fields must be set before any Read method runs, because the comparisons above
            /// use them. id4_Item holds the empty namespace that unqualified attributes carry.
            /// </summary>
            protected override void InitIDs() {
                this.id7_Negate = this.Reader.NameTable.Add("Negate");
                this.id1_CustomRule = this.Reader.NameTable.Add("CustomRule");
                this.id2_Item = this.Reader.NameTable.Add("http://schema.zendelor.de/xclassify/config/CustomRule.xsd");
                this.id8_Conf = this.Reader.NameTable.Add("Conf");
                this.id4_Item = this.Reader.NameTable.Add("");
                this.id3_Excluding = this.Reader.NameTable.Add("Excluding");
                this.id5_Arg = this.Reader.NameTable.Add("Arg");
                this.id6_Fct = this.Reader.NameTable.Add("Fct");
            }
        }

        /// <summary>
        /// Maps the CustomRule type to this serializer's read and write entry points; every member
        /// here recognises only CustomRule.
        /// </summary>
        internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation {
            
            public override global::System.Xml.Serialization.XmlSerializationReader Reader {
                get {
                    return new CustomRuleSerializer.BaseReader();
                }
            }
            
            public override global::System.Xml.Serialization.XmlSerializationWriter Writer {
                get {
                    return new CustomRuleSerializer.BaseWriter();
                }
            }
            
            /// <summary>
            /// Built on first access and then cached. The key combines the type's full name, schema
            /// namespace and root element name with further fields, and the value names the
            /// top-level read method.
            /// </summary>
            public override global::System.Collections.Hashtable ReadMethods {
                get {
                    if ((this.readMethods == null)) {
                        global::System.Collections.Hashtable _tmp = new global::System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule:http://schema.zendelor.de/xclassify/config/CustomRule.xsd:CustomRule:False:"] = "Read4_CustomRule";
                        // The second null check keeps a table that another thread may have stored
                        // first, and the freshly built one is then dropped.
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            public override global::System.Collections.Hashtable WriteMethods {
                get {
                    if ((this.writeMethods == null)) {
                        global::System.Collections.Hashtable _tmp = new global::System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule:http://schema.zendelor.de/xclassify/config/CustomRule.xsd:CustomRule:False:"] = "Write4_CustomRule";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            public override global::System.Collections.Hashtable TypedSerializers {
                get {
                    if ((this.typedSerializers == null)) {
                        global::System.Collections.Hashtable _tmp = new global::System.Collections.Hashtable();
                        // Each key maps to a new parameterless CustomRuleSerializer, so
                        // serializers obtained here raise no CustomRuleReader events.
                        _tmp.Add("Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule:http://schema.zendelor.de/xclassify/config/CustomRule.xsd:CustomRule:False:", new CustomRuleSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            public override System.Boolean CanSerialize(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule))) {
                    return true;
                }
                return false;
            }
            
            /// <summary>
            /// Returns null for any type other than CustomRule, including derived types, because
            /// the type comparison is exact.
            /// </summary>
            public override global::System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule))) {
                    return new CustomRuleSerializer();
                }
                return null;
            }
            
            private global::System.Collections.Hashtable readMethods = null;
            
            private global::System.Collections.Hashtable writeMethods = null;
            
            private global::System.Collections.Hashtable typedSerializers = null;
        }
    }

    /// <summary>
    /// Adds events to BaseReader. Each override lets the base method build the object, passes it to
    /// subscribers, and only then returns it, so handlers see fully read objects.
    /// </summary>
    internal class CustomRuleReader : CustomRuleSerializer.BaseReader
    {
        private CustomRuleDeserializedHandler CustomRuleDeserializedHandlerDelegate;

        private ArgDeserializedHandler ArgDeserializedHandlerDelegate;

        protected override Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule Read3_CustomRule(bool isNullable, bool checkType)
        {
            // Nested Args have already raised their events during this base call, so a
            // CustomRuleDeserialized handler sees the finished tree.
            Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule result = base.Read3_CustomRule(isNullable, checkType);
            if ((this.CustomRuleDeserializedHandlerDelegate != null))
            {
                this.CustomRuleDeserializedHandlerDelegate(result);
            }
            return result;
        }

        protected override Zendelor.XClassify.CLIX.Config.CustomRules.Arg Read2_Arg(bool isNullable, bool checkType)
        {
            // Nested children also go through this override, so for an Arg with two children the
            // events fire for child 1, then child 2, then the parent.
            Zendelor.XClassify.CLIX.Config.CustomRules.Arg result = base.Read2_Arg(isNullable, checkType);
            if ((this.ArgDeserializedHandlerDelegate != null))
            {
                this.ArgDeserializedHandlerDelegate(result);
            }
            return result;
        }

        /// <summary>
        /// Casts the top-level result, which is null when the reader was not on an element.
        /// </summary>
        internal Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule Read()
        {
            return ((Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule)(this.Read4_CustomRule()));
        }

        /// <summary>
        /// Synchronized makes add and remove run one at a time per instance, so two concurrent
        /// subscriptions cannot overwrite each other's Combine result. Delegate.Remove yields null
        /// after the last handler leaves, and the Read overrides check for that null.
        /// </summary>
        public event CustomRuleDeserializedHandler CustomRuleDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.CustomRuleDeserializedHandlerDelegate = ((CustomRuleDeserializedHandler)(System.Delegate.Combine(this.CustomRuleDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.CustomRuleDeserializedHandlerDelegate = ((CustomRuleDeserializedHandler)(System.Delegate.Remove(this.CustomRuleDeserializedHandlerDelegate, value)));
            }
        }

        public event ArgDeserializedHandler ArgDeserialized {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.ArgDeserializedHandlerDelegate = ((ArgDeserializedHandler)(System.Delegate.Combine(this.ArgDeserializedHandlerDelegate, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.ArgDeserializedHandlerDelegate = ((ArgDeserializedHandler)(System.Delegate.Remove(this.ArgDeserializedHandlerDelegate, value)));
            }
        }
    }
    
    /// <summary>
    /// Typed front end to BaseWriter.Write4_CustomRule, so a null rule still produces an empty
    /// CustomRule element.
    /// </summary>
    internal class CustomRuleWriter : CustomRuleSerializer.BaseWriter
    {
        
        internal void Write(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule value)
        {
            this.Write4_CustomRule(value);
        }
    }
}

#pragma warning restore 1591
