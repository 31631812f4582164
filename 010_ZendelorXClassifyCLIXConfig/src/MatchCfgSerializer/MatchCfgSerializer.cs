/*
 * Converts between XML documents whose root is a MatchCfg element in the MatchCfg schema namespace
 * and the MatchCfg object graph. That graph is a classifier collection of Classifier entries, each
 * with an optional Id attribute and Engine and Use child elements. MatchCfgSerializer picks a
 * reader or writer: one passed to its constructor wins, otherwise the base class builds a fresh
 * BaseReader or BaseWriter. Serialize and Deserialize cast that object and call the top-level
 * Write4 or Read4 method, which descends one element at a time. XmlSerializerContract exposes the
 * same reader, writer and serializer through lookup tables keyed by one type-and-element string.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchCfgSerializer {
	using System.Xml;
	using System.Xml.Serialization;
	using System;
	using System.Collections;

	/// <summary>
	/// Supplies the default reader and writer; each call returns a new instance, so no parse or
	/// write state carries over between operations.
	/// </summary>
	abstract class MatchCfgSerializerBase : XmlSerializer {
    protected override XmlSerializationReader CreateReader() {
        return new MatchCfgSerializer.BaseReader();
    }
    protected override XmlSerializationWriter CreateWriter() {
        return new MatchCfgSerializer.BaseWriter();
    }
	}


	sealed class MatchCfgSerializer : MatchCfgSerializerBase {
		/// <summary>
		/// Optional replacements for the default reader and writer; a null field makes CreateReader
		/// or CreateWriter fall back to the base class factory.
		/// </summary>
		MatchCfgReader _reader = null;
		MatchCfgWriter _writer = null;

		/// <summary>
		/// Leaves both overrides null, so this serializer always uses a new BaseReader and
		/// BaseWriter.
		/// </summary>
		public MatchCfgSerializer () {
		}
		public MatchCfgSerializer (MatchCfgReader reader) {
			_reader = reader;
		}
		public MatchCfgSerializer (MatchCfgWriter writer) {
			_writer = writer;
		}
		public MatchCfgSerializer (MatchCfgReader reader, MatchCfgWriter writer) {
			_reader = reader;
			_writer = writer;
		}

		protected override XmlSerializationReader CreateReader() {
			if (_reader != null) {
				return _reader;
			} else {
				return base.CreateReader();
			}
		}
		protected override XmlSerializationWriter CreateWriter() {
			if (_writer != null) {
				return _writer;
			} else {
				return base.CreateWriter();
			}
		}


		/// <summary>
		/// Tests only the name and namespace of the first element the reader reaches; the rest of
		/// the document is not checked here.
		/// </summary>
		public override bool CanDeserialize (XmlReader xmlReader) {
			return xmlReader.IsStartElement("MatchCfg", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd");
		}

		/// <summary>
		/// The writer is cast to BaseWriter, so a writer given to the constructor must derive from
		/// BaseWriter or this throws InvalidCastException.
		/// </summary>
		protected override void Serialize(object objectToSerialize, XmlSerializationWriter writer) {
			((BaseWriter)writer).Write4_MatchCfg(objectToSerialize);
		}

		protected override object Deserialize(XmlSerializationReader reader) {
			// Same rule on the read side: a supplied reader must be a BaseReader.
			return ((BaseReader)reader).Read4_MatchCfg();
		}

		internal class BaseWriter : XmlSerializationWriter {
			/// <summary>
			/// A null root is still written, as an empty MatchCfg element, so the output is always
			/// a well-formed document with one root.
			/// </summary>
			protected internal void Write4_MatchCfg(object o) {
				WriteStartDocument();
				if (o == null) {
					WriteEmptyTag("MatchCfg", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd");
					return;
				}
				TopLevelElement();
				Write3_MatchCfg("MatchCfg", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd", ((Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)o), false, false);
			}

			/// <summary>
			/// With needType false only an object of exactly the MatchCfg type is accepted; a
			/// subclass throws through CreateUnknownTypeException. A null object with isNullable
			/// false writes nothing.
			/// </summary>
			void Write3_MatchCfg(string n, string ns, Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg o, bool isNullable, bool needType) {
				if ((object)(o) == null) {
					if (isNullable) WriteNullTagLiteral(n, ns);
					return;
				}
				if (!needType) {
					System.Type t = o.GetType();
					if (t == typeof(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)) {
					}
					else {
						throw CreateUnknownTypeException(o);
					}
				}

				WriteStartElement(n, ns, o, false, null);
				if (needType) WriteXsiType("MatchCfg", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd");
				// Classifier elements are written in collection order; a null collection yields a
				// MatchCfg element with no children, and a null entry writes nothing because
				// Write2 gets isNullable false.
				Zendelor.XClassify.CLIX.Config.MatchCfg.ClassifierCollection a_0 = ((Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)o).__ClassifierCollection;
				if (a_0 != null) {
					for (int ai = 0; ai < ((ICollection)a_0).Count; ai++) {
						Write2_Classifier("Classifier", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd", a_0[ai], false, false);
					}
				}
				WriteEndElement(o);
			}

			/// <summary>
			/// Follows the same exact-type and null rules as Write3_MatchCfg, but for one
			/// Classifier.
			/// </summary>
			void Write2_Classifier(string n, string ns, Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier o, bool isNullable, bool needType) {
				if ((object)(o) == null) {
					if (isNullable) WriteNullTagLiteral(n, ns);
					return;
				}
				if (!needType) {
					System.Type t = o.GetType();
					if (t == typeof(Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)) {
					}
					else {
						throw CreateUnknownTypeException(o);
					}
				}

				WriteStartElement(n, ns, o, false, null);
				if (needType) WriteXsiType("Classifier", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd");
				// Id is written as an attribute with an empty namespace only when __IdSpecified is
				// set; XmlConvert gives invariant digits, for example 3 becomes "3".
				if (((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__IdSpecified) {
					WriteAttribute("Id", @"", System.Xml.XmlConvert.ToString(((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__Id));
				}
				if (((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__IdSpecified) {
				}
				WriteElementString("Engine", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd", ((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__Engine);
				// Use is written only when __UseSpecified is set, as "true" or "false".
				if (((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__UseSpecified) {
					WriteElementStringRaw("Use", "http://schema.zendelor.de/xclassify/config/MatchCfg.xsd", System.Xml.XmlConvert.ToString(((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__Use));
				}
				WriteEndElement(o);
			}

			protected override void InitCallbacks() {
			}
		}

		internal class BaseReader : XmlSerializationReader {
			/// <summary>
			/// Returns null without reading when the first content node is not an element. A root
			/// element with the wrong name or namespace throws.
			/// </summary>
			protected internal object Read4_MatchCfg() {
				object o = null;
				Reader.MoveToContent();
				if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
					if (Reader.LocalName == id1_MatchCfg && Reader.NamespaceURI == id2_Item) {
						o = Read3_MatchCfg(false, true);
					}
					else {
						throw CreateUnknownNodeException();
					}
				}
				else {
					UnknownNode(null, @"http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:MatchCfg");
				}
				return (object)o;
			}

			/// <summary>
			/// Accepts an xsi:type only if it is absent or names MatchCfg in the schema namespace.
			/// Attributes other than xmlns declarations are passed to UnknownNode. An empty
			/// MatchCfg element returns an object whose classifier collection is empty but not
			/// null.
			/// </summary>
			protected virtual Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg Read3_MatchCfg(bool isNullable, bool checkType) {
				System.Xml.XmlQualifiedName t = checkType ? GetXsiType() : null;
				bool wrappedNull = false;

				if (isNullable) {
					wrappedNull = ReadNull();
				}

				if (checkType) {
					if (!(t == null || (t.Name == id1_MatchCfg && t.Namespace == id2_Item))) {
						throw CreateUnknownTypeException(t);
					}
				}
				if (wrappedNull) {
					return null;
				}

				Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg o = new Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg();
				if (((Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)o).__ClassifierCollection == null) ((Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)o).__ClassifierCollection = new Zendelor.XClassify.CLIX.Config.MatchCfg.ClassifierCollection();
				Zendelor.XClassify.CLIX.Config.MatchCfg.ClassifierCollection a_0_0 = (Zendelor.XClassify.CLIX.Config.MatchCfg.ClassifierCollection)((Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)o).__ClassifierCollection;
				bool[] paramsRead = new bool[1];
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
				int whileIterations0 = 0;
				int readerCount0 = ReaderCount;
				// Stops at the MatchCfg end tag or at end of input; CheckReaderCount at the bottom
				// guards against a pass that leaves the reader where it was.
				while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
						// Matching Classifier elements are appended in document order; any other
						// element or node goes to UnknownNode.
						if (Reader.LocalName == id3_Classifier && Reader.NamespaceURI == id2_Item) {
							if (a_0_0 == null) Reader.Skip(); else a_0_0.Add(Read2_Classifier(false, true));
						}
						else {
							UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:Classifier");
						}
					}
					else {
					UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:Classifier");
					}
					Reader.MoveToContent();
					CheckReaderCount(ref whileIterations0, ref readerCount0);
				}
				ReadEndElement();
				return o;
			}

			/// <summary>
			/// The Id attribute must be unqualified and is parsed with XmlConvert.ToInt32, which
			/// throws on text such as "3.5". The paramsRead slots make only the first Engine and
			/// the first Use count; a repeated one goes to UnknownNode. Example: Classifier with
			/// Id="3", Engine "x" and Use "1" gives __Id 3, __Engine "x", __Use true and both
			/// Specified flags true.
			/// </summary>
			protected virtual Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier Read2_Classifier(bool isNullable, bool checkType) {
				System.Xml.XmlQualifiedName t = checkType ? GetXsiType() : null;
				bool wrappedNull = false;

				if (isNullable) {
					wrappedNull = ReadNull();
				}

				if (checkType) {
					if (!(t == null || (t.Name == id3_Classifier && t.Namespace == id2_Item))) {
						throw CreateUnknownTypeException(t);
					}
				}

				if (wrappedNull) {
					return null;
				}

				Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier o = new Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier();
				bool[] paramsRead = new bool[3];

				while (Reader.MoveToNextAttribute()) {
					// Reference comparison works because the reader's NameTable hands back the
					// same string instances that InitIDs stored.
					if (!paramsRead[0] && ((object)Reader.LocalName == (object)id4_Id && (object)Reader.NamespaceURI == (object)id5_Item)) {
						o.__Id = System.Xml.XmlConvert.ToInt32(Reader.Value);
						((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__IdSpecified = true;
						paramsRead[0] = true;
					}
					else if (!IsXmlnsAttribute(Reader.Name)) {
						UnknownNode(o, @":Id");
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
						if (!paramsRead[1] && ((object)Reader.LocalName == (object)id6_Engine && (object)Reader.NamespaceURI == (object)id2_Item)) {
							o.__Engine = Reader.ReadElementString();
							paramsRead[1] = true;
						}
						else if (!paramsRead[2] && ((object)Reader.LocalName == (object)id7_Use && (object)Reader.NamespaceURI == (object)id2_Item)) {
							// XmlConvert.ToBoolean accepts "true", "false", "1" and "0", with
							// surrounding whitespace; any other text throws.
							o.__Use = System.Xml.XmlConvert.ToBoolean(Reader.ReadElementString());
							((Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier)o).__UseSpecified = true;
							paramsRead[2] = true;
						}
						else {
							UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:Engine, http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:Use");
						}
					}
					else {
						UnknownNode(o, @"http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:Engine, http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:Use");
					}
					Reader.MoveToContent();
					CheckReaderCount(ref whileIterations1, ref readerCount1);
				}
				ReadEndElement();

				return o;
			}

			protected override void InitCallbacks() {
			}


			/// <summary>
			/// Puts every name the reader compares against into the reader's NameTable. The empty
			/// string stands for the namespace of unqualified attributes.
			/// </summary>
			protected override void InitIDs() {
				id4_Id = Reader.NameTable.Add(@"Id");
				id6_Engine = Reader.NameTable.Add(@"Engine");
				id1_MatchCfg = Reader.NameTable.Add(@"MatchCfg");
				id3_Classifier = Reader.NameTable.Add(@"Classifier");
				id5_Item = Reader.NameTable.Add(@"");
				id7_Use = Reader.NameTable.Add(@"Use");
				id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/xclassify/config/MatchCfg.xsd");
			}
			string id4_Id;
			string id6_Engine;
			string id1_MatchCfg;
			string id3_Classifier;
			string id5_Item;
			string id7_Use;
			string id2_Item;
		}

		/// <summary>
		/// Each Reader and Writer access builds a new instance, while the three tables are built
		/// once on first access and then reused.
		/// </summary>
		internal class XmlSerializerContract : XmlSerializerImplementation {
			public override XmlSerializationReader Reader {
			get { return new MatchCfgSerializer.BaseReader(); }
			}

			public override XmlSerializationWriter Writer {
				get { return new MatchCfgSerializer.BaseWriter(); }
			}

			public override Hashtable ReadMethods {
				get {
					if (readMethods == null) {
						Hashtable _tmp = new Hashtable();
						_tmp[@"Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg:http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:MatchCfg:False:"] = "Read4_MatchCfg";
						// The second null check keeps a table that another thread may have stored
						// in the meantime, so every caller ends up sharing one table.
						if (readMethods == null) readMethods = _tmp;
					}
					return readMethods;
				}
			}

			public override Hashtable WriteMethods {
				get {
					if (writeMethods == null) {
						Hashtable _tmp = new Hashtable();
						_tmp[@"Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg:http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:MatchCfg:False:"] = "Write4_MatchCfg";
						if (writeMethods == null) writeMethods = _tmp;
					}
					return writeMethods;
				}
			}

			public override Hashtable TypedSerializers {
				get {
					if (typedSerializers == null) {
						Hashtable _tmp = new Hashtable();
						_tmp.Add(@"Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg:http://schema.zendelor.de/xclassify/config/MatchCfg.xsd:MatchCfg:False:", new MatchCfgSerializer());
						if (typedSerializers == null) typedSerializers = _tmp;
					}
					return typedSerializers;
				}
			}

			/// <summary>
			/// Only the exact MatchCfg type is supported; GetSerializer below returns null for any
			/// other type, subclasses included.
			/// </summary>
			public override bool CanSerialize(System.Type type) {
      if (type == typeof(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)) return true;
				return false;
			}

			public override XmlSerializer GetSerializer(System.Type type) {
      if (type == typeof(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)) return new MatchCfgSerializer();
				return null;
			}
			private System.Collections.Hashtable readMethods = null;
			private System.Collections.Hashtable writeMethods = null;
			private System.Collections.Hashtable typedSerializers = null;
		}
	}
}
