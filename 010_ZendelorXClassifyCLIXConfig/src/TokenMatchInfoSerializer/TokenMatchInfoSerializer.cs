/*
 * Converts a TokenMatchInfo object tree to XML in one fixed schema namespace and back, on top of
 * the XmlSerializer framework. The serializer class sends Serialize and Deserialize to BaseWriter
 * and BaseReader, or to a reader and writer passed to its constructor, and XmlSerializerContract
 * lets XmlSerializer find the same pieces by type. Writing walks the tree from the top:
 * TokenMatchInfo holds Words and XTokens, Words holds WordTokens with BoundingBoxes, and XTokens
 * holds XTokens with Matches and MatchFragments, with one method per type. Reading mirrors that
 * descent with one method per type and relies on name strings that InitIDs adds to the reader's
 * name table before any element is read. An integer member is written only when its paired
 * Specified flag is set, and the reader sets that flag whenever it finds the element.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer
{
    using Zendelor.XClassify.CLIX.Config.TokenMatchInfo;

    /// <summary>
    /// Connects the writer and reader below to the base serializer; an instance built with no
    /// arguments uses whatever the base CreateReader and CreateWriter return.
    /// </summary>
    internal sealed class TokenMatchInfoSerializer : TokenMatchInfoSerializerBase
    {
        /// <summary>
        /// Optional reader supplied by a constructor; when it is null, CreateReader falls back to
        /// the base class.
        /// </summary>
        private TokenMatchInfoReader _reader;
        /// <summary>
        /// Optional writer, the counterpart of _reader, used by CreateWriter.
        /// </summary>
        private TokenMatchInfoWriter _writer;

        /// <summary>
        /// Leaves both fields null, so reading and writing both come from the base class;
        /// XmlSerializerContract uses this form.
        /// </summary>
        public TokenMatchInfoSerializer() { }

        /// <summary>
        /// Supplies only a reader; writing still goes through the base CreateWriter.
        /// </summary>
        public TokenMatchInfoSerializer(TokenMatchInfoReader reader)
        {
            _reader = reader;
        }

        /// <summary>
        /// Supplies only a writer; reading still goes through the base CreateReader.
        /// </summary>
        public TokenMatchInfoSerializer(TokenMatchInfoWriter writer)
        {
            _writer = writer;
        }

        /// <summary>
        /// Either argument may be null, and that direction then falls back to the base class.
        /// </summary>
        public TokenMatchInfoSerializer(TokenMatchInfoReader reader, TokenMatchInfoWriter writer)
        {
            _reader = reader;
            _writer = writer;
        }

        /// <summary>
        /// Prefers the injected reader. Deserialize later casts whatever this returns to
        /// BaseReader, so a reader of another type fails with an InvalidCastException there rather
        /// than here.
        /// </summary>
        protected override XmlSerializationReader CreateReader()
        {
            if (null != _reader)
                return _reader;
            return base.CreateReader();
        }
        /// <summary>
        /// Same choice as CreateReader, for writing; the result must be castable to BaseWriter or
        /// Serialize throws.
        /// </summary>
        protected override XmlSerializationWriter CreateWriter()
        {
            if (null != _writer)
                return _writer;
            return base.CreateWriter();
        }
        /// <summary>
        /// Accepts input only when the next content is a start tag named TokenMatchInfo in the
        /// schema namespace. IsStartElement moves past whitespace and comments first, so the reader
        /// position can change even when this returns false.
        /// </summary>
        public override Boolean CanDeserialize(XmlReader xmlReader)
        {
            return xmlReader.IsStartElement(@"TokenMatchInfo", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
        }
        /// <summary>
        /// Passes the whole object to the root write method; the writer is the one chosen by
        /// CreateWriter.
        /// </summary>
        protected override void Serialize(Object objectToSerialize, XmlSerializationWriter writer)
        {
            ((BaseWriter)writer).Write10_TokenMatchInfo(objectToSerialize);
        }

        /// <summary>
        /// Returns the root object, or null when the first content node is not an element (see
        /// Read10_TokenMatchInfo).
        /// </summary>
        protected override Object Deserialize(XmlSerializationReader reader)
        {
            return ((BaseReader)reader).Read10_TokenMatchInfo();
        }

        /// <summary>
        /// Writes each type of the tree with its own method; each takes the element name n, the
        /// namespace ns, the object, whether a null should produce a nil tag, and whether to add an
        /// xsi:type attribute.
        /// </summary>
        internal class BaseWriter : XmlSerializationWriter
        {
            /// <summary>
            /// Entry point. A null root becomes an empty TokenMatchInfo element, so the output
            /// always has a root element.
            /// </summary>
            protected internal void Write10_TokenMatchInfo(Object o)
            {
                WriteStartDocument();
                if (null == o)
                {
                    WriteEmptyTag(@"TokenMatchInfo", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                    return;
                }
                // Starts tracking objects in use, so the WriteStartElement(…, o, …) and
                // WriteEndElement(o) pairs below can detect an object that contains itself.
                TopLevelElement();
                // The root is passed with isNullable false and needType false: o is known to be
                // non-null here, and needType false turns on the exact-type check.
                Write9_TokenMatchInfo(@"TokenMatchInfo", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((TokenMatchInfo)o), false, false);
            }

            /// <summary>
            /// Writes Words before XTokens, and that order is what the output shows; the reader
            /// accepts the two in either order.
            /// </summary>
            void Write9_TokenMatchInfo(String n, String ns, TokenMatchInfo o, Boolean isNullable, Boolean needType)
            {
                // With isNullable false, as every caller in this writer passes, a null object
                // produces no element at all.
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                // Only an exact TokenMatchInfo passes; an instance of a derived class throws,
                // because no subtype mapping exists for it.
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(TokenMatchInfo))
                    {
                    }
                    else
                    {
                        // The exception reports the actual runtime type of o.
                        throw CreateUnknownTypeException(o);
                    }
                }

                // Opens the element for o; the WriteEndElement(o) call at the end closes it and
                // ends tracking of o.
                WriteStartElement(n, ns, o, false, null);
                // Every call to this method passes needType false, so no xsi:type is written for
                // TokenMatchInfo.
                if (needType) WriteXsiType(@"TokenMatchInfo", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                // A null Words member writes no Words element at all, because the child is called
                // with isNullable false.
                Write4_Words(@"Words", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((Words)o.@__Words), false, false);
                Write8_XTokens(@"XTokens", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((XTokens)o.@__XTokens), false, false);
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes the XTokens wrapper and one XToken child per collection entry, in index
            /// order.
            /// </summary>
            void Write8_XTokens(String n, String ns, XTokens o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(XTokens))
                    {
                    }
                    else
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                // From here the element is open; each path below reaches WriteEndElement.
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"XTokens", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                {
                    // A null collection still yields an empty XTokens element, since the start and
                    // end tags surround this block; reading that back creates an empty collection,
                    // so null becomes empty after a round trip.
                    XTokenCollection a = (XTokenCollection)((XTokens)o).@__XTokenCollection;
                    if (a != null)
                    {
                        // Indexes through ICollection.Count; a null entry writes nothing because
                        // Write7_XToken gets isNullable false.
                        for (int ia = 0; ia < ((ICollection)a).Count; ia++)
                        {
                            // The element name and the type name are both XToken, so needType
                            // stays false.
                            Write7_XToken(@"XToken", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((XToken)a[ia]), false, false);
                        }
                    }

                }

                WriteEndElement(o);
            }

            /// <summary>
            /// Writes XTokenId, then every Match, then Type; the two integers appear only when
            /// their Specified flags are set.
            /// </summary>
            void Write7_XToken(String n, String ns, XToken o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(XToken))
                    {
                    }
                    else
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"XToken", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                // Example: XTokenId 5 with the flag set writes an XTokenId element with text 5;
                // with the flag false the element is left out even for a non-zero value, and
                // reading back leaves the value at its default.
                if (((XToken)o).@__XTokenIdSpecified)
                {
                    // XmlConvert uses culture-invariant digits, so -12 is written as -12 whatever
                    // the current culture.
                    WriteElementStringRaw(@"XTokenId", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((XToken)o).@__XTokenId)));
                }
                {
                    // Each Match is written as its own element directly inside XToken, with no
                    // wrapper around the list.
                    MatchCollection a = (MatchCollection)((XToken)o).@__MatchCollection;
                    if (a != null)
                    {
                        for (int ia = 0; ia < ((ICollection)a).Count; ia++)
                        {
                            Write6_Match(@"Match", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((Match)a[ia]), false, false);
                        }
                    }

                }

                // Type follows the Match elements; the reader does not depend on this position.
                if (((XToken)o).@__TypeSpecified)
                {
                    WriteElementStringRaw(@"Type", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((XToken)o).@__Type)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes the MatchFragments first, then Page, Word and RowId.
            /// </summary>
            void Write6_Match(String n, String ns, Match o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(Match))
                    {
                    }
                    else
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Match", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                {
                    // A null fragment list writes no MatchFragment elements but the Match element
                    // is still complete.
                    MatchFragmentCollection a = (MatchFragmentCollection)((Match)o).@__MatchFragmentCollection;
                    if (a != null)
                    {
                        for (int ia = 0; ia < ((ICollection)a).Count; ia++)
                        {
                            // Fragments here use the element name MatchFragment, so no xsi:type is
                            // needed to tell them from boxes.
                            Write5_MatchFragment(@"MatchFragment", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((MatchFragment)a[ia]), false, false);
                        }
                    }

                }

                // Page and RowId are guarded by their Specified flags, while Word below has no
                // guard.
                if (((Match)o).@__PageSpecified)
                {
                    WriteElementStringRaw(@"Page", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((Match)o).@__Page)));
                }
                // Word goes through WriteElementString, which escapes text; the integer elements
                // use the raw variant because their digits need no escaping.
                WriteElementString(@"Word", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((System.String)((Match)o).@__Word));
                if (((Match)o).@__RowIdSpecified)
                {
                    WriteElementStringRaw(@"RowId", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((Match)o).@__RowId)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes the six integer box fields and then Text. These are the BoundingBox fields
            /// plus Text, in line with MatchFragment deriving from BoundingBox, as the cast in
            /// Write2_BoundingBox requires.
            /// </summary>
            void Write5_MatchFragment(String n, String ns, MatchFragment o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(MatchFragment))
                    {
                    }
                    else
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                // needType is true only when Write2_BoundingBox delegates here; the xsi:type
                // MatchFragment attribute lets the reader tell this subtype from a plain
                // BoundingBox.
                if (needType) WriteXsiType(@"MatchFragment", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                // Example: with Left 10 and Right 40 set and the rest unset, only Left and Right
                // are written, always in the order Page, Reco, Left, Right, Top, Bottom.
                if (((MatchFragment)o).@__PageSpecified)
                {
                    WriteElementStringRaw(@"Page", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((MatchFragment)o).@__Page)));
                }
                if (((MatchFragment)o).@__RecoSpecified)
                {
                    WriteElementStringRaw(@"Reco", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((MatchFragment)o).@__Reco)));
                }
                if (((MatchFragment)o).@__LeftSpecified)
                {
                    WriteElementStringRaw(@"Left", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((MatchFragment)o).@__Left)));
                }
                if (((MatchFragment)o).@__RightSpecified)
                {
                    WriteElementStringRaw(@"Right", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((MatchFragment)o).@__Right)));
                }
                if (((MatchFragment)o).@__TopSpecified)
                {
                    WriteElementStringRaw(@"Top", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((MatchFragment)o).@__Top)));
                }
                if (((MatchFragment)o).@__BottomSpecified)
                {
                    WriteElementStringRaw(@"Bottom", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((MatchFragment)o).@__Bottom)));
                }
                // Text is written last whether or not any box field was set.
                WriteElementString(@"Text", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((System.String)((MatchFragment)o).@__Text));
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes the Words wrapper; each WordToken goes out as an element named Word, not
            /// WordToken.
            /// </summary>
            void Write4_Words(String n, String ns, Words o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(Words))
                    {
                    }
                    else
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Words", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                {
                    // The name Word is used both for these items and for the text member inside a
                    // WordToken; the reader tells them apart by nesting depth.
                    WordTokenCollection a = (WordTokenCollection)((Words)o).@__WordCollection;
                    if (a != null)
                    {
                        for (int ia = 0; ia < ((ICollection)a).Count; ia++)
                        {
                            Write3_WordToken(@"Word", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((WordToken)a[ia]), false, false);
                        }
                    }

                }

                WriteEndElement(o);
            }

            /// <summary>
            /// Writes every BoundingBox, then Id, then the Word text.
            /// </summary>
            void Write3_WordToken(String n, String ns, WordToken o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (t == typeof(WordToken))
                    {
                    }
                    else
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"WordToken", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                {
                    BoundingBoxCollection a = (BoundingBoxCollection)((WordToken)o).@__BoundingBoxCollection;
                    if (a != null)
                    {
                        for (int ia = 0; ia < ((ICollection)a).Count; ia++)
                        {
                            // Entries that are MatchFragments are redirected inside
                            // Write2_BoundingBox, so this list can mix both types.
                            Write2_BoundingBox(@"BoundingBox", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((BoundingBox)a[ia]), false, false);
                        }
                    }

                }

                // Id is left out when IdSpecified is false, even if Id holds a value.
                if (((WordToken)o).@__IdSpecified)
                {
                    WriteElementStringRaw(@"Id", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((WordToken)o).@__Id)));
                }
                // The token's text comes after Id and after all boxes.
                WriteElementString(@"Word", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", ((System.String)((WordToken)o).@__Word));
                WriteEndElement(o);
            }

            /// <summary>
            /// The only writer that accepts a subtype: a plain BoundingBox is written here and a
            /// MatchFragment is redirected, while any other derived type throws.
            /// </summary>
            void Write2_BoundingBox(String n, String ns, BoundingBox o, Boolean isNullable, Boolean needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    // An exact BoundingBox falls through to the plain write below.
                    if (t == typeof(BoundingBox))
                    {
                    }
                    else if (t == typeof(MatchFragment))
                    {
                        // Delegates with needType true, so the element keeps the name BoundingBox
                        // but carries xsi:type MatchFragment and also gets the Text element.
                        Write5_MatchFragment(n, ns, (MatchFragment)o, isNullable, true);
                        return;
                    }
                    else
                    {
                        // Any other class derived from BoundingBox is rejected.
                        throw CreateUnknownTypeException(o);
                    }
                }

                // Every call from Write3_WordToken passes needType false, so a plain box gets no
                // xsi:type.
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"BoundingBox", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                // Same guarded order as in Write5_MatchFragment, without Text.
                if (((BoundingBox)o).@__PageSpecified)
                {
                    WriteElementStringRaw(@"Page", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((BoundingBox)o).@__Page)));
                }
                if (((BoundingBox)o).@__RecoSpecified)
                {
                    WriteElementStringRaw(@"Reco", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((BoundingBox)o).@__Reco)));
                }
                if (((BoundingBox)o).@__LeftSpecified)
                {
                    WriteElementStringRaw(@"Left", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((BoundingBox)o).@__Left)));
                }
                if (((BoundingBox)o).@__RightSpecified)
                {
                    WriteElementStringRaw(@"Right", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((BoundingBox)o).@__Right)));
                }
                if (((BoundingBox)o).@__TopSpecified)
                {
                    WriteElementStringRaw(@"Top", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((BoundingBox)o).@__Top)));
                }
                if (((BoundingBox)o).@__BottomSpecified)
                {
                    WriteElementStringRaw(@"Bottom", @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)((BoundingBox)o).@__Bottom)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Left empty; nothing in this writer depends on registered callbacks.
            /// </summary>
            protected override void InitCallbacks()
            {
            }
        }

        /// <summary>
        /// Rebuilds the object tree, one method per type; each starts on its element and leaves the
        /// reader after that element's end tag.
        /// </summary>
        internal class BaseReader : XmlSerializationReader
        {
            /// <summary>
            /// Name-table strings set by InitIDs; the read methods compare them with
            /// Reader.LocalName and NamespaceURI by reference, which works only because both come
            /// from the same name table.
            /// </summary>
            private string id1_TokenMatchInfo;
            /// <summary>
            /// The schema namespace, shared by every element of the format.
            /// </summary>
            private string id2_Item;
            private string id10_Page;
            private string id12_RowId;
            private string id17_Bottom;
            private string id14_Left;
            private string id3_Words;
            private string id9_MatchFragment;
            private string id8_Type;
            private string id21_Id;
            private string id18_Text;
            private string id7_Match;
            private string id4_XTokens;
            private string id19_WordToken;
            private string id16_Top;
            private string id11_Word;
            private string id13_Reco;
            private string id20_BoundingBox;
            private string id6_XTokenId;
            private string id15_Right;
            private string id5_XToken;

            /// <summary>
            /// Root entry. MoveToContent skips leading whitespace, comments and the XML
            /// declaration, then a TokenMatchInfo element in the schema namespace is required.
            /// </summary>
            protected internal Object Read10_TokenMatchInfo()
            {
                Object o = null;
                Reader.MoveToContent();
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (((object)Reader.LocalName == (object)id1_TokenMatchInfo) && ((object)Reader.NamespaceURI == (object)id2_Item))
                    {
                        // checkType true lets the root carry an xsi:type attribute, as long as it
                        // names TokenMatchInfo.
                        o = Read9_TokenMatchInfo(false, true);
                    }
                    else
                    {
                        // A root element with another name or namespace is rejected outright
                        // rather than skipped.
                        throw CreateUnknownNodeException();
                    }
                }
                else
                {
                    // When no element is found, for example at end of input, the node is reported
                    // to UnknownNode and null is returned.
                    UnknownNode(null, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:TokenMatchInfo");
                }
                return (System.Object)o;
            }

            /// <summary>
            /// Shared pattern of every read method: check xsi:type, create the object, report stray
            /// attributes, handle an empty element, then loop over children until the end tag.
            /// </summary>
            protected virtual TokenMatchInfo Read9_TokenMatchInfo(Boolean isNullable, Boolean checkType)
            {
                // xsi:type is read only when checkType is true, which every call for a child
                // element passes.
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                // Every caller passes isNullable false, so ReadNull is not consulted and an
                // xsi:nil attribute goes to UnknownNode like any other attribute.
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    // No xsi:type, or exactly TokenMatchInfo in the schema namespace, passes; any
                    // other declared type throws.
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id1_TokenMatchInfo && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                // isNull can only be true when isNullable was passed in.
                if (isNull) return null;
                TokenMatchInfo o;
                o = new TokenMatchInfo();
                // One flag per member: Words and XTokens are each accepted at most once.
                bool[] paramsRead = new bool[2];
                // Each attribute other than a namespace declaration is handed to UnknownNode with
                // the object under construction; none is stored.
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                // Returns from the attributes to the element so IsEmptyElement and
                // ReadStartElement see the element itself.
                Reader.MoveToElement();
                // A self-closing TokenMatchInfo yields an object whose members keep their
                // constructor defaults.
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();
                    return o;
                }
                // Consumes the start tag so the loop begins on the first child.
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations0 = 0;
                int readerCount0 = ReaderCount;
                // Stops at the matching end tag, or at None when the input ends.
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // Children may come in either order, so XTokens followed by Words reads
                        // both. A second Words element fails the flag check and goes to
                        // UnknownNode, so the first one wins.
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id3_Words && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__Words = Read4_Words(false, true);
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id4_XTokens && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__XTokens = Read8_XTokens(false, true);
                            paramsRead[1] = true;
                        }
                        else
                        {
                            // An unexpected element is passed to UnknownNode together with the
                            // list of expected names.
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Words, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:XTokens");
                        }
                    }
                    else
                    {
                        // Text or other non-element content between children also goes to
                        // UnknownNode.
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Words, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:XTokens");
                    }
                    // Skips whitespace before the next test.
                    Reader.MoveToContent();
                    // Passes the loop counter and reader position to the base class, which can use
                    // them to detect a loop that stops advancing.
                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                // Consumes the end tag, leaving the reader after the whole element for the caller.
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads the XTokens wrapper; the collection is created first, so even a self-closing
            /// wrapper returns a non-null, empty collection.
            /// </summary>
            protected virtual XTokens Read8_XTokens(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id4_XTokens && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                if (isNull) return null;
                XTokens o;
                o = new XTokens();
                {
                    if (((XTokens)o).@__XTokenCollection == null) ((XTokens)o).@__XTokenCollection = new XTokenCollection();
                }

                XTokenCollection a_0 = (XTokenCollection)((XTokens)o).@__XTokenCollection;
                // Single flag for a single member; that member is a list and is not guarded, so
                // every XToken child is added.
                bool[] paramsRead = new bool[1];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations1 = 0;
                int readerCount1 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // Each matching child appends one XToken in document order.
                        if ((object)Reader.LocalName == (object)id5_XToken && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            if (((object)a_0) == null) Reader.Skip(); else a_0.Add(Read7_XToken(false, true));
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:XToken");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:XToken");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// XTokenId and Type are read once each; Match elements may repeat and may be
            /// interleaved with them.
            /// </summary>
            protected virtual XToken Read7_XToken(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id5_XToken && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                if (isNull) return null;
                XToken o;
                o = new XToken();
                {
                    // Created before reading so Match children have a list to land in, also for a
                    // self-closing XToken.
                    if (((XToken)o).@__MatchCollection == null)
                    {
                        ((XToken)o).@__MatchCollection = new MatchCollection();
                    }
                }

                MatchCollection a_1 = (MatchCollection)((XToken)o).@__MatchCollection;
                // Slot 1 stays unused because Match, the second member, is a list and repeats
                // freely.
                bool[] paramsRead = new bool[3];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations2 = 0;
                int readerCount2 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id6_XTokenId && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((XToken)o).@__XTokenIdSpecified = true;
                            ((XToken)o).@__XTokenId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            // Setting XTokenIdSpecified with the value lets the writer emit it
                            // again. ToInt32 throws on text that is not a 32-bit integer, such as
                            // 3000000000 or 7a.
                            paramsRead[0] = true;
                        }
                        else if ((object)Reader.LocalName == (object)id7_Match && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            if (((object)a_1) == null)
                                Reader.Skip();
                            else
                            {
                                // Each Match is read with checkType true, so a Match child
                                // carrying another xsi:type throws.
                                a_1.Add(Read6_Match(false, true));
                            }
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id8_Type && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((XToken)o).@__TypeSpecified = true;
                            ((XToken)o).@__Type = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            // A second Type element is not read again; it goes to UnknownNode and
                            // the first value stays.
                            paramsRead[2] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:XTokenId, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Match, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Type");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:XTokenId, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Match, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Type");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations2, ref readerCount2);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads MatchFragment children, Page, Word and RowId in any order.
            /// </summary>
            protected virtual Match Read6_Match(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id7_Match && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                if (isNull) return null;
                Match o;
                o = new Match();
                {
                    if (((Match)o).@__MatchFragmentCollection == null)
                    {
                        ((Match)o).@__MatchFragmentCollection = new MatchFragmentCollection();
                    }
                }

                MatchFragmentCollection a_1 = (MatchFragmentCollection)((Match)o).@__MatchFragmentCollection;
                // Slot 0 belongs to the MatchFragment list and is never set.
                bool[] paramsRead = new bool[4];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    // A self-closing Match returns with an empty fragment list and no Page or
                    // RowId.
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations3 = 0;
                int readerCount3 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if ((object)Reader.LocalName == (object)id9_MatchFragment && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            if (((object)a_1) == null)
                                Reader.Skip();
                            else
                            {
                                // Read5_MatchFragment is called directly, so a fragment's xsi:type
                                // must be absent or MatchFragment.
                                a_1.Add(Read5_MatchFragment(false, true));
                            }
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id10_Page && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((Match)o).@__PageSpecified = true;
                            ((Match)o).@__Page = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id11_Word && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((Match)o).@__Word = Reader.ReadElementString();
                            // Word is stored as read, with no Specified flag; if the element is
                            // absent it keeps its default.
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)Reader.LocalName == (object)id12_RowId && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((Match)o).@__RowIdSpecified = true;
                            ((Match)o).@__RowId = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            // RowId is parsed like Page; an empty RowId element fails ToInt32.
                            paramsRead[3] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:MatchFragment, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Page, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Word, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:RowId");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:MatchFragment, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Page, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Word, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:RowId");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations3, ref readerCount3);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Seven single-occurrence members, guarded by flags 0 to 6 in the order the writer
            /// emits them, although any order is accepted.
            /// </summary>
            protected virtual MatchFragment Read5_MatchFragment(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id9_MatchFragment && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                if (isNull) return null;
                MatchFragment o;
                o = new MatchFragment();
                bool[] paramsRead = new bool[7];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations4 = 0;
                int readerCount4 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // Each box field present sets its Specified flag; those absent keep the
                        // flag false, so a partial box written back out contains only the fields
                        // that were read.
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id10_Page && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__PageSpecified = true;
                            ((MatchFragment)o).@__Page = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id13_Reco && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__RecoSpecified = true;
                            ((MatchFragment)o).@__Reco = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id14_Left && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__LeftSpecified = true;
                            ((MatchFragment)o).@__Left = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)Reader.LocalName == (object)id15_Right && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__RightSpecified = true;
                            ((MatchFragment)o).@__Right = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)Reader.LocalName == (object)id16_Top && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__TopSpecified = true;
                            ((MatchFragment)o).@__Top = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object)Reader.LocalName == (object)id17_Bottom && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__BottomSpecified = true;
                            ((MatchFragment)o).@__Bottom = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object)Reader.LocalName == (object)id18_Text && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((MatchFragment)o).@__Text = Reader.ReadElementString();
                            // Text has no Specified flag; it is simply assigned.
                            paramsRead[6] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Page, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Reco, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Left, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Right, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Top, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Bottom, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Text");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Page, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Reco, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Left, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Right, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Top, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Bottom, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Text");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations4, ref readerCount4);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads the Words wrapper; its Word children are whole WordTokens, not plain strings.
            /// </summary>
            protected virtual Words Read4_Words(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id3_Words && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                if (isNull) return null;
                Words o;
                o = new Words();
                {
                    if (((Words)o).@__WordCollection == null) ((Words)o).@__WordCollection = new WordTokenCollection();
                }

                WordTokenCollection a_0 = (WordTokenCollection)((Words)o).@__WordCollection;
                bool[] paramsRead = new bool[1];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations5 = 0;
                int readerCount5 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // At this level a Word element is a WordToken, parsed by Read3_WordToken.
                        if ((object)Reader.LocalName == (object)id11_Word && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            if (((object)a_0) == null) Reader.Skip();
                            else a_0.Add(Read3_WordToken(false, true));
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Word");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Word");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations5, ref readerCount5);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// BoundingBox children repeat freely, while Id and Word are read at most once.
            /// </summary>
            protected virtual WordToken Read3_WordToken(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id19_WordToken && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                if (isNull) return null;
                WordToken o;
                o = new WordToken();
                {
                    if (((WordToken)o).@__BoundingBoxCollection == null)
                    {
                        ((WordToken)o).@__BoundingBoxCollection = new BoundingBoxCollection();
                    }
                }

                BoundingBoxCollection a_1 = (BoundingBoxCollection)((WordToken)o).@__BoundingBoxCollection;
                // Slot 0 corresponds to the BoundingBox list and stays unused.
                bool[] paramsRead = new bool[3];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations6 = 0;
                int readerCount6 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if ((object)Reader.LocalName == (object)id20_BoundingBox && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            if (((object)a_1) == null)
                                Reader.Skip();
                            else
                            {
                                // Read2_BoundingBox may return a MatchFragment, which the list
                                // holds as a BoundingBox.
                                a_1.Add(Read2_BoundingBox(false, true));
                            }
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id21_Id && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((WordToken)o).@__IdSpecified = true;
                            ((WordToken)o).@__Id = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id11_Word && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((WordToken)o).@__Word = Reader.ReadElementString();
                            // Inside a WordToken the same name Word means the token's text, stored
                            // as a string.
                            paramsRead[2] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:BoundingBox, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Id, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Word");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:BoundingBox, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Id, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Word");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations6, ref readerCount6);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads a BoundingBox, or a MatchFragment when xsi:type says so; this is the reading
            /// side of the redirect in Write2_BoundingBox.
            /// </summary>
            protected virtual BoundingBox Read2_BoundingBox(Boolean isNullable, Boolean checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    // A plain box needs no xsi:type, or xsi:type BoundingBox in the schema
                    // namespace.
                    if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id20_BoundingBox && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                    }
                    else if (((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id9_MatchFragment && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item))
                    {
                        // The type is already checked, so checkType false avoids reading xsi:type
                        // again. The MatchFragment reader also accepts Text, which a plain
                        // BoundingBox would report as unknown.
                        return Read5_MatchFragment(isNullable, false);
                    }
                    else throw CreateUnknownTypeException((System.Xml.XmlQualifiedName)xsiType);
                }

                // Reached only for plain BoundingBox input; the MatchFragment branch has already
                // returned.
                if (isNull) return null;
                BoundingBox o;
                o = new BoundingBox();
                // Six single-occurrence box fields; Text is not among them.
                bool[] paramsRead = new bool[6];
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                Reader.MoveToElement();
                if (Reader.IsEmptyElement)
                {
                    // A self-closing BoundingBox has every Specified flag false.
                    Reader.Skip();
                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                int whileIterations7 = 0;
                int readerCount7 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id10_Page && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((BoundingBox)o).@__PageSpecified = true;
                            ((BoundingBox)o).@__Page = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id13_Reco && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((BoundingBox)o).@__RecoSpecified = true;
                            ((BoundingBox)o).@__Reco = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id14_Left && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((BoundingBox)o).@__LeftSpecified = true;
                            ((BoundingBox)o).@__Left = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)Reader.LocalName == (object)id15_Right && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((BoundingBox)o).@__RightSpecified = true;
                            ((BoundingBox)o).@__Right = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)Reader.LocalName == (object)id16_Top && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((BoundingBox)o).@__TopSpecified = true;
                            ((BoundingBox)o).@__Top = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object)Reader.LocalName == (object)id17_Bottom && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            ((BoundingBox)o).@__BottomSpecified = true;
                            ((BoundingBox)o).@__Bottom = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else
                        {
                            // A Text child of a plain BoundingBox ends up here.
                            UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Page, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Reco, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Left, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Right, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Top, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Bottom");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Page, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Reco, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Left, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Right, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Top, http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:Bottom");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations7, ref readerCount7);
                }
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Empty; no reference callbacks are needed for these types.
            /// </summary>
            protected override void InitCallbacks()
            {
            }

            /// <summary>
            /// Adds every element name and the namespace to the reader's name table before reading;
            /// the returned instances are what the reference comparisons rely on. For example,
            /// Reader.LocalName of a Page element returns the same string instance stored in
            /// id10_Page.
            /// </summary>
            protected override void InitIDs()
            {
                id1_TokenMatchInfo = Reader.NameTable.Add(@"TokenMatchInfo");
                id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd");
                id10_Page = Reader.NameTable.Add(@"Page");
                id12_RowId = Reader.NameTable.Add(@"RowId");
                id17_Bottom = Reader.NameTable.Add(@"Bottom");
                id14_Left = Reader.NameTable.Add(@"Left");
                id3_Words = Reader.NameTable.Add(@"Words");
                id9_MatchFragment = Reader.NameTable.Add(@"MatchFragment");
                id8_Type = Reader.NameTable.Add(@"Type");
                id21_Id = Reader.NameTable.Add(@"Id");
                id18_Text = Reader.NameTable.Add(@"Text");
                id7_Match = Reader.NameTable.Add(@"Match");
                id4_XTokens = Reader.NameTable.Add(@"XTokens");
                id19_WordToken = Reader.NameTable.Add(@"WordToken");
                id16_Top = Reader.NameTable.Add(@"Top");
                id11_Word = Reader.NameTable.Add(@"Word");
                id13_Reco = Reader.NameTable.Add(@"Reco");
                id20_BoundingBox = Reader.NameTable.Add(@"BoundingBox");
                id6_XTokenId = Reader.NameTable.Add(@"XTokenId");
                id15_Right = Reader.NameTable.Add(@"Right");
                id5_XToken = Reader.NameTable.Add(@"XToken");
            }
        }
        /// <summary>
        /// Lets XmlSerializer find this reader, writer and serializer by type; only TokenMatchInfo
        /// is registered.
        /// </summary>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation
        {
            /// <summary>
            /// Built lazily on first access of ReadMethods.
            /// </summary>
            private System.Collections.Hashtable readMethods = null;
            public override System.Collections.Hashtable ReadMethods
            {
                get
                {
                    // Fills a complete table in a local first and stores it only if the field is
                    // still null, so a caller never sees a half-filled table and the first stored
                    // table is kept.
                    if (readMethods == null)
                    {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // The same key appears in all three tables and ties the root read method,
                        // write method and serializer to TokenMatchInfo; the values name the entry
                        // methods of BaseReader and BaseWriter.
                        _tmp[@"Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo:http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:TokenMatchInfo:False:"] = @"Read10_TokenMatchInfo";
                        if (readMethods == null) readMethods = _tmp;
                    }
                    return readMethods;
                }
            }
            private System.Collections.Hashtable writeMethods = null;
            public override System.Collections.Hashtable WriteMethods
            {
                get
                {
                    if (writeMethods == null)
                    {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Pairs the key with Write10_TokenMatchInfo, the counterpart of the read
                        // entry.
                        _tmp[@"Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo:http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:TokenMatchInfo:False:"] = @"Write10_TokenMatchInfo";
                        if (writeMethods == null) writeMethods = _tmp;
                    }
                    return writeMethods;
                }
            }
            private System.Collections.Hashtable typedSerializers = null;
            public override System.Collections.Hashtable TypedSerializers
            {
                get
                {
                    if (typedSerializers == null)
                    {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Uses Add rather than the indexer; the table is new and holds one key, so
                        // it cannot collide.
                        _tmp.Add(@"Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo:http://schema.zendelor.de/xclassify/config/TokenMatchInfo.xsd:TokenMatchInfo:False:", new TokenMatchInfoSerializer());
                        if (typedSerializers == null) typedSerializers = _tmp;
                    }
                    return typedSerializers;
                }
            }
            /// <summary>
            /// Exact type match only; a class derived from TokenMatchInfo returns false.
            /// </summary>
            public override Boolean CanSerialize(System.Type type)
            {
                if (type == typeof(TokenMatchInfo)) return true;
                return false;
            }
            /// <summary>
            /// Returns a fresh serializer with no injected reader or writer on each call, or null
            /// for any other type.
            /// </summary>
            public override XmlSerializer GetSerializer(System.Type type)
            {
                if (type == typeof(TokenMatchInfo)) return new TokenMatchInfoSerializer();
                return null;
            }
            public override System.Xml.Serialization.XmlSerializationReader Reader
            {
                // Each access creates a new reader, so no parsing state is shared between uses.
                get { return new BaseReader(); }
            }
            public override System.Xml.Serialization.XmlSerializationWriter Writer
            {
                // Likewise a new writer per access, each with its own object-tracking state.
                get { return new BaseWriter(); }
            }
        }
    }
}
