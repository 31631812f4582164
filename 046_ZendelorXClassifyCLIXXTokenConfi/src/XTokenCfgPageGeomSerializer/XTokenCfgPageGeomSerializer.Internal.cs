/*
 * Converts the page-geometry configuration object to and from XML through the XmlSerializer
 * framework. XTokenCfgPageGeomSerializer hands out either an injected reader or writer or a fresh
 * one from its base class, then delegates to BaseWriter or BaseReader. BaseWriter emits a root
 * element holding StartPage and PageBound children plus up to four optional size elements, and
 * BaseReader walks the same layout back into objects. XTokenCfgPageGeomReader wraps the reader's
 * per-element steps to raise events once each object is built, and XTokenCfgPageGeomWriter adds a
 * typed Write. XmlSerializerContract maps the one supported type to the read and write entry
 * points by key string.
 */
using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom;
using System;
using System.Xml;
using System.Xml.Serialization;
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeomSerializer
{
	/// <summary>
	/// Holds an optional reader and writer so a caller can route XmlSerializer.Serialize and
	/// Deserialize through a subclass, for example an XTokenCfgPageGeomReader with event handlers
	/// attached.
	/// </summary>
	internal sealed class XTokenCfgPageGeomSerializer : XTokenCfgPageGeomSerializerBase
	{
		/// <summary>
		/// When non-null, CreateReader returns this same instance on every call instead of building
		/// a new one, so any handlers subscribed to it stay in effect.
		/// </summary>
		private XTokenCfgPageGeomReader _reader;

		private XTokenCfgPageGeomWriter _writer;

		/// <summary>
		/// Leaves both fields null, so CreateReader and CreateWriter fall back to the base class.
		/// </summary>
		public XTokenCfgPageGeomSerializer()
		{
		}

		public XTokenCfgPageGeomSerializer(XTokenCfgPageGeomReader reader)
		{
			_reader = reader;
		}

		public XTokenCfgPageGeomSerializer(XTokenCfgPageGeomWriter writer)
		{
			_writer = writer;
		}

		public XTokenCfgPageGeomSerializer(XTokenCfgPageGeomReader reader, XTokenCfgPageGeomWriter writer)
		{
			_reader = reader;
			_writer = writer;
		}

		/// <summary>
		/// The injected reader wins; only when none was given does the base class create one.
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
		/// Returns true only when the reader is on a start element with local name
		/// XTokenCfgPageGeom in the schema namespace; any other root or namespace gives false.
		/// </summary>
		public override bool CanDeserialize(XmlReader xmlReader)
		{
			return xmlReader.IsStartElement("XTokenCfgPageGeom", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd");
		}

		/// <summary>
		/// The cast requires the writer to derive from BaseWriter, which holds for an injected
		/// XTokenCfgPageGeomWriter.
		/// </summary>
		protected override void Serialize(object objectToSerialize, XmlSerializationWriter writer)
		{
			((BaseWriter)writer).Write5_XTokenCfgPageGeom(objectToSerialize);
		}

		protected override object Deserialize(XmlSerializationReader reader)
		{
			return ((BaseReader)reader).Read5_XTokenCfgPageGeom();
		}

		internal class BaseWriter : XmlSerializationWriter
		{
			/// <summary>
			/// Entry point for one whole document: a null object yields an empty root element,
			/// anything else is written through Write4 as a non-nullable top-level element.
			/// </summary>
			protected internal void Write5_XTokenCfgPageGeom(object o)
			{
				base.WriteStartDocument();
				if (o == null)
				{
					WriteEmptyTag("XTokenCfgPageGeom", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd");
				}
				else
				{
					TopLevelElement();
					Write4_XTokenCfgPageGeom("XTokenCfgPageGeom", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom)o, isNullable: false, needType: false);
				}
			}

			/// <summary>
			/// With isNullable false, as every caller here passes, a null object writes nothing at
			/// all. When needType is false the runtime type must match exactly, so a subclass
			/// instance throws rather than being written.
			/// </summary>
			private void Write4_XTokenCfgPageGeom(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom o, bool isNullable, bool needType)
			{
				if (o == null)
				{
					if (isNullable)
					{
						WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if (!needType)
				{
					Type type = o.GetType();
					if (type != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom))
					{
						throw CreateUnknownTypeException(o);
					}
				}
				WriteStartElement(n, ns, o, writePrefixed: false);
				if (needType)
				{
					WriteXsiType("XTokenCfgPageGeom", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd");
				}
				// Children go out in a fixed order: StartPage, PageBound, then the size elements.
				// Both object children are passed as non-nullable, so a null member is simply left
				// out.
				Write2_StartPage("StartPage", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", o.__StartPage, isNullable: false, needType: false);
				Write3_PageBound("PageBound", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", o.__PageBound, isNullable: false, needType: false);
				// Each size element is written only when its Specified flag is set; with
				// __MinWidth 800 and the flag true the output is <MinWidth>800</MinWidth>, with
				// the flag false the element is omitted whatever the value.
				if (o.__MinWidthSpecified)
				{
					WriteElementStringRaw("MinWidth", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", XmlConvert.ToString(o.__MinWidth));
				}
				if (o.__MaxWidthSpecified)
				{
					WriteElementStringRaw("MaxWidth", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", XmlConvert.ToString(o.__MaxWidth));
				}
				if (o.__MinHeightSpecified)
				{
					WriteElementStringRaw("MinHeight", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", XmlConvert.ToString(o.__MinHeight));
				}
				if (o.__MaxHeightSpecified)
				{
					WriteElementStringRaw("MaxHeight", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd", XmlConvert.ToString(o.__MaxHeight));
				}
				WriteEndElement(o);
			}

			/// <summary>
			/// Writes one element whose Global flag becomes an unqualified attribute and whose
			/// value becomes text; Global true and Value 3 give &lt;PageBound
			/// Global="true"&gt;3&lt;/PageBound&gt;, and with both flags false the element is
			/// empty.
			/// </summary>
			private void Write3_PageBound(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound o, bool isNullable, bool needType)
			{
				if (o == null)
				{
					if (isNullable)
					{
						WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if (!needType)
				{
					Type type = o.GetType();
					if (type != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound))
					{
						throw CreateUnknownTypeException(o);
					}
				}
				WriteStartElement(n, ns, o, writePrefixed: false);
				if (needType)
				{
					WriteXsiType("PageBound", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd");
				}
				if (o.__GlobalSpecified)
				{
					WriteAttribute("Global", string.Empty, XmlConvert.ToString(o.__Global));
				}
				if (o.__ValueSpecified)
				{
					WriteValue(XmlConvert.ToString(o.__Value));
				}
				WriteEndElement(o);
			}

			/// <summary>
			/// Same layout as Write3_PageBound: optional Global attribute, optional integer text.
			/// </summary>
			private void Write2_StartPage(string n, string ns, global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage o, bool isNullable, bool needType)
			{
				if (o == null)
				{
					if (isNullable)
					{
						WriteNullTagLiteral(n, ns);
					}
					return;
				}
				if (!needType)
				{
					Type type = o.GetType();
					if (type != typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage))
					{
						throw CreateUnknownTypeException(o);
					}
				}
				WriteStartElement(n, ns, o, writePrefixed: false);
				if (needType)
				{
					WriteXsiType("StartPage", "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd");
				}
				if (o.__GlobalSpecified)
				{
					WriteAttribute("Global", string.Empty, XmlConvert.ToString(o.__Global));
				}
				if (o.__ValueSpecified)
				{
					WriteValue(XmlConvert.ToString(o.__Value));
				}
				WriteEndElement(o);
			}

			/// <summary>
			/// No callbacks are registered, so nothing beyond the methods above takes part in
			/// writing.
			/// </summary>
			protected override void InitCallbacks()
			{
			}
		}

		internal class BaseReader : XmlSerializationReader
		{
			/// <summary>
			/// These name fields are filled by InitIDs from the reader's name table and compared by
			/// reference, not by content, in every Read method below.
			/// </summary>
			private string id3_StartPage;

			private string id5_MinWidth;

			private string id9_Global;

			private string id8_MaxHeight;

			private string id4_PageBound;

			private string id10_Item;

			private string id7_MinHeight;

			private string id6_MaxWidth;

			private string id1_XTokenCfgPageGeom;

			private string id2_Item;

			/// <summary>
			/// MoveToContent skips the XML declaration, comments and whitespace before the root. A
			/// root with the wrong name or namespace throws; a non-element node goes to UnknownNode
			/// and the method returns null.
			/// </summary>
			protected internal object Read5_XTokenCfgPageGeom()
			{
				object result = null;
				base.Reader.MoveToContent();
				if (base.Reader.NodeType == XmlNodeType.Element)
				{
					// Reference comparison is valid because the XmlReader returns names atomized
					// in the same name table that InitIDs filled.
					if ((object)base.Reader.LocalName == id1_XTokenCfgPageGeom && (object)base.Reader.NamespaceURI == id2_Item)
					{
						result = Read4_XTokenCfgPageGeom(isNullable: false, checkType: true);
					}
					else
					{
						throw CreateUnknownNodeException();
					}
				}
				else
				{
					UnknownNode(null, "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:XTokenCfgPageGeom");
				}
				return result;
			}

			/// <summary>
			/// If an xsi:type attribute is present it must name XTokenCfgPageGeom in the schema
			/// namespace or an exception is thrown. ReadNull is consulted only when isNullable is
			/// true, which the callers here never pass.
			/// </summary>
			protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom Read4_XTokenCfgPageGeom(bool isNullable, bool checkType)
			{
				XmlQualifiedName xmlQualifiedName = (checkType ? GetXsiType() : null);
				bool isNull = false;
				if (isNullable)
				{
					isNull = ReadNull();
				}
				if (checkType && !(xmlQualifiedName == null) && ((object)xmlQualifiedName.Name != id1_XTokenCfgPageGeom || (object)xmlQualifiedName.Namespace != id2_Item))
				{
					throw CreateUnknownTypeException(xmlQualifiedName);
				}
				if (isNull)
				{
					return null;
				}
				global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom xTokenCfgPageGeom = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom();
				// One flag per child, in the order StartPage, PageBound, MinWidth, MaxWidth,
				// MinHeight, MaxHeight. Children are accepted in any order, but once a flag is set
				// a repeat of that element falls through to UnknownNode instead of overwriting the
				// first value.
				bool[] array = new bool[6];
				// The root carries no known attributes, so every attribute except namespace
				// declarations is passed to UnknownNode.
				while (base.Reader.MoveToNextAttribute())
				{
					if (!IsXmlnsAttribute(base.Reader.Name))
					{
						UnknownNode(xTokenCfgPageGeom);
					}
				}
				base.Reader.MoveToElement();
				// <XTokenCfgPageGeom/> returns a new object with every member at its default and
				// every Specified flag false.
				if (base.Reader.IsEmptyElement)
				{
					base.Reader.Skip();
					return xTokenCfgPageGeom;
				}
				base.Reader.ReadStartElement();
				base.Reader.MoveToContent();
				// num and readerCount let CheckReaderCount detect an iteration that did not
				// advance the reader, which would otherwise loop forever.
				int num = 0;
				int readerCount = ReaderCount;
				// Stops at the root's closing tag or at the end of input.
				while (base.Reader.NodeType != XmlNodeType.EndElement && base.Reader.NodeType != XmlNodeType.None)
				{
					if (base.Reader.NodeType == XmlNodeType.Element)
					{
						if (!array[0] && (object)base.Reader.LocalName == id3_StartPage && (object)base.Reader.NamespaceURI == id2_Item)
						{
							xTokenCfgPageGeom.__StartPage = Read2_StartPage(isNullable: false, checkType: true);
							array[0] = true;
						}
						else if (!array[1] && (object)base.Reader.LocalName == id4_PageBound && (object)base.Reader.NamespaceURI == id2_Item)
						{
							xTokenCfgPageGeom.__PageBound = Read3_PageBound(isNullable: false, checkType: true);
							array[1] = true;
						}
						else if (!array[2] && (object)base.Reader.LocalName == id5_MinWidth && (object)base.Reader.NamespaceURI == id2_Item)
						{
							// The Specified flag is set before parsing, so
							// <MaxWidth>1200</MaxWidth> leaves 1200 with its flag true. Text that
							// XmlConvert.ToInt32 cannot parse, such as "12px", throws out of the
							// whole read.
							xTokenCfgPageGeom.__MinWidthSpecified = true;
							xTokenCfgPageGeom.__MinWidth = XmlConvert.ToInt32(base.Reader.ReadElementString());
							array[2] = true;
						}
						else if (!array[3] && (object)base.Reader.LocalName == id6_MaxWidth && (object)base.Reader.NamespaceURI == id2_Item)
						{
							xTokenCfgPageGeom.__MaxWidthSpecified = true;
							xTokenCfgPageGeom.__MaxWidth = XmlConvert.ToInt32(base.Reader.ReadElementString());
							array[3] = true;
						}
						else if (!array[4] && (object)base.Reader.LocalName == id7_MinHeight && (object)base.Reader.NamespaceURI == id2_Item)
						{
							xTokenCfgPageGeom.__MinHeightSpecified = true;
							xTokenCfgPageGeom.__MinHeight = XmlConvert.ToInt32(base.Reader.ReadElementString());
							array[4] = true;
						}
						else if (!array[5] && (object)base.Reader.LocalName == id8_MaxHeight && (object)base.Reader.NamespaceURI == id2_Item)
						{
							xTokenCfgPageGeom.__MaxHeightSpecified = true;
							xTokenCfgPageGeom.__MaxHeight = XmlConvert.ToInt32(base.Reader.ReadElementString());
							array[5] = true;
						}
						else
						{
							// Any other element, or a second copy of one already read, is reported
							// with the list of expected names and then skipped.
							UnknownNode(xTokenCfgPageGeom, "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:StartPage, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:PageBound, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MinWidth, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MaxWidth, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MinHeight, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MaxHeight");
						}
					}
					else
					{
						UnknownNode(xTokenCfgPageGeom, "http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:StartPage, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:PageBound, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MinWidth, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MaxWidth, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MinHeight, http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:MaxHeight");
					}
					base.Reader.MoveToContent();
					CheckReaderCount(ref num, ref readerCount);
				}
				// Consumes the root's closing tag so the reader ends up just past this element.
				ReadEndElement();
				return xTokenCfgPageGeom;
			}

			/// <summary>
			/// The Global attribute is read through XmlConvert.ToBoolean, which takes "true",
			/// "false", "1" and "0"; the element's text becomes the integer value. For example,
			/// &lt;PageBound Global="false"&gt; 5 &lt;/PageBound&gt; yields Global false and Value
			/// 5 with both flags true, since ToInt32 trims surrounding whitespace.
			/// </summary>
			protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound Read3_PageBound(bool isNullable, bool checkType)
			{
				XmlQualifiedName xmlQualifiedName = (checkType ? GetXsiType() : null);
				bool isNull = false;
				if (isNullable)
				{
					isNull = ReadNull();
				}
				if (checkType && !(xmlQualifiedName == null) && ((object)xmlQualifiedName.Name != id4_PageBound || (object)xmlQualifiedName.Namespace != id2_Item))
				{
					throw CreateUnknownTypeException(xmlQualifiedName);
				}
				if (isNull)
				{
					return null;
				}
				global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound pageBound = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound();
				bool[] array = new bool[2];
				// Only an attribute named Global whose namespace matches id10_Item counts; any
				// other attribute except namespace declarations goes to UnknownNode.
				while (base.Reader.MoveToNextAttribute())
				{
					if (!array[0] && (object)base.Reader.LocalName == id9_Global && (object)base.Reader.NamespaceURI == id10_Item)
					{
						pageBound.__Global = XmlConvert.ToBoolean(base.Reader.Value);
						pageBound.__GlobalSpecified = true;
						array[0] = true;
					}
					else if (!IsXmlnsAttribute(base.Reader.Name))
					{
						UnknownNode(pageBound, ":Global");
					}
				}
				base.Reader.MoveToElement();
				// An empty element keeps both flags false, so a later write reproduces an empty
				// element.
				if (base.Reader.IsEmptyElement)
				{
					base.Reader.Skip();
					return pageBound;
				}
				base.Reader.ReadStartElement();
				base.Reader.MoveToContent();
				int num = 0;
				int readerCount = ReaderCount;
				// Text, CDATA and whitespace nodes are read with ReadString and parsed as one
				// integer, while a child element is reported and skipped.
				while (base.Reader.NodeType != XmlNodeType.EndElement && base.Reader.NodeType != XmlNodeType.None)
				{
					if (base.Reader.NodeType == XmlNodeType.Element)
					{
						UnknownNode(pageBound, "");
					}
					else if (base.Reader.NodeType == XmlNodeType.Text || base.Reader.NodeType == XmlNodeType.CDATA || base.Reader.NodeType == XmlNodeType.Whitespace || base.Reader.NodeType == XmlNodeType.SignificantWhitespace)
					{
						pageBound.__Value = XmlConvert.ToInt32(base.Reader.ReadString());
						pageBound.__ValueSpecified = true;
					}
					else
					{
						UnknownNode(pageBound, "");
					}
					base.Reader.MoveToContent();
					CheckReaderCount(ref num, ref readerCount);
				}
				ReadEndElement();
				return pageBound;
			}

			/// <summary>
			/// Mirrors Read3_PageBound for the StartPage element, with the same Global attribute
			/// and integer text.
			/// </summary>
			protected virtual global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage Read2_StartPage(bool isNullable, bool checkType)
			{
				XmlQualifiedName xmlQualifiedName = (checkType ? GetXsiType() : null);
				bool isNull = false;
				if (isNullable)
				{
					isNull = ReadNull();
				}
				if (checkType && !(xmlQualifiedName == null) && ((object)xmlQualifiedName.Name != id3_StartPage || (object)xmlQualifiedName.Namespace != id2_Item))
				{
					throw CreateUnknownTypeException(xmlQualifiedName);
				}
				if (isNull)
				{
					return null;
				}
				global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage startPage = new global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage();
				bool[] array = new bool[2];
				while (base.Reader.MoveToNextAttribute())
				{
					if (!array[0] && (object)base.Reader.LocalName == id9_Global && (object)base.Reader.NamespaceURI == id10_Item)
					{
						startPage.__Global = XmlConvert.ToBoolean(base.Reader.Value);
						startPage.__GlobalSpecified = true;
						array[0] = true;
					}
					else if (!IsXmlnsAttribute(base.Reader.Name))
					{
						UnknownNode(startPage, ":Global");
					}
				}
				base.Reader.MoveToElement();
				if (base.Reader.IsEmptyElement)
				{
					base.Reader.Skip();
					return startPage;
				}
				base.Reader.ReadStartElement();
				base.Reader.MoveToContent();
				int num = 0;
				int readerCount = ReaderCount;
				while (base.Reader.NodeType != XmlNodeType.EndElement && base.Reader.NodeType != XmlNodeType.None)
				{
					if (base.Reader.NodeType == XmlNodeType.Element)
					{
						UnknownNode(startPage, "");
					}
					else if (base.Reader.NodeType == XmlNodeType.Text || base.Reader.NodeType == XmlNodeType.CDATA || base.Reader.NodeType == XmlNodeType.Whitespace || base.Reader.NodeType == XmlNodeType.SignificantWhitespace)
					{
						startPage.__Value = XmlConvert.ToInt32(base.Reader.ReadString());
						startPage.__ValueSpecified = true;
					}
					else
					{
						UnknownNode(startPage, "");
					}
					base.Reader.MoveToContent();
					CheckReaderCount(ref num, ref readerCount);
				}
				ReadEndElement();
				return startPage;
			}

			protected override void InitCallbacks()
			{
			}

			/// <summary>
			/// Must add every name the Read methods compare against; a name missing here would
			/// never match by reference, and its element would be treated as unknown.
			/// </summary>
			protected override void InitIDs()
			{
				id3_StartPage = base.Reader.NameTable.Add("StartPage");
				id5_MinWidth = base.Reader.NameTable.Add("MinWidth");
				id9_Global = base.Reader.NameTable.Add("Global");
				id8_MaxHeight = base.Reader.NameTable.Add("MaxHeight");
				id4_PageBound = base.Reader.NameTable.Add("PageBound");
				id10_Item = base.Reader.NameTable.Add("");
				id7_MinHeight = base.Reader.NameTable.Add("MinHeight");
				id6_MaxWidth = base.Reader.NameTable.Add("MaxWidth");
				id1_XTokenCfgPageGeom = base.Reader.NameTable.Add("XTokenCfgPageGeom");
				id2_Item = base.Reader.NameTable.Add("http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd");
			}
		}

		/// <summary>
		/// Gives the framework a lookup from a type key to method names and serializers. The key
		/// string is the same in all three tables and must stay identical to be found.
		/// </summary>
		internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation
		{
			private global::System.Collections.Hashtable readMethods;

			private global::System.Collections.Hashtable writeMethods;

			private global::System.Collections.Hashtable typedSerializers;

			public override global::System.Xml.Serialization.XmlSerializationReader Reader => new XTokenCfgPageGeomSerializer.BaseReader();

			public override global::System.Xml.Serialization.XmlSerializationWriter Writer => new XTokenCfgPageGeomSerializer.BaseWriter();

			public override global::System.Collections.Hashtable ReadMethods
			{
				get
				{
					// Built lazily and assigned only if still null, so two threads racing here may
					// each build a table but the field keeps a single one.
					if (readMethods == null)
					{
						global::System.Collections.Hashtable hashtable = new global::System.Collections.Hashtable();
						hashtable["Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom:http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:XTokenCfgPageGeom:False:"] = "Read5_XTokenCfgPageGeom";
						if (readMethods == null)
						{
							readMethods = hashtable;
						}
					}
					return readMethods;
				}
			}

			public override global::System.Collections.Hashtable WriteMethods
			{
				get
				{
					if (writeMethods == null)
					{
						global::System.Collections.Hashtable hashtable = new global::System.Collections.Hashtable();
						hashtable["Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom:http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:XTokenCfgPageGeom:False:"] = "Write5_XTokenCfgPageGeom";
						if (writeMethods == null)
						{
							writeMethods = hashtable;
						}
					}
					return writeMethods;
				}
			}

			public override global::System.Collections.Hashtable TypedSerializers
			{
				get
				{
					if (typedSerializers == null)
					{
						global::System.Collections.Hashtable hashtable = new global::System.Collections.Hashtable();
						// The cached serializer is built with no reader or writer, so it always
						// uses the base class's defaults.
						hashtable.Add("Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom:http://schema.example/XClassify/CLIX/XTokenCfgPageGeom.xsd:XTokenCfgPageGeom:False:", new XTokenCfgPageGeomSerializer());
						if (typedSerializers == null)
						{
							typedSerializers = hashtable;
						}
					}
					return typedSerializers;
				}
			}

			/// <summary>
			/// Only the exact page-geometry type is supported; subclasses give false.
			/// </summary>
			public override bool CanSerialize(global::System.Type type)
			{
				if (type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom))
				{
					return true;
				}
				return false;
			}

			/// <summary>
			/// Returns null for any type other than the one CanSerialize accepts.
			/// </summary>
			public override global::System.Xml.Serialization.XmlSerializer GetSerializer(global::System.Type type)
			{
				if (type == typeof(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom))
				{
					return new XTokenCfgPageGeomSerializer();
				}
				return null;
			}
		}
	}
	/// <summary>
	/// Runs each base read step unchanged, then passes the finished object to the matching event.
	/// Because children are read inside their parent, the StartPage and PageBound handlers fire
	/// before XTokenCfgPageGeomDeserialized for the same document.
	/// </summary>
	internal class XTokenCfgPageGeomReader : XTokenCfgPageGeomSerializer.BaseReader
	{
		private XTokenCfgPageGeomDeserializedHandler xTokenCfgPageGeomDeserialized;

		private PageBoundDeserializedHandler pageBoundDeserialized;

		private StartPageDeserializedHandler startPageDeserialized;

		protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom Read4_XTokenCfgPageGeom(bool isNullable, bool checkType)
		{
			global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom xTokenCfgPageGeom = base.Read4_XTokenCfgPageGeom(isNullable, checkType);
			// Copying the delegate into a local keeps a concurrent unsubscribe from turning the
			// field null between the check and the call.
			XTokenCfgPageGeomDeserializedHandler xTokenCfgPageGeomDeserializedHandler = this.xTokenCfgPageGeomDeserialized;
			if (xTokenCfgPageGeomDeserializedHandler != null)
			{
				xTokenCfgPageGeomDeserializedHandler(xTokenCfgPageGeom);
			}
			return xTokenCfgPageGeom;
		}

		protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound Read3_PageBound(bool isNullable, bool checkType)
		{
			global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound pageBound = base.Read3_PageBound(isNullable, checkType);
			PageBoundDeserializedHandler pageBoundDeserializedHandler = this.pageBoundDeserialized;
			if (pageBoundDeserializedHandler != null)
			{
				pageBoundDeserializedHandler(pageBound);
			}
			return pageBound;
		}

		protected override global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage Read2_StartPage(bool isNullable, bool checkType)
		{
			global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage startPage = base.Read2_StartPage(isNullable, checkType);
			StartPageDeserializedHandler startPageDeserializedHandler = this.startPageDeserialized;
			if (startPageDeserializedHandler != null)
			{
				startPageDeserializedHandler(startPage);
			}
			return startPage;
		}

		/// <summary>
		/// Returns null when the document does not start with an element.
		/// </summary>
		internal global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom Read()
		{
			return (global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom)Read5_XTokenCfgPageGeom();
		}

		/// <summary>
		/// Lock-free subscription: the new combined delegate is swapped in only if the field still
		/// holds the value that was read, and otherwise the loop retries with the fresh value, so
		/// concurrent adds and removes are not lost.
		/// </summary>
		public event XTokenCfgPageGeomDeserializedHandler XTokenCfgPageGeomDeserialized
		{
			add
			{
				XTokenCfgPageGeomDeserializedHandler xTokenCfgPageGeomDeserializedHandler = this.xTokenCfgPageGeomDeserialized;
				XTokenCfgPageGeomDeserializedHandler xTokenCfgPageGeomDeserializedHandler2;
				do
				{
					xTokenCfgPageGeomDeserializedHandler2 = xTokenCfgPageGeomDeserializedHandler;
					XTokenCfgPageGeomDeserializedHandler value2 = (XTokenCfgPageGeomDeserializedHandler)Delegate.Combine(xTokenCfgPageGeomDeserializedHandler2, value);
					xTokenCfgPageGeomDeserializedHandler = System.Threading.Interlocked.CompareExchange(ref this.xTokenCfgPageGeomDeserialized, value2, xTokenCfgPageGeomDeserializedHandler2);
				}
				while ((object)xTokenCfgPageGeomDeserializedHandler != xTokenCfgPageGeomDeserializedHandler2);
			}
			remove
			{
				XTokenCfgPageGeomDeserializedHandler xTokenCfgPageGeomDeserializedHandler = this.xTokenCfgPageGeomDeserialized;
				XTokenCfgPageGeomDeserializedHandler xTokenCfgPageGeomDeserializedHandler2;
				do
				{
					xTokenCfgPageGeomDeserializedHandler2 = xTokenCfgPageGeomDeserializedHandler;
					XTokenCfgPageGeomDeserializedHandler value2 = (XTokenCfgPageGeomDeserializedHandler)Delegate.Remove(xTokenCfgPageGeomDeserializedHandler2, value);
					xTokenCfgPageGeomDeserializedHandler = System.Threading.Interlocked.CompareExchange(ref this.xTokenCfgPageGeomDeserialized, value2, xTokenCfgPageGeomDeserializedHandler2);
				}
				while ((object)xTokenCfgPageGeomDeserializedHandler != xTokenCfgPageGeomDeserializedHandler2);
			}
		}

		/// <summary>
		/// Same compare-and-swap loop as XTokenCfgPageGeomDeserialized, applied to the PageBound
		/// handler.
		/// </summary>
		public event PageBoundDeserializedHandler PageBoundDeserialized
		{
			add
			{
				PageBoundDeserializedHandler pageBoundDeserializedHandler = this.pageBoundDeserialized;
				PageBoundDeserializedHandler pageBoundDeserializedHandler2;
				do
				{
					pageBoundDeserializedHandler2 = pageBoundDeserializedHandler;
					PageBoundDeserializedHandler value2 = (PageBoundDeserializedHandler)Delegate.Combine(pageBoundDeserializedHandler2, value);
					pageBoundDeserializedHandler = System.Threading.Interlocked.CompareExchange(ref this.pageBoundDeserialized, value2, pageBoundDeserializedHandler2);
				}
				while ((object)pageBoundDeserializedHandler != pageBoundDeserializedHandler2);
			}
			remove
			{
				PageBoundDeserializedHandler pageBoundDeserializedHandler = this.pageBoundDeserialized;
				PageBoundDeserializedHandler pageBoundDeserializedHandler2;
				do
				{
					pageBoundDeserializedHandler2 = pageBoundDeserializedHandler;
					PageBoundDeserializedHandler value2 = (PageBoundDeserializedHandler)Delegate.Remove(pageBoundDeserializedHandler2, value);
					pageBoundDeserializedHandler = System.Threading.Interlocked.CompareExchange(ref this.pageBoundDeserialized, value2, pageBoundDeserializedHandler2);
				}
				while ((object)pageBoundDeserializedHandler != pageBoundDeserializedHandler2);
			}
		}

		/// <summary>
		/// Same compare-and-swap loop as the other events, applied to the StartPage handler.
		/// </summary>
		public event StartPageDeserializedHandler StartPageDeserialized
		{
			add
			{
				StartPageDeserializedHandler startPageDeserializedHandler = this.startPageDeserialized;
				StartPageDeserializedHandler startPageDeserializedHandler2;
				do
				{
					startPageDeserializedHandler2 = startPageDeserializedHandler;
					StartPageDeserializedHandler value2 = (StartPageDeserializedHandler)Delegate.Combine(startPageDeserializedHandler2, value);
					startPageDeserializedHandler = System.Threading.Interlocked.CompareExchange(ref this.startPageDeserialized, value2, startPageDeserializedHandler2);
				}
				while ((object)startPageDeserializedHandler != startPageDeserializedHandler2);
			}
			remove
			{
				StartPageDeserializedHandler startPageDeserializedHandler = this.startPageDeserialized;
				StartPageDeserializedHandler startPageDeserializedHandler2;
				do
				{
					startPageDeserializedHandler2 = startPageDeserializedHandler;
					StartPageDeserializedHandler value2 = (StartPageDeserializedHandler)Delegate.Remove(startPageDeserializedHandler2, value);
					startPageDeserializedHandler = System.Threading.Interlocked.CompareExchange(ref this.startPageDeserialized, value2, startPageDeserializedHandler2);
				}
				while ((object)startPageDeserializedHandler != startPageDeserializedHandler2);
			}
		}
	}
	/// <summary>
	/// Adds a typed Write so callers can pass the configuration object without casting to object.
	/// </summary>
	internal class XTokenCfgPageGeomWriter : XTokenCfgPageGeomSerializer.BaseWriter
	{
		internal void Write(global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom value)
		{
			Write5_XTokenCfgPageGeom(value);
		}
	}
}
