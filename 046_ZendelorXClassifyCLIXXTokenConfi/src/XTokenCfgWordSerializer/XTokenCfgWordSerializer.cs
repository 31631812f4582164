/*
 * Reads and writes an XTokenCfgWord configuration object as XML in a single fixed schema
 * namespace. The outer serializer picks a reader or writer, either one injected through its
 * constructors or one from its base class, and hands it to Serialize or Deserialize. Those calls
 * go to the top-level methods of BaseWriter and BaseReader. The writer emits a Word element
 * followed by four child elements that each carry an optional Global attribute and an optional
 * integer text value, and the reader parses them back in any order. XmlSerializerContract maps
 * that one type to this serializer and to the read and write method names.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWordSerializer {
	using System.Xml.Serialization;
    
    
    /// <summary>
    /// Glue between the base serializer and the nested BaseReader/BaseWriter; a base-class reader
    /// or writer is only used when nothing was injected.
    /// </summary>
    internal sealed class XTokenCfgWordSerializer : XTokenCfgWordSerializerBase {
        
        /// <summary>
        /// Optional reader injected through a constructor; when null, CreateReader falls back to
        /// the base class.
        /// </summary>
        private XTokenCfgWordReader _reader;
        
        /// <summary>
        /// Optional writer injected through a constructor; when null, CreateWriter falls back to
        /// the base class.
        /// </summary>
        private XTokenCfgWordWriter _writer;
        
        /// <summary>
        /// Leaves both fields null, so both reader and writer come from the base class;
        /// XmlSerializerContract uses this form.
        /// </summary>
        public XTokenCfgWordSerializer() {
        }
        
        /// <summary>
        /// Injects only a reader; writing still goes through the base-class writer.
        /// </summary>
        public XTokenCfgWordSerializer(XTokenCfgWordReader reader) {
            this._reader = reader;
        }
        
        /// <summary>
        /// Injects only a writer; reading still goes through the base-class reader.
        /// </summary>
        public XTokenCfgWordSerializer(XTokenCfgWordWriter writer) {
            this._writer = writer;
        }

		/// <summary>
		/// Injects both; either argument may be null, and a null one falls back to the base class
		/// as in the single-argument forms.
		/// </summary>
		public XTokenCfgWordSerializer(XTokenCfgWordReader reader, XTokenCfgWordWriter writer)
		{
			this._reader = reader;
			this._writer = writer;
		}

        /// <summary>
        /// Returns the injected reader as-is, so the same instance is returned on every call while
        /// it is set.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if ((_reader != null)) {
                return _reader;
            }
            return base.CreateReader();
        }
        
        /// <summary>
        /// Mirrors CreateReader: the injected writer wins, otherwise the base class provides one.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if ((this._writer != null)) {
                return this._writer;
            }
            return base.CreateWriter();
        }
        
        /// <summary>
        /// True only when the reader sits on (or, after IsStartElement skips whitespace and
        /// comments, moves to) a start tag named XTokenCfgWord in the schema namespace; no child
        /// content is checked.
        /// </summary>
        public override System.Boolean CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement("XTokenCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
        }

		/// <summary>
		/// The writer handed in is cast to BaseWriter so its top-level Write7_XTokenCfgWord can
		/// run; the object goes through without a type check here, and Write6 checks it.
		/// </summary>
		protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer)
		{
			((BaseWriter)(writer)).Write7_XTokenCfgWord(objectToSerialize);
		}

		/// <summary>
		/// Casts to BaseReader and returns what Read7_XTokenCfgWord builds; that can be null when
		/// the document has no element at its content position.
		/// </summary>
		protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader)
		{
			return ((BaseReader)(reader)).Read7_XTokenCfgWord();
		}

		/// <summary>
		/// Turns an XTokenCfgWord into XML: Write7 handles the document level, Write6 the object,
		/// and Write2 to Write5 one child each.
		/// </summary>
		internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter
		{

			/// <summary>
			/// Entry point for writing: starts the document, then either writes an empty root for
			/// null or marks the top level and writes the full element.
			/// </summary>
			protected internal void Write7_XTokenCfgWord(object o)
			{
				// Must come before any element is written, for both the null and non-null paths.
				this.WriteStartDocument();
				// A null object still yields a root element, for example an empty XTokenCfgWord
				// tag with no children, so the output is always a well-formed document.
				if ((o == null))
				{
					this.WriteEmptyTag("XTokenCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
					return;
				}
				// Marks the next element as the document root before Write6 opens it.
				this.TopLevelElement();
				// isNullable false and needType false: no xsi:nil is written and the object must
				// be exactly XTokenCfgWord.
				this.Write6_XTokenCfgWord("XTokenCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord)(o)), false, false);
			}

			/// <summary>
			/// Writes one XTokenCfgWord as element n in namespace ns, with its children in the
			/// fixed order Word, MaxLocDist, MaxMappedLocDist, MaxPercent, MaxMappedPercent.
			/// </summary>
			private void Write6_XTokenCfgWord(string n, string ns,
					XTokenCfgWord.XTokenCfgWord o, bool isNullable, bool needType)
			{
				// A null object writes nothing unless isNullable asks for an explicit nil tag;
				// from Write7 it is false and Write7 has already filtered out null.
				if ((o == null))
				{
					if (isNullable)
					{
						this.WriteNullTagLiteral(n, ns);
					}
					return;
				}
				// Without needType, only the exact type is accepted; a derived type throws,
				// because it could not be written without an xsi:type.
				if ((needType == false))
				{
					System.Type t = o.GetType();
					if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord)))
					{
						throw this.CreateUnknownTypeException(o);
					}
				}
				// Opens the element; WriteEndElement(o) at the end closes it.
				this.WriteStartElement(n, ns, o, false, null);
				if ((needType))
				{
					this.WriteXsiType("XTokenCfgWord", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
				}
				// Word is written as plain element text; the string passes through unchanged.
				this.WriteElementString("Word", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", ((string)(o.__Word)));
				// Each child is written with isNullable false, so a null child is left out of the
				// output rather than written as nil.
				this.Write2_MaxLocDist("MaxLocDist", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist)(o.__MaxLocDist)), false, false);
				this.Write3_MaxMappedLocDist("MaxMappedLocDist", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist)(o.__MaxMappedLocDist)), false, false);
				this.Write4_MaxPercent("MaxPercent", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent)(o.__MaxPercent)), false, false);
				this.Write5_MaxMappedPercent("MaxMappedPercent", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", ((Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent)(o.__MaxMappedPercent)), false, false);
				this.WriteEndElement(o);
			}

			/// <summary>
			/// Writes a MaxMappedPercent child. Global and the integer value are each written only
			/// when their Specified flag is set, for example Global true and Value 40 gives a
			/// MaxMappedPercent element with Global="true" and text 40, while neither flag gives an
			/// empty element.
			/// </summary>
			private void Write5_MaxMappedPercent(string n, string ns,
					XTokenCfgWord.MaxMappedPercent o, bool isNullable, bool needType)
			{
				if ((o == null))
				{
					if (isNullable)
					{
						this.WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if ((needType == false))
				{
					System.Type t = o.GetType();
					if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent)))
					{
						throw this.CreateUnknownTypeException(o);
					}
				}
				this.WriteStartElement(n, ns, o, false, null);
				if ((needType))
				{
					this.WriteXsiType("MaxMappedPercent", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
				}
				// Global goes in the empty namespace, matching the reader, which looks it up with
				// an empty namespace string.
				if (((bool)(o.__GlobalSpecified)))
				{
					this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString((bool)(o.__Global)));
				}
				// The integer becomes the element's text through XmlConvert, so it uses the
				// culture-invariant XML form, for example -5 as "-5".
				if (((bool)(o.__ValueSpecified)))
				{
					this.WriteValue(System.Xml.XmlConvert.ToString((int)(o.__Value)));
				}
				this.WriteEndElement(o);
			}

			/// <summary>
			/// Same layout as Write5 for a MaxPercent child: optional Global attribute, optional
			/// integer text, each guarded by its Specified flag.
			/// </summary>
			private void Write4_MaxPercent(string n, string ns,
					XTokenCfgWord.MaxPercent o, bool isNullable, bool needType)
			{
				if ((o == null))
				{
					if (isNullable)
					{
						this.WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if ((needType == false))
				{
					System.Type t = o.GetType();
					if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent)))
					{
						throw this.CreateUnknownTypeException(o);
					}
				}
				this.WriteStartElement(n, ns, o, false, null);
				if ((needType))
				{
					this.WriteXsiType("MaxPercent", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
				}
				if (((bool)(o.__GlobalSpecified)))
				{
					this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString((bool)(o.__Global)));
				}
				if (((bool)(o.__ValueSpecified)))
				{
					this.WriteValue(System.Xml.XmlConvert.ToString((int)(o.__Value)));
				}
				this.WriteEndElement(o);
			}

			/// <summary>
			/// Same layout for a MaxMappedLocDist child; for example Value 2 with Global unset
			/// gives a MaxMappedLocDist element with text 2 and no attributes.
			/// </summary>
			private void Write3_MaxMappedLocDist(string n, string ns,
					XTokenCfgWord.MaxMappedLocDist o, bool isNullable, bool needType)
			{
				if ((o == null))
				{
					if (isNullable)
					{
						this.WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if ((needType == false))
				{
					System.Type t = o.GetType();
					if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist)))
					{
						throw this.CreateUnknownTypeException(o);
					}
				}
				this.WriteStartElement(n, ns, o, false, null);
				if ((needType))
				{
					this.WriteXsiType("MaxMappedLocDist", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
				}
				if (((bool)(o.__GlobalSpecified)))
				{
					this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString((bool)(o.__Global)));
				}
				if (((bool)(o.__ValueSpecified)))
				{
					this.WriteValue(System.Xml.XmlConvert.ToString((int)(o.__Value)));
				}
				this.WriteEndElement(o);
			}

			/// <summary>
			/// Same layout for a MaxLocDist child, the first of the four children Write6 emits
			/// after Word.
			/// </summary>
			private void Write2_MaxLocDist(string n, string ns,
					XTokenCfgWord.MaxLocDist o, bool isNullable, bool needType)
			{
				if ((o == null))
				{
					if (isNullable)
					{
						this.WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if ((needType == false))
				{
					System.Type t = o.GetType();
					if ((t != typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist)))
					{
						throw this.CreateUnknownTypeException(o);
					}
				}
				this.WriteStartElement(n, ns, o, false, null);
				if ((needType))
				{
					this.WriteXsiType("MaxLocDist", "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
				}
				if (((bool)(o.__GlobalSpecified)))
				{
					this.WriteAttribute("Global", "", System.Xml.XmlConvert.ToString((bool)(o.__Global)));
				}
				if (((bool)(o.__ValueSpecified)))
				{
					this.WriteValue(System.Xml.XmlConvert.ToString((int)(o.__Value)));
				}
				this.WriteEndElement(o);
			}
            
            /// <summary>
            /// Nothing to register: every element is written directly by the methods above.
            /// </summary>
            protected override void InitCallbacks() {
            }
        }
        
        /// <summary>
        /// Rebuilds an XTokenCfgWord from XML; Read7 checks the root, Read6 dispatches on child
        /// names, and Read2 to Read5 parse one child each.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            /// <summary>
            /// The id fields hold names atomized by InitIDs in the reader's NameTable; every name
            /// check below compares references, so these must be set before any Read method runs.
            /// </summary>
            private string id3_Word;
            
            private string id1_XTokenCfgWord;
            
            private string id8_Global;
            
            private string id2_Item;
            
            private string id5_MaxMappedLocDist;
            
            private string id9_Item;
            
            private string id6_MaxPercent;
            
            private string id7_MaxMappedPercent;
            
            private string id4_MaxLocDist;
            
            /// <summary>
            /// Entry point for reading: skips to the first content node and accepts only an
            /// XTokenCfgWord element in the schema namespace as the root.
            /// </summary>
            protected internal System.Object Read7_XTokenCfgWord() {
                object o = null;
                // Skips the XML declaration, comments and whitespace so that the checks below see
                // the root element.
                this.Reader.MoveToContent();
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // The object casts make these reference comparisons; they match because the
                    // reader returns the same atomized string instances that InitIDs stored.
                    if (((object)(this.Reader.LocalName) == (object)(id1_XTokenCfgWord) & (object)(this.Reader.NamespaceURI) == (object)(id2_Item))) {
                        o = this.Read6_XTokenCfgWord(false, true);
                    }
                    else {
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    // Any non-element node at this point, such as an end of input, is passed to
                    // UnknownNode and the method returns null.
                    this.UnknownNode(null, "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:XTokenCfgWord");
                }
                return o;
            }
            
            /// <summary>
            /// Builds one XTokenCfgWord from the current element; from Read7 it runs with
            /// isNullable false and checkType true.
            /// </summary>
            protected virtual XTokenCfgWord.XTokenCfgWord Read6_XTokenCfgWord(System.Boolean isNullable, System.Boolean checkType) {
                // The xsi:type attribute is only read when checkType is set; an element without
                // one is taken as XTokenCfgWord.
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    // Only a nullable call looks for xsi:nil; when it is true, the type check
                    // still runs before null is returned.
                    isNull = this.ReadNull();
                }
                // An xsi:type naming any other type or namespace throws instead of being read as
                // XTokenCfgWord.
                if ((checkType && !(((System.Object)(xsiType)) == null))) {
                    if ((((object)(xsiType.Name) != (object)(id1_XTokenCfgWord))
                                || ((object)(xsiType.Namespace) != (object)(id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord();
                // One flag per child, in the order Word, MaxLocDist, MaxMappedLocDist, MaxPercent,
                // MaxMappedPercent; each child is taken at most once.
                System.Boolean[] paramsRead = new System.Boolean[5];
                // The root element accepts no attributes of its own: everything except xmlns
                // declarations goes to UnknownNode.
                while (this.Reader.MoveToNextAttribute()) {
                    if (!IsXmlnsAttribute(this.Reader.Name)) {
                        UnknownNode(o);
                    }
                }
                // Returns from the attributes to the element so that IsEmptyElement and
                // ReadStartElement act on the element itself.
                this.Reader.MoveToElement();
                // A self-closing root yields an object with all children left at their defaults;
                // Skip moves past it, so no end tag is read.
                if (((System.Boolean)(this.Reader.IsEmptyElement))) {
                    this.Reader.Skip();
                    return o;
                }
                // Enters the content; the loop that follows reads until the matching end tag or
                // the end of input.
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                // These two counters feed CheckReaderCount, which stops the loop if an iteration
                // does not move the reader forward.
                int whileIterations0 = 0;
                int readerCount0 = ReaderCount;
                // Children may come in any order: each pass matches the current element against
                // every child name whose flag is still clear.
                while (((System.Xml.XmlNodeType.EndElement != (System.Xml.XmlNodeType)(this.Reader.NodeType)) 
                            && (System.Xml.XmlNodeType.None != (System.Xml.XmlNodeType)(this.Reader.NodeType)))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        // A second Word element finds its flag set, falls through every branch and
                        // goes to UnknownNode, so the first value is kept.
                        if (((paramsRead[0] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(id3_Word) & (object)(this.Reader.NamespaceURI) == (object)(id2_Item)))) {
                            // ReadElementString reads the text and moves past the end tag, leaving
                            // the reader on the next sibling.
                            o.__Word = this.Reader.ReadElementString();
                            paramsRead[0] = true;
                        }
                        else if (((paramsRead[1] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(id4_MaxLocDist) & (object)(this.Reader.NamespaceURI) == (object)(id2_Item)))) {
                            o.__MaxLocDist = this.Read2_MaxLocDist(false, true);
                            paramsRead[1] = true;
                        }
                        else if (((paramsRead[2] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(id5_MaxMappedLocDist) & (object)(this.Reader.NamespaceURI) == (object)(id2_Item)))) {
                            o.__MaxMappedLocDist = this.Read3_MaxMappedLocDist(false, true);
                            paramsRead[2] = true;
                        }
                        else if (((paramsRead[3] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(id6_MaxPercent) & (object)(this.Reader.NamespaceURI) == (object)(id2_Item)))) {
                            o.__MaxPercent = this.Read4_MaxPercent(false, true);
                            paramsRead[3] = true;
                        }
                        else if (((paramsRead[4] == false) 
                                    && ((object)(this.Reader.LocalName) == (object)(id7_MaxMappedPercent) & (object)(this.Reader.NamespaceURI) == (object)(id2_Item)))) {
                            o.__MaxMappedPercent = this.Read5_MaxMappedPercent(false, true);
                            paramsRead[4] = true;
                        }
                        else {
                            // An element with an unexpected name, or a repeat of one already read,
                            // is reported with the list of the expected names.
                            UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:Word, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxLocDist, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxMappedLocDist," +
                                        " http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxPercent, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxMappedPercent");
                        }
                    }
                    else {
                        // Non-element content, such as text directly inside the root, is reported
                        // the same way.
                        UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:Word, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxLocDist, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxMappedLocDist," +
                                    " http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxPercent, http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:MaxMappedPercent");
                    }
                    this.Reader.MoveToContent();
                    // Throws if the reader has not moved since the last pass, so a node that no
                    // branch consumes cannot loop forever.
                    CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                // Consumes the root's end tag; it pairs with the ReadStartElement above.
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Parses a MaxMappedPercent child: an optional Global attribute, then an integer from
            /// the element's text.
            /// </summary>
            protected virtual XTokenCfgWord.MaxMappedPercent Read5_MaxMappedPercent(System.Boolean isNullable, System.Boolean checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                if ((checkType && !(((System.Object)(xsiType)) == null))) {
                    if ((((object)(xsiType.Name) != (object)(id7_MaxMappedPercent))
                                || ((object)(xsiType.Namespace) != (object)(id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent();
                System.Boolean[] paramsRead = new System.Boolean[2];
                // Only the first Global attribute with an empty namespace is read; other
                // attributes apart from xmlns go to UnknownNode.
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(id8_Global) & (object)(this.Reader.NamespaceURI) == (object)(id9_Item)))) {
                        // XmlConvert.ToBoolean accepts "true", "false", "1" and "0" and throws on
                        // anything else; GlobalSpecified is set with it so that a later write
                        // repeats the attribute.
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!IsXmlnsAttribute(this.Reader.Name)) {
                        // The hint names Global as the one attribute this element expects.
                        UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                // A self-closing element such as a MaxMappedPercent tag with only Global="true"
                // returns here with Value left at its default.
                if (((System.Boolean)(this.Reader.IsEmptyElement))) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations1 = 0;
                int readerCount1 = ReaderCount;
                // Reads the content up to the end tag; child elements are not expected here.
                while (((System.Xml.XmlNodeType.EndElement != (System.Xml.XmlNodeType)(this.Reader.NodeType)) 
                            && (System.Xml.XmlNodeType.None != (System.Xml.XmlNodeType)(this.Reader.NodeType)))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        // A nested element is not part of this type and is reported, not parsed.
                        UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        // ReadString collects the text, so an element holding 25 gives Value 25;
                        // ToInt32 throws on non-numeric text, and when several text runs appear,
                        // the last one read sets the value.
                        o.__Value = System.Xml.XmlConvert.ToInt32(this.Reader.ReadString());
                    }
                    else {
                        UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Same parsing as Read5 for a MaxPercent child: optional Global attribute, integer
            /// text, any other nested element reported.
            /// </summary>
            protected virtual XTokenCfgWord.MaxPercent Read4_MaxPercent(System.Boolean isNullable, System.Boolean checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                if ((checkType && !(((System.Object)(xsiType)) == null))) {
                    if ((((object)(xsiType.Name) != (object)(id6_MaxPercent))
                                || ((object)(xsiType.Namespace) != (object)(id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent();
                System.Boolean[] paramsRead = new System.Boolean[2];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(id8_Global) & (object)(this.Reader.NamespaceURI) == (object)(id9_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!IsXmlnsAttribute(this.Reader.Name)) {
                        UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                if (((System.Boolean)(this.Reader.IsEmptyElement))) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations2 = 0;
                int readerCount2 = ReaderCount;
                while (((System.Xml.XmlNodeType.EndElement != (System.Xml.XmlNodeType)(this.Reader.NodeType)) 
                            && (System.Xml.XmlNodeType.None != (System.Xml.XmlNodeType)(this.Reader.NodeType)))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        o.__Value = System.Xml.XmlConvert.ToInt32(this.Reader.ReadString());
                    }
                    else {
                        UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations2, ref readerCount2);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Same parsing for a MaxMappedLocDist child; for example Global="0" with text 7 gives
            /// Global false, GlobalSpecified true and Value 7.
            /// </summary>
            protected virtual XTokenCfgWord.MaxMappedLocDist Read3_MaxMappedLocDist(System.Boolean isNullable, System.Boolean checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                if ((checkType && !(((System.Object)(xsiType)) == null))) {
                    if ((((object)(xsiType.Name) != (object)(id5_MaxMappedLocDist))
                                || ((object)(xsiType.Namespace) != (object)(id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist();
                System.Boolean[] paramsRead = new System.Boolean[2];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(id8_Global) & (object)(this.Reader.NamespaceURI) == (object)(id9_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!IsXmlnsAttribute(this.Reader.Name)) {
                        UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                if (((System.Boolean)(this.Reader.IsEmptyElement))) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations3 = 0;
                int readerCount3 = ReaderCount;
                while (((System.Xml.XmlNodeType.EndElement != (System.Xml.XmlNodeType)(this.Reader.NodeType)) 
                            && (System.Xml.XmlNodeType.None != (System.Xml.XmlNodeType)(this.Reader.NodeType)))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        o.__Value = System.Xml.XmlConvert.ToInt32(this.Reader.ReadString());
                    }
                    else {
                        UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations3, ref readerCount3);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Same parsing for a MaxLocDist child, which Read6 stores in __MaxLocDist.
            /// </summary>
            protected virtual XTokenCfgWord.MaxLocDist Read2_MaxLocDist(System.Boolean isNullable, System.Boolean checkType) {
                System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
                bool isNull = false;
                if (isNullable) {
                    isNull = this.ReadNull();
                }
                if ((checkType && !(((System.Object)(xsiType)) == null))) {
                    if ((((object)(xsiType.Name) != (object)(id4_MaxLocDist))
                                || ((object)(xsiType.Namespace) != (object)(id2_Item)))) {
                        throw this.CreateUnknownTypeException(xsiType);
                    }
                }
                if (isNull) {
                    return null;
                }
                Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist o = new Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist();
                System.Boolean[] paramsRead = new System.Boolean[2];
                while (this.Reader.MoveToNextAttribute()) {
                    if (((paramsRead[0] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(id8_Global) & (object)(this.Reader.NamespaceURI) == (object)(id9_Item)))) {
                        o.__Global = System.Xml.XmlConvert.ToBoolean(this.Reader.Value);
                        o.__GlobalSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if (!IsXmlnsAttribute(this.Reader.Name)) {
                        UnknownNode(o, ":Global");
                    }
                }
                this.Reader.MoveToElement();
                if (((System.Boolean)(this.Reader.IsEmptyElement))) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations4 = 0;
                int readerCount4 = ReaderCount;
                while (((System.Xml.XmlNodeType.EndElement != (System.Xml.XmlNodeType)(this.Reader.NodeType)) 
                            && (System.Xml.XmlNodeType.None != (System.Xml.XmlNodeType)(this.Reader.NodeType)))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        UnknownNode(o, "");
                    }
                    else if (((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.CDATA) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace))))) {
                        o.__Value = System.Xml.XmlConvert.ToInt32(this.Reader.ReadString());
                    }
                    else {
                        UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    CheckReaderCount(ref whileIterations4, ref readerCount4);
                }
                ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// No callbacks: every element is read directly by the methods above.
            /// </summary>
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Atomizes every name and namespace that the Read methods compare against; the
            /// reader's name table then returns these same instances, which is what lets the
            /// reference checks match.
            /// </summary>
            protected override void InitIDs() {
                id3_Word = Reader.NameTable.Add("Word");
                id1_XTokenCfgWord = Reader.NameTable.Add("XTokenCfgWord");
                id8_Global = Reader.NameTable.Add("Global");
                id2_Item = Reader.NameTable.Add("http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd");
                id5_MaxMappedLocDist = Reader.NameTable.Add("MaxMappedLocDist");
                // The empty string is the namespace that an unprefixed attribute such as Global
                // has, so id9_Item is compared against the attribute's NamespaceURI.
                id9_Item = Reader.NameTable.Add("");
                id6_MaxPercent = Reader.NameTable.Add("MaxPercent");
                id7_MaxMappedPercent = Reader.NameTable.Add("MaxMappedPercent");
                id4_MaxLocDist = Reader.NameTable.Add("MaxLocDist");
            }
        }
        
        /// <summary>
        /// Tells the serialization framework which type this implementation handles and where its
        /// reader, writer and method names are.
        /// </summary>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation {
            
            /// <summary>
            /// The three tables are built on first access and then cached; all of them share the
            /// same key for the one XTokenCfgWord mapping.
            /// </summary>
            private System.Collections.Hashtable readMethods = null;
            
            private System.Collections.Hashtable writeMethods = null;
            
            private System.Collections.Hashtable typedSerializers = null;
            
            /// <summary>
            /// Returns a new BaseReader on every access; nothing is shared between reads.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader {
                get {
                    return new BaseReader();
                }
            }
            
            /// <summary>
            /// Returns a new BaseWriter on every access, just as Reader does.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationWriter Writer {
                get {
                    return new BaseWriter();
                }
            }
            
            /// <summary>
            /// Maps the type key to the name of the top-level read method, Read7_XTokenCfgWord.
            /// </summary>
            public override System.Collections.Hashtable ReadMethods {
                get {
                    if ((this.readMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:XTokenCfgWord:False:"] = "Read7_XTokenCfgWord";
                        // Checked a second time so that a table already stored by another access
                        // is kept rather than replaced.
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            /// <summary>
            /// Maps the same key to Write7_XTokenCfgWord, the top-level writer method.
            /// </summary>
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if ((this.writeMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:XTokenCfgWord:False:"] = "Write7_XTokenCfgWord";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            /// <summary>
            /// Maps the same key to a serializer instance built with no injected reader or writer.
            /// </summary>
            public override System.Collections.Hashtable TypedSerializers {
                get {
                    if ((this.typedSerializers == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Add, unlike the indexer used in the other two tables, would throw on a
                        // duplicate key; the table is new, so the one key cannot already be
                        // present.
                        _tmp.Add("Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord:http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd:XTokenCfgWord:False:", new XTokenCfgWordSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            /// <summary>
            /// Only the exact XTokenCfgWord type is accepted; derived types return false.
            /// </summary>
            public override System.Boolean CanSerialize(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord))) {
                    return true;
                }
                return false;
            }
            
            /// <summary>
            /// Returns a new serializer with base-class reader and writer for the exact type.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord))) {
                    return new XTokenCfgWordSerializer();
                }
                // Any other type gets null, which matches CanSerialize returning false for it.
                return null;
            }
        }
    }
}
