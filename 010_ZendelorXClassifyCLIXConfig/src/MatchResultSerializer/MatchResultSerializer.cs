/*
 * Converts MatchResult objects to and from XML in the MatchResult.xsd namespace. A MatchResult
 * root holds Classifier and MatchItem children, and each Classifier holds its own MatchItem list.
 * Serialize and Deserialize cast the writer or reader from CreateWriter/CreateReader to
 * BaseWriter/BaseReader and enter through Write5_MatchResult or Read5_MatchResult, which then
 * recurse through the per-element Write and Read methods. Each optional scalar travels with a
 * paired Specified flag: the writer emits the element only when the flag is set, and the reader
 * sets the flag whenever it parses the element. XmlSerializerContract exposes the same serializer,
 * reader and writer for the MatchResult type, by lookup key or by exact type.
 */
using System;
using System.Xml.Serialization;
using System.Collections;
using System.Xml;

namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {
    /// <summary>
    /// Serializer for the MatchResult root element. It can take an injected reader and/or writer,
    /// and otherwise falls back to whatever the base class creates.
    /// </summary>
    internal sealed class MatchResultSerializer : MatchResultSerializerBase {
        /// <summary>
        /// Optional injected reader and writer, fixed at construction. A null field means
        /// CreateReader or CreateWriter defers to the base class instead.
        /// </summary>
        private MatchResultReader _reader;
        private MatchResultWriter _writer;

        /// <summary>
        /// Leaves both fields null, so reading and writing both use the base class's reader and
        /// writer. XmlSerializerContract creates instances this way.
        /// </summary>
        public MatchResultSerializer() {
        }

        /// <summary>
        /// Injects only a reader; writing still goes through the base class's writer.
        /// </summary>
        public MatchResultSerializer(MatchResultReader reader) {
            _reader = reader;
        }

        /// <summary>
        /// Injects only a writer; reading still goes through the base class's reader.
        /// </summary>
        public MatchResultSerializer(MatchResultWriter writer) {
            _writer = writer;
        }

        public MatchResultSerializer(MatchResultReader reader, MatchResultWriter writer) {
            _reader = reader;
            _writer = writer;
        }

        /// <summary>
        /// Returns the injected reader when one was given, otherwise the base class's. Whatever is
        /// returned must be usable as a BaseReader, because Deserialize casts it to that type.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if (_reader != null) return _reader;
            return base.CreateReader();
        }
        
        /// <summary>
        /// Returns the injected writer when one was given, otherwise the base class's. Serialize
        /// later casts the result to BaseWriter, so any other writer type makes that cast throw
        /// InvalidCastException.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if (_writer != null) return _writer;
            return base.CreateWriter();
        }
        
        /// <summary>
        /// Accepts input only when the reader is positioned on, or can move past whitespace and
        /// comments to, a start element named MatchResult in the schema namespace. A MatchResult
        /// element in no namespace or in another namespace returns false.
        /// </summary>
        public override Boolean CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement(@"MatchResult", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd");
        }
        
        /// <summary>
        /// Hands the object to the writer's single entry point. A writer that is not a BaseWriter
        /// fails the cast with InvalidCastException before anything is written.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((BaseWriter)writer).Write5_MatchResult(objectToSerialize);
        }
        
        /// <summary>
        /// Reads one MatchResult through the reader's entry point. The result is null when the
        /// reader is not on an element (see Read5_MatchResult).
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((BaseReader)reader).Read5_MatchResult();
        }
	
        /// <summary>
        /// Writes a MatchResult tree element by element. The child elements of each type are
        /// emitted in a fixed order, which BaseReader does not require when reading back.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            
            /// <summary>
            /// Entry point for a whole document. It always writes the document start first, so a
            /// null input still yields a well-formed document holding one empty MatchResult
            /// element.
            /// </summary>
            protected internal void Write5_MatchResult(object o) {
                WriteStartDocument();
                // A null root produces an empty tag rather than an xsi:nil element, so reading it
                // back yields a MatchResult with empty collections, not null.
                if (o == null) {
                    WriteEmptyTag(@"MatchResult", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd");
                    return;
                }
                // Marks the next element as the top-level one, so namespace declarations are
                // written on the MatchResult root and not repeated on each child.
                TopLevelElement();
                Write4_MatchResult(@"MatchResult", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", ((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)o), false, false);
            }
            
            /// <summary>
            /// Writes one MatchResult element. The output order is all Classifier elements, then
            /// all direct MatchItem elements, then ResultClassId when it is specified.
            /// </summary>
            void Write4_MatchResult(string n, string ns, global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult o, bool isNullable, bool needType) {
                // With isNullable false, as every caller here passes, a null object writes nothing
                // at all.
                if ((object)(o) == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                // When no xsi:type is requested, only the exact MatchResult type is allowed: a
                // subclass instance throws instead of being written as its base type.
                if (!needType) {
                    System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)) {
                        throw CreateUnknownTypeException(o);
                    }
                }
                
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"MatchResult", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd");
                // A null collection writes no elements; an empty one also writes none. The reader
                // cannot tell these two cases apart and produces an empty collection for both.
                global::Zendelor.XClassify.CLIX.Config.MatchResult.ClassifierCollection classifiers = ((global::Zendelor.XClassify.CLIX.Config.MatchResult.ClassifierCollection)o.@__ClassifierCollection);
                if (classifiers != null) {
                    // Items are written in index order, and each null item is silently skipped
                    // because isNullable is false. For example, a collection of [A, null, B]
                    // produces two Classifier elements.
                    for (int i = 0; i < ((System.Collections.ICollection)classifiers).Count; i++) {
                        Write3_Classifier(@"Classifier", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", classifiers[i], false, false);
                    }
                }
                global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection matchItems = ((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection)o.@__MatchItemCollection);
                if (matchItems != null) {
                    for (int i = 0; i < ((System.Collections.ICollection)matchItems).Count; i++) {
                        Write2_MatchItem(@"MatchItem", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", matchItems[i], false, false);
                    }
                }
                // ResultClassId is written only when its Specified flag is true. A value of 0 with
                // the flag false is omitted, while 0 with the flag true is written as "0".
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)o).@__ResultClassIdSpecified) {
                    WriteElementStringRaw(@"ResultClassId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)o).@__ResultClassId));
                }
                WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes one MatchItem element. Its six optional children are written in the fixed
            /// order EngineId, ClassId, Conf, DocId, CustomRuleId, WordSetId, each guarded by its
            /// own Specified flag.
            /// </summary>
            void Write2_MatchItem(string n, string ns, global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem o, bool isNullable, bool needType) {
                if ((object)(o) == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) {
                    System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)) {
                        throw CreateUnknownTypeException(o);
                    }
                }
                
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"MatchItem", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd");
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__EngineIdSpecified) {
                    WriteElementStringRaw(@"EngineId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__EngineId));
                }
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__ClassIdSpecified) {
                    WriteElementStringRaw(@"ClassId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__ClassId));
                }
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__ConfSpecified) {
                    // Conf is written as a double via XmlConvert, which uses invariant culture and
                    // XML notation. For example, 0.75 becomes "0.75" regardless of the machine's
                    // locale.
                    WriteElementStringRaw(@"Conf", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((System.Double)((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__Conf)));
                }
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__DocIdSpecified) {
                    WriteElementStringRaw(@"DocId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__DocId));
                }
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__CustomRuleIdSpecified) {
                    WriteElementStringRaw(@"CustomRuleId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__CustomRuleId));
                }
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__WordSetIdSpecified) {
                    WriteElementStringRaw(@"WordSetId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem)o).@__WordSetId));
                }
                WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes one Classifier element: the Id and Name attributes first, then its nested
            /// MatchItems, then Matches and ResultClassId.
            /// </summary>
            void Write3_Classifier(string n, string ns, global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier o, bool isNullable, bool needType) {
                if ((object)(o) == null) {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType) {
                    System.Type t = o.GetType();
                    if (t != typeof(global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)) {
                        throw CreateUnknownTypeException(o);
                    }
                }
                
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Classifier", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd");
                // Id is written as an unqualified attribute, and only when IdSpecified is set.
                // Name has no Specified flag and is passed through on every call.
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__IdSpecified) {
                    WriteAttribute(@"Id", @"", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__Id));
                }
                WriteAttribute(@"Name", @"", ((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__Name);
                // Nested MatchItems reuse Write2_MatchItem, so a MatchItem inside a Classifier is
                // written exactly like a top-level one.
                global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection matchItems = ((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection)o.@__MatchItemCollection);
                if (matchItems != null) {
                    for (int i = 0; i < ((System.Collections.ICollection)matchItems).Count; i++) {
                        Write2_MatchItem(@"MatchItem", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", matchItems[i], false, false);
                    }
                }
                // Matches and ResultClassId follow the MatchItems, each guarded by its own
                // Specified flag.
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__MatchesSpecified) {
                    WriteElementStringRaw(@"Matches", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__Matches));
                }
                if (((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__ResultClassIdSpecified) {
                    WriteElementStringRaw(@"ResultClassId", @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", System.Xml.XmlConvert.ToString(((global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier)o).@__ResultClassId));
                }
                WriteEndElement(o);
            }
            
            /// <summary>
            /// Registers no callbacks.
            /// </summary>
            protected override void InitCallbacks() {
            }
        }

        /// <summary>
        /// Parses a MatchResult tree from XML. Names are matched by reference equality against
        /// strings interned in InitIDs, so the reader's NameTable must be the same one those
        /// strings came from.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            /// <summary>
            /// Entry point. An element with the wrong name or namespace throws, while a non-element
            /// position such as end of input is passed to UnknownNode and the method returns null.
            /// </summary>
            protected internal object Read5_MatchResult() {
                object o = null;
                // Skips whitespace, comments and the XML declaration so that the first real node
                // is tested.
                Reader.MoveToContent();
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Casting to object forces reference comparison; this is correct only because
                    // XmlReader returns atomized names from the same NameTable that InitIDs
                    // filled.
                    if (((object) Reader.LocalName == (object)id1_MatchResult) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                        o = Read4_MatchResult(false, true);
                    }
                    else
                        throw CreateUnknownNodeException();
                }
                else {
                UnknownNode(null, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchResult");
                }
                return (object)o;
            }
            
            /// <summary>
            /// Builds one MatchResult. Classifier, MatchItem and ResultClassId children are
            /// accepted in any order and may interleave, which is looser than the order BaseWriter
            /// produces.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult Read4_MatchResult(bool isNullable, bool checkType) {
                // When checkType is true, any xsi:type on the element must name MatchResult in the
                // schema namespace, otherwise an exception is thrown; a missing xsi:type is
                // accepted.
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                // Callers pass isNullable false, so xsi:nil is never consulted and a MatchResult
                // object is always created.
                if (isNullable) isNull = ReadNull();
                if (checkType) {
                if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)id1_MatchResult) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    ;
                else
                    throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult o;
                o = new global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult();
                // Both collections are created before any child is read, so even an empty element
                // returns non-null, empty collections.
                if ((object)(o.@__ClassifierCollection) == null) o.@__ClassifierCollection = new global::Zendelor.XClassify.CLIX.Config.MatchResult.ClassifierCollection();
                global::Zendelor.XClassify.CLIX.Config.MatchResult.ClassifierCollection a5_ClassifierCollection = ((global::Zendelor.XClassify.CLIX.Config.MatchResult.ClassifierCollection)o.@__ClassifierCollection);
                if ((object)(o.@__MatchItemCollection) == null) o.@__MatchItemCollection = new global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection();
                global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection a6_MatchItemCollection = ((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection)o.@__MatchItemCollection);
                // Tracks which single-valued children have already been read. Only slot 2, for
                // ResultClassId, is used here, so a second ResultClassId element falls through to
                // UnknownNode instead of overwriting the first value.
                bool[] paramsRead = new bool[3];
                // MatchResult defines no attributes of its own: namespace declarations are ignored
                // and every other attribute goes to UnknownNode.
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                // Returns from the attribute walk to the element so that IsEmptyElement reports on
                // the element itself. For a self-closing MatchResult, Skip consumes it and the
                // bare object is returned.
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                // These counters let CheckReaderCount detect a loop pass in which the reader
                // position did not move, which would otherwise loop forever on malformed input.
                int whileIterations13 = 0;
                int readerCount13 = ReaderCount;
                // The loop ends at the parent's end tag, or at end of input (None) for a truncated
                // document; in the latter case the ReadEndElement after the loop will fail.
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // Each Classifier element is parsed recursively and appended, so document
                        // order is preserved in the collection.
                        if (((object) Reader.LocalName == (object)id3_Classifier) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            if (a5_ClassifierCollection == null) {
                                Reader.Skip();
                            }
                            else
                                a5_ClassifierCollection.Add(Read3_Classifier(false, true));
                            }
                        else {
                            if (((object) Reader.LocalName == (object)id4_MatchItem) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                if (a6_MatchItemCollection == null) {
                                    Reader.Skip();
                                }
                                else
                                    a6_MatchItemCollection.Add(Read2_MatchItem(false, true));
                                }
                            else {
                                // ResultClassId is parsed with XmlConvert.ToInt32, which throws on
                                // non-numeric text or on values beyond Int32. For example, "42"
                                // sets the value 42 and marks it specified.
                                if (!paramsRead[2] && ((object) Reader.LocalName == (object)id5_ResultClassId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                    o.@__ResultClassIdSpecified = true;
                                    o.@__ResultClassId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    paramsRead[2] = true;
                                }
                                else {
                                // Any other element, or any text or other non-element node in the
                                // next branch, is reported to UnknownNode with the list of names
                                // expected at this point.
                                UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:Classifier, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchItem, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:ResultClassId");
                                }
                                }
                            }
                        }
                    else {
                    UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:Classifier, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchItem, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:ResultClassId");
                    }
                    // Skipping to the next content node after each child keeps whitespace between
                    // elements from reaching UnknownNode.
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations13, ref readerCount13);
                    }
                // Consumes the closing MatchResult tag, leaving the reader positioned after this
                // element for the caller.
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Builds one MatchItem from six optional integer or double children, which may appear
            /// in any order. Each child sets its value and its Specified flag together, and a
            /// repeated child goes to UnknownNode.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem Read2_MatchItem(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType) {
                if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)id4_MatchItem) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    ;
                else
                    throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem o;
                o = new global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem();
                // One flag per child, indexed in the order EngineId, ClassId, Conf, DocId,
                // CustomRuleId, WordSetId.
                bool[] paramsRead = new bool[6];
                while (Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                // A self-closing MatchItem yields an object with every Specified flag false, which
                // BaseWriter writes back as an empty MatchItem element.
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations18 = 0;
                int readerCount18 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        // The first EngineId is taken. For example,
                        // <EngineId>3</EngineId><EngineId>4</EngineId> keeps 3, and the second
                        // element goes to UnknownNode.
                        if (!paramsRead[0] && ((object) Reader.LocalName == (object)id6_EngineId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            o.@__EngineIdSpecified = true;
                            o.@__EngineId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else {
                            if (!paramsRead[1] && ((object) Reader.LocalName == (object)id7_ClassId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                o.@__ClassIdSpecified = true;
                                o.@__ClassId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[1] = true;
                            }
                            else {
                                if (!paramsRead[2] && ((object) Reader.LocalName == (object)id8_Conf) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                    o.@__ConfSpecified = true;
                                    o.@__Conf = System.Xml.XmlConvert.ToDouble(Reader.ReadElementString());
                                    paramsRead[2] = true;
                                }
                                else {
                                    if (!paramsRead[3] && ((object) Reader.LocalName == (object)id9_DocId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                        o.@__DocIdSpecified = true;
                                        o.@__DocId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                        paramsRead[3] = true;
                                    }
                                    else {
                                        if (!paramsRead[4] && ((object) Reader.LocalName == (object)id10_CustomRuleId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                            o.@__CustomRuleIdSpecified = true;
                                            o.@__CustomRuleId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                            paramsRead[4] = true;
                                        }
                                        else {
                                            if (!paramsRead[5] && ((object) Reader.LocalName == (object)id11_WordSetId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                                o.@__WordSetIdSpecified = true;
                                                o.@__WordSetId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                                paramsRead[5] = true;
                                            }
                                            else {
                                            // Unmatched elements in MatchItem are handled by
                                            // UnknownNode rather than aborting the loop, so
                                            // parsing continues with the next sibling.
                                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:EngineId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:ClassId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:Conf, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:DocId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:CustomRuleId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:WordSetId");
                                            }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    else {
                    UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:EngineId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:ClassId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:Conf, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:DocId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:CustomRuleId, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:WordSetId");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations18, ref readerCount18);
                    }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Builds one Classifier: the Id and Name attributes first, then MatchItem, Matches and
            /// ResultClassId children in any order.
            /// </summary>
            protected virtual global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier Read3_Classifier(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType) {
                if (xsiType == null || ((object) ((System.Xml.XmlQualifiedName)xsiType).Name == (object)id3_Classifier) && ((object) ((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    ;
                else
                    throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }
                if (isNull) return null;
                global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier o;
                o = new global::Zendelor.XClassify.CLIX.Config.MatchResult.Classifier();
                // The nested MatchItem collection is created before any child is read, so a
                // Classifier with no MatchItem children still has an empty, non-null collection.
                if ((object)(o.@__MatchItemCollection) == null) o.@__MatchItemCollection = new global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection();
                global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection a15_MatchItemCollection = ((global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchItemCollection)o.@__MatchItemCollection);
                // Slots 0 and 1 guard the Id and Name attributes; slots 3 and 4 guard Matches and
                // ResultClassId. Slot 2 is never set.
                bool[] paramsRead = new bool[5];
                while (Reader.MoveToNextAttribute()) {
                    // Attributes are matched in no namespace (the empty string interned as
                    // id13_Item), so a prefixed Id attribute is treated as unknown.
                    if (!paramsRead[0] && ((object) Reader.LocalName == (object)id12_Id) && ((object) Reader.NamespaceURI == (object)id13_Item)) {
                        // Id is parsed with ToInt32, which throws on non-integer text; IdSpecified
                        // is set only after a successful parse.
                        o.@__Id = System.Xml.XmlConvert.ToInt32(Reader.Value);
                        o.@__IdSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && ((object) Reader.LocalName == (object)id14_Name) && ((object) Reader.NamespaceURI == (object)id13_Item)) {
                        // Name is stored as the raw attribute value, with no Specified flag. When
                        // the attribute is absent, the field keeps whatever the Classifier
                        // constructor gave it.
                        o.@__Name = Reader.Value;
                        paramsRead[1] = true;
                    }
                    else if (!IsXmlnsAttribute(Reader.Name)) {
                        UnknownNode(o, @":Id, :Name");
                        }
                    }
                // Moves back from the attributes to the element, so that IsEmptyElement and
                // ReadStartElement operate on the Classifier element itself.
                Reader.MoveToElement();
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations20 = 0;
                int readerCount20 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                        if (((object) Reader.LocalName == (object)id4_MatchItem) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                            if (a15_MatchItemCollection == null) {
                                Reader.Skip();
                            }
                            else
                                a15_MatchItemCollection.Add(Read2_MatchItem(false, true));
                            }
                        else {
                            // Matches and ResultClassId are each accepted once, parsed as Int32,
                            // and flagged as specified.
                            if (!paramsRead[3] && ((object) Reader.LocalName == (object)id15_Matches) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                o.@__MatchesSpecified = true;
                                o.@__Matches = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                paramsRead[3] = true;
                            }
                            else {
                                if (!paramsRead[4] && ((object) Reader.LocalName == (object)id5_ResultClassId) && ((object) Reader.NamespaceURI == (object)id2_Item)) {
                                    o.@__ResultClassIdSpecified = true;
                                    o.@__ResultClassId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                                    paramsRead[4] = true;
                                }
                                else {
                                UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchItem, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:Matches, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:ResultClassId");
                                }
                                }
                            }
                        }
                    else {
                    UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchItem, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:Matches, http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:ResultClassId");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations20, ref readerCount20);
                    }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Registers no callbacks.
            /// </summary>
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Interned names used for reference comparison; each is assigned in InitIDs from the
            /// reader's NameTable and is null until then.
            /// </summary>
            string id4_MatchItem;
            
            string id3_Classifier;
            
            string id13_Item;
            
            string id9_DocId;
            
            string id10_CustomRuleId;
            
            string id6_EngineId;
            
            string id14_Name;
            
            string id1_MatchResult;
            
            string id2_Item;
            
            string id15_Matches;
            
            string id7_ClassId;
            
            string id8_Conf;
            
            string id5_ResultClassId;
            
            string id11_WordSetId;
            
            string id12_Id;
            
            /// <summary>
            /// Interns every element name, attribute name and namespace that the Read methods
            /// compare against. The reference-equality tests in those methods succeed only after
            /// this has run on the same NameTable the reader uses.
            /// </summary>
            protected override void InitIDs() {
                id4_MatchItem = Reader.NameTable.Add(@"MatchItem");
                id3_Classifier = Reader.NameTable.Add(@"Classifier");
                // The empty string stands for "no namespace" when matching the unqualified Id and
                // Name attributes of Classifier.
                id13_Item = Reader.NameTable.Add(@"");
                id9_DocId = Reader.NameTable.Add(@"DocId");
                id10_CustomRuleId = Reader.NameTable.Add(@"CustomRuleId");
                id6_EngineId = Reader.NameTable.Add(@"EngineId");
                id14_Name = Reader.NameTable.Add(@"Name");
                id1_MatchResult = Reader.NameTable.Add(@"MatchResult");
                // The schema namespace that every element in this format must carry.
                id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd");
                id15_Matches = Reader.NameTable.Add(@"Matches");
                id7_ClassId = Reader.NameTable.Add(@"ClassId");
                id8_Conf = Reader.NameTable.Add(@"Conf");
                id5_ResultClassId = Reader.NameTable.Add(@"ResultClassId");
                id11_WordSetId = Reader.NameTable.Add(@"WordSetId");
                id12_Id = Reader.NameTable.Add(@"Id");
            }
        }

        /// <summary>
        /// Describes to XmlSerializer which types this code handles and how to reach its read and
        /// write methods and its serializer. Only MatchResult is supported.
        /// </summary>
        internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation {
            /// <summary>
            /// Each property read returns a fresh reader or writer, so instances are never shared
            /// between calls.
            /// </summary>
            public override global::System.Xml.Serialization.XmlSerializationReader Reader { get { return new BaseReader(); } }
            public override global::System.Xml.Serialization.XmlSerializationWriter Writer { get { return new BaseWriter(); } }
            
            /// <summary>
            /// Lazily built table mapping the MatchResult type key to the name of the reader entry
            /// method.
            /// </summary>
            System.Collections.Hashtable readMethods = null;
            public override System.Collections.Hashtable ReadMethods {
                get {
                    // The table is filled in a local and assigned only if the field is still null,
                    // so a caller never sees a half-filled table; concurrent first calls may each
                    // build their own copy.
                    if (readMethods == null) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult:http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchResult:False:"] = @"Read5_MatchResult";
                        if (readMethods == null) readMethods = _tmp;
                    }
                    return readMethods;
                }
            }
            
            /// <summary>
            /// Lazily built table mapping the same key to the name of the writer entry method,
            /// built in the same way as ReadMethods.
            /// </summary>
            System.Collections.Hashtable writeMethods = null;
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if (writeMethods == null) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult:http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchResult:False:"] = @"Write5_MatchResult";
                        if (writeMethods == null) writeMethods = _tmp;
                    }
                    return writeMethods;
                }
            }
            
            /// <summary>
            /// Lazily built table mapping the same key to a MatchResultSerializer instance.
            /// </summary>
            System.Collections.Hashtable typedSerializers = null;
            public override System.Collections.Hashtable TypedSerializers {
                get {
                    if (typedSerializers == null) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // The cached serializer uses the parameterless constructor, so it has no
                        // injected reader or writer and relies on the base class for both.
                        _tmp.Add(@"Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult:http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd:MatchResult:False:", new MatchResultSerializer());
                        
                        if (typedSerializers == null) typedSerializers = _tmp;
                    }
                    return typedSerializers;
                }
            }
            
            /// <summary>
            /// Only the exact MatchResult type is reported as supported; subclasses and the
            /// Classifier and MatchItem types return false.
            /// </summary>
            public override System.Boolean CanSerialize(System.Type type) {
                if (type == typeof(global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)) return true;
                return false;
            }
            
            /// <summary>
            /// Returns a new serializer for the exact MatchResult type and null for any other type,
            /// matching CanSerialize.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if (type == typeof(global::Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)) return new MatchResultSerializer();
                return null;
            }
            
        }
    }
}
