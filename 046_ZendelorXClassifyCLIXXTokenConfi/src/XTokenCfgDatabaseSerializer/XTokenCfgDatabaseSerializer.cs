/*
 * Turns an XTokenCfgDatabase object graph into XML and back, walking the tree XTokenCfgDatabase,
 * then Table, Column, MapColumn and repeated Geometry elements, each Geometry holding repeated
 * Range elements with an optional ROI Rectangle. Serialize and Deserialize hand off to BaseWriter
 * and BaseReader, whose numbered WriteN and ReadN methods call each other top-down, one method per
 * element type. Every element is matched by local name plus the schema namespace. The reader
 * compares names by reference against strings it interns in InitIDs. XmlSerializerContract tells
 * the XmlSerializer machinery that this serializer handles exactly the XTokenCfgDatabase type.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer
{
    using System.Xml.Serialization;


    /// <summary>
    /// Lets a caller inject its own reader or writer; either slot left null falls back to the base
    /// class's factory method.
    /// </summary>
    internal sealed class XTokenCfgDatabaseSerializer : XTokenCfgDatabaseSerializerBase
    {
        /// <summary>
        /// Stays null unless a constructor received a reader; CreateReader checks it on each call.
        /// </summary>
        private XTokenCfgDatabaseReader _reader;

        /// <summary>
        /// Stays null unless a constructor received a writer; CreateWriter checks it on each call.
        /// </summary>
        private XTokenCfgDatabaseWriter _writer;

        /// <summary>
        /// Leaves both slots null, so reading and writing use the base class's CreateReader and
        /// CreateWriter; the contract's GetSerializer and TypedSerializers build instances this
        /// way.
        /// </summary>
        public XTokenCfgDatabaseSerializer()
        {
        }

        /// <summary>
        /// Stores only a reader; writing still goes through the base class's CreateWriter.
        /// </summary>
        public XTokenCfgDatabaseSerializer(XTokenCfgDatabaseReader reader)
        {
            _reader = reader;
        }

        /// <summary>
        /// Stores only a writer; reading still goes through the base class's CreateReader.
        /// </summary>
        public XTokenCfgDatabaseSerializer(XTokenCfgDatabaseWriter writer)
        {
            _writer = writer;
        }

        /// <summary>
        /// Stores both; either argument may be null, which gives the base-class fallback for that
        /// direction only.
        /// </summary>
        public XTokenCfgDatabaseSerializer(XTokenCfgDatabaseReader reader, XTokenCfgDatabaseWriter writer)
        {
            _reader = reader;
            _writer = writer;
        }

        /// <summary>
        /// Deserialize later casts whatever this returns to BaseReader, so an injected
        /// XTokenCfgDatabaseReader must derive from BaseReader or the cast throws
        /// InvalidCastException.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader()
        {
            if (_reader != null) return _reader;
            return base.CreateReader();
        }

        /// <summary>
        /// Serialize casts the result to BaseWriter, so an injected XTokenCfgDatabaseWriter must
        /// derive from BaseWriter for writing to work.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter()
        {
            if (_writer != null) return _writer;
            return base.CreateWriter();
        }

        public override System.Boolean CanDeserialize(System.Xml.XmlReader xmlReader)
        {
            // IsStartElement first moves the reader to content, skipping whitespace, comments and
            // processing instructions. It is true only for a start tag named XTokenCfgDatabase in
            // the schema namespace, so a matching name in another namespace returns false.
            return xmlReader.IsStartElement(@"XTokenCfgDatabase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
        }

        /// <summary>
        /// Ignores any other object type here; Write8_XTokenCfgDatabase rejects anything whose
        /// exact runtime type is not XTokenCfgDatabase.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer)
        {
            ((BaseWriter)writer).Write9_XTokenCfgDatabase(objectToSerialize);
        }

        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader)
        {
            // Returns null when the input holds no element at all, because Read9_XTokenCfgDatabase
            // leaves its result unset in that case.
            return ((BaseReader)reader).Read9_XTokenCfgDatabase();
        }

        /// <summary>
        /// Emits elements in a fixed schema order; the order matters only for other readers, since
        /// BaseReader accepts the children in any order.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter
        {

            /// <summary>
            /// Entry point for one whole document: it opens the document, then writes either an
            /// empty root or the full tree.
            /// </summary>
            protected internal void Write9_XTokenCfgDatabase(object o)
            {
               this.WriteStartDocument();
                // A null root still produces a well-formed document with one empty
                // XTokenCfgDatabase element in the schema namespace, not an xsi:nil marker.
                if (o == null)
                {
                    this.WriteEmptyTag(@"XTokenCfgDatabase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                    return;
                }
                // Marks the next element as the top-level one, so the namespace declarations the
                // writer needs are emitted on the root.
                this.TopLevelElement();
                // Passes isNullable false and needType false, so the root never carries xsi:nil or
                // xsi:type and its exact runtime type is checked.
                Write8_XTokenCfgDatabase(@"XTokenCfgDatabase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase)o), false, false);
            }

            /// <summary>
            /// Writes the root and its children in the order Table, Column, MapColumn, then every
            /// Geometry. Table goes through WriteElementString, which writes nothing for a null
            /// string, so a null Table simply drops out.
            /// </summary>
            private void Write8_XTokenCfgDatabase(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase o, bool isNullable, bool needType)
            {
                // With isNullable false, as every caller in this file passes it, a null object
                // writes nothing at all.
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                System.Type t = null;
                // When no xsi:type is requested, the object must be exactly XTokenCfgDatabase; a
                // subclass instance throws here rather than being written as the base type.
                if (!needType)
                {
                    t = o.GetType();
                    if (!(t == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase)))
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                // Opens the element; the last two arguments ask for no extra namespace
                // declarations.
                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"XTokenCfgDatabase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                {
                    WriteElementString(@"Table", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((System.String)o.@__Table));
                }
                {
                    // A null Column is omitted entirely because isNullable is false.
                    Write3_Column(@"Column", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column)o.@__Column), false, false);
                }
                {
                    // A null MapColumn is likewise omitted, leaving only the other children.
                    Write4_MapColumn(@"MapColumn", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn)o.@__MapColumn), false, false);
                }
                {
                    // A null collection writes no Geometry elements, and so does an empty one;
                    // both read back as an empty collection, since the reader always creates one.
                    Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.GeometryCollection a = ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.GeometryCollection)o.@__GeometryCollection);
                    if (a != null)
                    {
                        for (int ia = 0; ia < a.Count; ia++)
                        {
                            // Each item is written as its own Geometry element, keeping the list
                            // order; a null item inside the list is skipped by Write7_Geometry.
                            Write7_Geometry(@"Geometry", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry)a[ia]), false, false);
                        }
                    }
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes one Geometry element containing one Range element per collection entry, with
            /// the same null and exact-type rules as the root.
            /// </summary>
            private void Write7_Geometry(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry o, bool isNullable, bool needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                System.Type t = null;
                if (!needType)
                {
                    t = o.GetType();
                    if (!(t == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry)))
                    {
                        throw CreateUnknownTypeException(o);

                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Geometry", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                {
                    // As with the Geometry list, a null RangeCollection and an empty one both give
                    // a Geometry with no Range children.
                    Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.RangeCollection a = ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.RangeCollection)o.@__RangeCollection);
                    if (a != null)
                    {
                        for (int ia = 0; ia < a.Count; ia++)
                        {
                            Write6_Range(@"Range", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range)a[ia]), false, false);
                        }
                    }
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Writes StartPage and PageCount only when their Specified flags are true, then ROI if
            /// it is not null. For example, StartPage 3 with PageCountSpecified false and ROI null
            /// gives a Range holding only StartPage with the text 3.
            /// </summary>
            private void Write6_Range(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range o, bool isNullable, bool needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (!(t == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range)))
                    {
                        throw CreateUnknownTypeException(o);

                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Range", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                // The integer is written with XmlConvert, so it is culture-invariant: 1200 becomes
                // 1200 with no grouping separator.
                if (((bool)o.@__StartPageSpecified))
                {
                    WriteElementStringRaw(@"StartPage", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((int)o.@__StartPage)));
                }
                if (((bool)o.@__PageCountSpecified))
                {
                    WriteElementStringRaw(@"PageCount", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((int)o.@__PageCount)));
                }
                {
                    // The Rectangle is written under the element name ROI, not Rectangle, so the
                    // element name and the type name differ here.
                    Write5_Rectangle(@"ROI", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle)o.@__ROI), false, false);
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Each of the four coordinates is written only when its Specified flag is set. A
            /// Rectangle with only Left and Width specified as 10 and 50 produces just Left and
            /// Width children, and the reader then leaves TopSpecified and HeightSpecified unset.
            /// </summary>
            private void Write5_Rectangle(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle o, bool isNullable, bool needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (!(t == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle)))
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Rectangle", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                // Negative values are allowed by this code; XmlConvert writes them with a leading
                // minus sign, such as -5.
                if (((bool)o.@__LeftSpecified))
                {
                    WriteElementStringRaw(@"Left", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((int)o.@__Left)));
                }
                if (((bool)o.@__TopSpecified))
                {
                    WriteElementStringRaw(@"Top", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((int)o.@__Top)));
                }
                if (((bool)o.@__WidthSpecified))
                {
                    WriteElementStringRaw(@"Width", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((int)o.@__Width)));
                }
                if (((bool)o.@__HeightSpecified))
                {
                    WriteElementStringRaw(@"Height", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((int)o.@__Height)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Name and Value are strings and vanish when null; IgnoreCase is a bool guarded by its
            /// Specified flag, since a bool cannot be null.
            /// </summary>
            private void Write4_MapColumn(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn o, bool isNullable, bool needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (!(t == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn)))
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"MapColumn", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                {
                    WriteElementString(@"Name", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((System.String)o.@__Name));
                }
                if (((bool)o.@__IgnoreCaseSpecified))
                {
                    // XmlConvert writes the bool in lower case, as true or false, which
                    // XmlConvert.ToBoolean on the reading side accepts.
                    WriteElementStringRaw(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((bool)o.@__IgnoreCase)));
                }
                {
                    WriteElementString(@"Value", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((System.String)o.@__Value));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Column writes Name, IgnoreCase, IgnoreChars, IgnoreBlanks, StartAtWord, StopAtWord
            /// and Quality in that order; only the two string members go out unconditionally, and
            /// null strings still drop out.
            /// </summary>
            private void Write3_Column(string n, string ns, Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column o, bool isNullable, bool needType)
            {
                if ((object)o == null)
                {
                    if (isNullable) WriteNullTagLiteral(n, ns);
                    return;
                }
                if (!needType)
                {
                    System.Type t = o.GetType();
                    if (!(t == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column)))
                    {
                        throw CreateUnknownTypeException(o);
                    }
                }

                WriteStartElement(n, ns, o, false, null);
                if (needType) WriteXsiType(@"Column", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                {
                    WriteElementString(@"Name", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((System.String)o.@__Name));
                }
                if (((bool)o.@__IgnoreCaseSpecified))
                {
                    WriteElementStringRaw(@"IgnoreCase", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((bool)o.@__IgnoreCase)));
                }
                {
                    WriteElementString(@"IgnoreChars", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", ((System.String)o.@__IgnoreChars));
                }
                if (((bool)o.@__IgnoreBlanksSpecified))
                {
                    WriteElementStringRaw(@"IgnoreBlanks", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((bool)o.@__IgnoreBlanks)));
                }
                if (((bool)o.@__StartAtWordSpecified))
                {
                    WriteElementStringRaw(@"StartAtWord", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((bool)o.@__StartAtWord)));
                }
                if (((bool)o.@__StopAtWordSpecified))
                {
                    WriteElementStringRaw(@"StopAtWord", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", System.Xml.XmlConvert.ToString(((bool)o.@__StopAtWord)));
                }
                // Quality is an enum, so it is turned into its member name by Write1_Quality
                // rather than by XmlConvert.
                if (((bool)o.@__QualitySpecified))
                {
                    WriteElementString(@"Quality", @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", Write1_Quality(((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality)o.@__Quality)));
                }
                WriteEndElement(o);
            }

            /// <summary>
            /// Maps each of the four Quality members to its exact name; the text must match
            /// Read1_Quality's cases for a round trip to succeed.
            /// </summary>
            private string Write1_Quality(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality v)
            {
                string s = null;
                switch (v)
                {
                    case Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Accurate:
                        s = @"Accurate";
                        break;
                    case Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Reasonable:
                        s = @"Reasonable";
                        break;
                    case Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Generous:
                        s = @"Generous";
                        break;
                    case Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Careless:
                        s = @"Careless";
                        break;
                    // Any value outside the four named members, for example a cast value of 99,
                    // throws an exception carrying the number 99 as invariant-culture text, so
                    // nothing partial is written for that member.
                    default:
                        throw CreateInvalidEnumValueException(((long)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality");
                }
                return s;
            }

            /// <summary>
            /// Registers no callbacks; every type is handled by the direct WriteN methods above.
            /// </summary>
            protected override void InitCallbacks()
            {
            }
        }

        /// <summary>
        /// Builds the object tree by walking the reader forward once. Unexpected attributes and
        /// elements go through UnknownNode, so they are reported and passed over instead of failing
        /// the read.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader
        {
            /// <summary>
            /// Each idN field holds the interned copy of one element name. The readers compare
            /// LocalName and NamespaceURI against these by reference, which only works because
            /// InitIDs added the strings to the same name table the XmlReader uses. id2_Item holds
            /// the schema namespace string rather than an element name.
            /// </summary>
            private string id11_Rectangle;

            private string id7_Range;

            private string id21_StartAtWord;

            private string id15_Height;

            private string id23_Quality;

            private string id12_Left;

            private string id19_IgnoreChars;

            private string id14_Width;

            private string id9_PageCount;

            private string id20_IgnoreBlanks;

            private string id17_IgnoreCase;

            private string id18_Value;

            private string id8_StartPage;

            private string id22_StopAtWord;

            private string id4_Column;

            private string id1_XTokenCfgDatabase;

            private string id16_Name;

            private string id5_MapColumn;

            private string id10_ROI;

            private string id2_Item;

            private string id3_Table;

            private string id13_Top;

            private string id6_Geometry;

            /// <summary>
            /// Entry point for a whole document. It returns the built XTokenCfgDatabase, returns
            /// null when there is no element to read, and throws when the first element is
            /// something else.
            /// </summary>
            protected internal object Read9_XTokenCfgDatabase()
            {
                object o = null;
                // Skips the XML declaration, whitespace and comments so the check below sees the
                // first real node.
                Reader.MoveToContent();
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Both reference comparisons must hit: the right local name in a foreign
                    // namespace still counts as an unknown node.
                    if (((object)Reader.LocalName == (object)id1_XTokenCfgDatabase && (object)Reader.NamespaceURI == (object)id2_Item))
                    {
                        // Passes checkType true, so a root carrying an xsi:type other than
                        // XTokenCfgDatabase in the schema namespace is rejected.
                        o = (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase)Read8_XTokenCfgDatabase(false, true);
                    }
                    else
                    {
                        // A different root element throws instead of being skipped, so an
                        // unrelated document is never read as an empty configuration.
                        throw CreateUnknownNodeException();
                    }
                }
                else
                {
                    // Reached when the content is not an element, such as an empty stream; the
                    // node is reported with the expected qualified name and o stays null.
                    UnknownNode(null, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:XTokenCfgDatabase");
                }
                return (object)o;
            }

            /// <summary>
            /// Reads the root element's children into a new object. Table, Column and MapColumn are
            /// each taken once, in any order, while Geometry may repeat.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase Read8_XTokenCfgDatabase(bool isNullable, bool checkType)
            {
                // Only when checkType is set is xsi:type read; a missing xsi:type is accepted,
                // only a different one throws.
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                // The top-level call passes isNullable false, so xsi:nil is not examined and a nil
                // root still yields an object.
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (!(xsiType == null))
                    {
                        if ((object)xsiType.Name != (object)id1_XTokenCfgDatabase || (object)xsiType.Namespace != (object)id2_Item)
                            throw CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) return null;
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase o;
                o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase();
                // Guarantees the Geometry list exists even when the document has no Geometry
                // elements, so callers see an empty collection rather than null.
                if ((object)(o.@__GeometryCollection) == null) o.@__GeometryCollection = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.GeometryCollection();
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.GeometryCollection a_5 = (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.GeometryCollection)o.@__GeometryCollection;

                // One flag each for Table, Column and MapColumn, in that order; Geometry has none
                // because it may occur many times.
                bool[] paramsRead = new bool[4];


                // Attribute pass: namespace declarations are allowed, and any other attribute on
                // this element goes to UnknownNode.
                while (Reader.MoveToNextAttribute())
                {
                    if (!IsXmlnsAttribute(Reader.Name))
                    {
                        UnknownNode(o);
                    }
                }
                // Returns from the attributes to the element itself so the emptiness check and
                // ReadStartElement act on the element.
                Reader.MoveToElement();
                // A self-closing root has no children and no end tag to consume, so Skip moves
                // past it and the defaults stand.
                if (Reader.IsEmptyElement)
                {
                    Reader.Skip();

                    return o;
                }
                // Consumes the start tag; the loop below then runs until the matching end tag, or
                // until input ends.
                Reader.ReadStartElement();
                Reader.MoveToContent();

                int whileIterations5 = 0;
                int readerCount5 = ReaderCount;
                // Stops at the parent's end tag or at end of input, so truncated XML leaves the
                // loop instead of spinning.
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // The flag check makes only the first Table count; a second Table element
                        // fails this test and ends up in UnknownNode's branch.
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id3_Table && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__Table = Reader.ReadElementString();

                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id4_Column && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            // checkType is true, so the child's xsi:type is honoured and checked
                            // inside Read3_Column.
                            o.@__Column = (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column)Read3_Column(false, true);

                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id5_MapColumn && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__MapColumn = (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn)Read4_MapColumn(false, true);

                            paramsRead[2] = true;
                        }
                        else if ((object)Reader.LocalName == (object)id6_Geometry && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            // Each Geometry element is read fully and appended in document order;
                            // the list was created above, so items are not dropped.
                            if ((object)(a_5) == null) Reader.Skip(); else a_5.Add((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry)Read7_Geometry(false, true));


                        }
                        else
                        {
                            // Reached by an element that is unknown or that repeats a
                            // single-valued child; the string lists the expected qualified names
                            // for the report.
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Table, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Column, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:MapColumn, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Geometry");
                        }
                    }
                    else
                    {
                        // Text, CDATA and other non-element content between children is reported
                        // and skipped here.
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Table, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Column, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:MapColumn, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Geometry");
                    }
                    // Moves past whitespace and comments so the loop condition sees the next
                    // element or the end tag.
                    Reader.MoveToContent();
                    // Lets the library detect a loop pass in which the reader did not advance,
                    // which would otherwise repeat forever.
                    CheckReaderCount(ref whileIterations5, ref readerCount5);
                }

                // Consumes the closing tag so the caller continues after this element.
                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads one Geometry element: only Range children are expected, any number of them,
            /// and anything else is reported and skipped.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry Read7_Geometry(bool isNullable, bool checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (!(xsiType == null))
                    {
                        if ((object)xsiType.Name != (object)id6_Geometry || (object)xsiType.Namespace != (object)id2_Item)
                            throw CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) return null;
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry o;
                o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry();
                // The Range list is created when the constructor left it null, so a Geometry with
                // no Range children reads back with an empty list.
                if ((object)(o.@__RangeCollection) == null) o.@__RangeCollection = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.RangeCollection();
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.RangeCollection a_5 = (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.RangeCollection)o.@__RangeCollection;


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
                // Same termination rule as the root loop: end tag or end of input.
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if ((object)Reader.LocalName == (object)id7_Range && (object)Reader.NamespaceURI == (object)id2_Item)
                        {
                            // Ranges are appended in document order, so a Geometry with three
                            // Range children yields a three-item list in the same order.
                            if ((object)(a_5) == null) Reader.Skip(); else a_5.Add((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range)Read6_Range(false, true));
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Range");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Range");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations6, ref readerCount6);
                }

                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads StartPage, PageCount and ROI, each at most once and in any order. Each present
            /// integer element also sets its Specified flag, so the writer will emit it again on
            /// the next save.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range Read6_Range(bool isNullable, bool checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (!(xsiType == null))
                    {
                        if ((object)xsiType.Name != (object)id7_Range || (object)xsiType.Namespace != (object)id2_Item)
                            throw CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) return null;
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range o;
                o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range();
                // Flags for StartPage, PageCount and ROI, in that order.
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

                int whileIterations7 = 0;
                int readerCount7 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id8_StartPage && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            // The flag is set before the value is parsed, so if parsing throws the
                            // object is left half-filled, but the exception ends the whole read
                            // anyway.
                            o.@__StartPageSpecified = true;
                            // XmlConvert.ToInt32 accepts surrounding whitespace but throws
                            // FormatException on text like abc and OverflowException on values
                            // past Int32 range such as 3000000000.
                            o.@__StartPage = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id9_PageCount && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__PageCountSpecified = true;
                            o.@__PageCount = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id10_ROI && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            // The ROI child is read as a Rectangle; since the loop checks
                            // paramsRead[2], a second ROI is reported and skipped rather than
                            // replacing the first.
                            o.@__ROI = (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle)Read5_Rectangle(false, true);

                            paramsRead[2] = true;
                        }
                        else
                        {
                            // Lists the three names this element accepts for the unknown-node
                            // report.
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:PageCount, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:ROI");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:PageCount, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:ROI");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations7, ref readerCount7);
                }

                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads Left, Top, Width and Height, each once in any order. For example, Left 10
            /// followed by a second Left 20 keeps 10 and reports the second as unknown.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle Read5_Rectangle(bool isNullable, bool checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (!(xsiType == null))
                    {
                        if ((object)xsiType.Name != (object)id11_Rectangle || (object)xsiType.Namespace != (object)id2_Item)
                            throw CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) return null;
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle o;
                o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle();
                // Flags for Left, Top, Width and Height, in that order.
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
                    Reader.Skip();

                    return o;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();

                int whileIterations8 = 0;
                int readerCount8 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // Each coordinate follows the same pattern: the first occurrence sets its
                        // Specified flag and parses the text as an invariant integer.
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id12_Left && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__LeftSpecified = true;
                            // No range check is made here, so negative or zero sizes are stored as
                            // read.
                            o.@__Left = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id13_Top && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__TopSpecified = true;
                            o.@__Top = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id14_Width && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__WidthSpecified = true;
                            o.@__Width = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)Reader.LocalName == (object)id15_Height && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__HeightSpecified = true;
                            o.@__Height = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

                            paramsRead[3] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Left, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Top, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Width, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Height");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Left, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Top, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Width, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Height");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations8, ref readerCount8);
                }

                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads Name, IgnoreCase and Value once each, in any order; a missing Name or Value
            /// leaves whatever the MapColumn constructor set.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn Read4_MapColumn(bool isNullable, bool checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (!(xsiType == null))
                    {
                        if ((object)xsiType.Name != (object)id5_MapColumn || (object)xsiType.Namespace != (object)id2_Item)
                            throw CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) return null;
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn o;
                o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn();
                // Flags for Name, IgnoreCase and Value, in that order.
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

                int whileIterations9 = 0;
                int readerCount9 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id16_Name && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            // ReadElementString returns the element's text; an empty element gives
                            // an empty string, not null.
                            o.@__Name = Reader.ReadElementString();

                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id17_IgnoreCase && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__IgnoreCaseSpecified = true;
                            // XmlConvert.ToBoolean accepts true, false, 1 and 0 with surrounding
                            // whitespace; other text such as yes throws FormatException.
                            o.@__IgnoreCase = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());

                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id18_Value && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__Value = Reader.ReadElementString();

                            paramsRead[2] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Value");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Value");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations9, ref readerCount9);
                }

                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Reads the seven Column settings once each, in any order. Each of the five non-string
            /// settings also marks its Specified flag so it survives a later save.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column Read3_Column(bool isNullable, bool checkType)
            {
                System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
                bool isNull = false;
                if (isNullable) isNull = ReadNull();
                if (checkType)
                {
                    if (!(xsiType == null))
                    {
                        if ((object)xsiType.Name != (object)id4_Column || (object)xsiType.Namespace != (object)id2_Item)
                            throw CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) return null;
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column o;
                o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column();
                // Flags for Name, IgnoreCase, IgnoreChars, IgnoreBlanks, StartAtWord, StopAtWord
                // and Quality, in that order.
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

                int whileIterations10 = 0;
                int readerCount10 = ReaderCount;
                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None)
                {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        if (!paramsRead[0] && ((object)Reader.LocalName == (object)id16_Name && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            // Name and IgnoreChars are plain strings and have no Specified flag;
                            // an absent element leaves the constructor's value.
                            o.@__Name = Reader.ReadElementString();

                            paramsRead[0] = true;
                        }
                        else if (!paramsRead[1] && ((object)Reader.LocalName == (object)id17_IgnoreCase && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__IgnoreCaseSpecified = true;
                            o.@__IgnoreCase = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());

                            paramsRead[1] = true;
                        }
                        else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id19_IgnoreChars && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__IgnoreChars = Reader.ReadElementString();

                            paramsRead[2] = true;
                        }
                        else if (!paramsRead[3] && ((object)Reader.LocalName == (object)id20_IgnoreBlanks && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__IgnoreBlanksSpecified = true;
                            o.@__IgnoreBlanks = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());

                            paramsRead[3] = true;
                        }
                        else if (!paramsRead[4] && ((object)Reader.LocalName == (object)id21_StartAtWord && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__StartAtWordSpecified = true;
                            o.@__StartAtWord = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());

                            paramsRead[4] = true;
                        }
                        else if (!paramsRead[5] && ((object)Reader.LocalName == (object)id22_StopAtWord && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__StopAtWordSpecified = true;
                            o.@__StopAtWord = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());

                            paramsRead[5] = true;
                        }
                        else if (!paramsRead[6] && ((object)Reader.LocalName == (object)id23_Quality && (object)Reader.NamespaceURI == (object)id2_Item))
                        {
                            o.@__QualitySpecified = true;
                            // The Quality text is matched by Read1_Quality, which throws on an
                            // unknown name, so one bad Quality value fails the whole document.
                            o.@__Quality = Read1_Quality(Reader.ReadElementString());

                            paramsRead[6] = true;
                        }
                        else
                        {
                            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreChars, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreBlanks, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:StartAtWord, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:StopAtWord, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Quality");
                        }
                    }
                    else
                    {
                        UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Name, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreCase, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreChars, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:IgnoreBlanks, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:StartAtWord, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:StopAtWord, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:Quality");
                    }
                    Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations10, ref readerCount10);
                }

                ReadEndElement();
                return o;
            }

            /// <summary>
            /// Matches the text exactly and case-sensitively, so accurate in lower case, or
            /// Accurate with a trailing space, is not accepted.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality Read1_Quality(System.String s)
            {
                switch (s)
                {
                    case @"Accurate": return Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Accurate;
                    case @"Reasonable": return Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Reasonable;
                    case @"Generous": return Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Generous;
                    case @"Careless": return Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Careless;
                    // Raises an error naming both the text and the Quality type instead of picking
                    // a default member.
                    default: throw CreateUnknownConstantException(s, typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality));
                }
            }

            /// <summary>
            /// Registers no callbacks; every type is read by the direct ReadN methods above.
            /// </summary>
            protected override void InitCallbacks()
            {
            }

            /// <summary>
            /// Interns every name this reader compares against. The library calls this before
            /// reading, and the reference comparisons in the ReadN methods depend on it, so any new
            /// element name needs both an id field and a line here.
            /// </summary>
            protected override void InitIDs()
            {
                id11_Rectangle = Reader.NameTable.Add(@"Rectangle");
                id7_Range = Reader.NameTable.Add(@"Range");
                id21_StartAtWord = Reader.NameTable.Add(@"StartAtWord");
                id15_Height = Reader.NameTable.Add(@"Height");
                id23_Quality = Reader.NameTable.Add(@"Quality");
                id12_Left = Reader.NameTable.Add(@"Left");
                id19_IgnoreChars = Reader.NameTable.Add(@"IgnoreChars");
                id14_Width = Reader.NameTable.Add(@"Width");
                id9_PageCount = Reader.NameTable.Add(@"PageCount");
                id20_IgnoreBlanks = Reader.NameTable.Add(@"IgnoreBlanks");
                id17_IgnoreCase = Reader.NameTable.Add(@"IgnoreCase");
                id18_Value = Reader.NameTable.Add(@"Value");
                id8_StartPage = Reader.NameTable.Add(@"StartPage");
                id22_StopAtWord = Reader.NameTable.Add(@"StopAtWord");
                id4_Column = Reader.NameTable.Add(@"Column");
                id1_XTokenCfgDatabase = Reader.NameTable.Add(@"XTokenCfgDatabase");
                id16_Name = Reader.NameTable.Add(@"Name");
                id5_MapColumn = Reader.NameTable.Add(@"MapColumn");
                id10_ROI = Reader.NameTable.Add(@"ROI");
                // The namespace shares the name table with the local names because the readers
                // compare NamespaceURI by reference too.
                id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd");
                id3_Table = Reader.NameTable.Add(@"Table");
                id13_Top = Reader.NameTable.Add(@"Top");
                id6_Geometry = Reader.NameTable.Add(@"Geometry");
            }
        }

        /// <summary>
        /// Tells the XmlSerializer machinery which type this serializer handles and which method
        /// names read and write it. All three lookup tables use the same key string for
        /// XTokenCfgDatabase.
        /// </summary>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation
        {
            /// <summary>
            /// Built on first access of ReadMethods and kept for later calls.
            /// </summary>
            private System.Collections.Hashtable readMethods = null;

            private System.Collections.Hashtable writeMethods = null;

            private System.Collections.Hashtable typedSerializers = null;

            /// <summary>
            /// Hands out a new BaseReader on each access, so reader state is never shared between
            /// reads.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader
            {
                get { return new BaseReader(); }
            }

            public override System.Xml.Serialization.XmlSerializationWriter Writer
            {
                // Hands out a new BaseWriter on each access.
                get { return new BaseWriter(); }
            }

            /// <summary>
            /// Maps the single key to the name of the method the machinery should call,
            /// Read9_XTokenCfgDatabase.
            /// </summary>
            public override System.Collections.Hashtable ReadMethods
            {
                get
                {
                    if (this.readMethods == null)
                    {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:XTokenCfgDatabase:False:"] = @"Read9_XTokenCfgDatabase";
                        // Stores the new table only if the field is still null, so a table already
                        // stored by an earlier call is kept.
                        if (this.readMethods == null) this.readMethods = _tmp;
                    }
                    return this.readMethods;
                }
            }

            public override System.Collections.Hashtable WriteMethods
            {
                get
                {
                    if (this.writeMethods == null)
                    {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Points the same key at Write9_XTokenCfgDatabase so writing goes through
                        // the root writer.
                        _tmp[@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:XTokenCfgDatabase:False:"] = @"Write9_XTokenCfgDatabase";
                        if (this.writeMethods == null) this.writeMethods = _tmp;
                    }
                    return this.writeMethods;
                }
            }

            /// <summary>
            /// Maps the key to a serializer instance with no injected reader or writer.
            /// </summary>
            public override System.Collections.Hashtable TypedSerializers
            {
                get
                {
                    if (this.typedSerializers == null)
                    {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Add, unlike the indexer used above, would throw on a duplicate key, but
                        // the table is new and receives only this one entry.
                        _tmp.Add(@"Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd:XTokenCfgDatabase:False:", new XTokenCfgDatabaseSerializer());
                        if (this.typedSerializers == null) this.typedSerializers = _tmp;
                    }
                    return this.typedSerializers;
                }
            }

            /// <summary>
            /// Only the exact XTokenCfgDatabase type qualifies; a derived type returns false.
            /// </summary>
            public override System.Boolean CanSerialize(System.Type type)
            {
                if (type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase)) return true;
                return false;
            }

            /// <summary>
            /// Returns a fresh serializer for XTokenCfgDatabase and null for any other type,
            /// including derived ones.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type)
            {
                if (type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase)) return new XTokenCfgDatabaseSerializer();
                return null;
            }
        }
    }
}
