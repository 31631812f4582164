/*
 * Turns a ClusterCfg object into XML and back, for a root element named ClusterCfg in the schema
 * namespace. Deserialize and Serialize go through BaseReader.Read3_ClusterCfg and
 * BaseWriter.Write3_ClusterCfg. These top-level methods dispatch to the Read2/Write2 workers. The
 * workers map four optional child elements (ClassUsage, ClusterMinSize, MaxClusterCount and
 * MaxPages) to and from the object's fields and their Specified flags. A caller can pass a
 * ClusterCfgReader or ClusterCfgWriter to the constructors so that its overrides and events run;
 * otherwise new base instances come from ClusterCfgSerializerBase. XmlSerializerContract exposes
 * the same reader, writer and serializer through type-keyed lookup tables.
 */
namespace Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer {
	using System;
	using System.Xml;
	using System.Xml.Serialization;
	using System.Collections;
	using System.Xml.Serialization.Advanced;
    using Zendelor.XClassify.CLIX.Config.ClusterCfg;

    internal sealed class ClusterCfgSerializer : ClusterCfgSerializerBase {
		
		/// <summary>
		/// Injected reader and writer; when null, CreateReader and CreateWriter fall back to new
		/// base instances.
		/// </summary>
		private ClusterCfgReader _reader;
		private ClusterCfgWriter _writer;

		/// <summary>
		/// Moves to content and checks only the name and namespace of the start element; the body
		/// is not inspected.
		/// </summary>
		override public bool CanDeserialize(XmlReader xmlReader) {
			return xmlReader.IsStartElement(@"ClusterCfg", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd");
		}

		public ClusterCfgSerializer() 
			: base() {
		}

		public ClusterCfgSerializer(ClusterCfgReader reader) 
			: base() {
			_reader = reader;
		}

		public ClusterCfgSerializer(ClusterCfgWriter writer) 
			: base() {
			_writer = writer;
		}

		public ClusterCfgSerializer(ClusterCfgReader reader, ClusterCfgWriter writer) 
			: base() {
			_reader = reader;
			_writer = writer;
		}

		/// <summary>
		/// When a reader was injected, the same instance is returned on every call, so it is reused
		/// across Deserialize calls and its event subscribers fire each time.
		/// </summary>
		override protected XmlSerializationReader CreateReader() {
			if (_reader != null) return _reader;
				else return base.CreateReader();
		}

		protected override XmlSerializationWriter CreateWriter() {
			if (_writer != null) return _writer;
				else return base.CreateWriter();
		}

		/// <summary>
		/// Casts to BaseWriter, so whatever CreateWriter returns must derive from it.
		/// </summary>
		protected override void Serialize(object objectToSerialize, XmlSerializationWriter writer) {
			((BaseWriter)writer).Write3_ClusterCfg(objectToSerialize);
		}

		/// <summary>
		/// Casts to BaseReader, so whatever CreateReader returns must derive from it.
		/// </summary>
		protected override object Deserialize(XmlSerializationReader reader) {
			return ((BaseReader)reader).Read3_ClusterCfg();
		}

		internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {

			/// <summary>
			/// A null object is still written, as an empty ClusterCfg element, rather than as
			/// nothing; a non-null object is written without xsi:type.
			/// </summary>
			protected internal void Write3_ClusterCfg(object o) {
				this.WriteStartDocument();
				if ((o == null)) {
					this.WriteEmptyTag(@"ClusterCfg", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd");
					return;
				}
				this.TopLevelElement();
				this.Write2_ClusterCfg(@"ClusterCfg", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd", ((Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg)(o)), false, false);
			}

			/// <summary>
			/// isNullable decides whether a null writes an xsi:nil element or nothing at all.
			/// needType decides whether xsi:type is emitted.
			/// </summary>
			private void Write2_ClusterCfg(string n, string ns, Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg o, bool isNullable, bool needType) {
				if ((o == null)) {
					if (isNullable) this.WriteNullTagLiteral(n, ns);
					return;
				}
				// Without a type hint only the exact ClusterCfg type can be written; a subclass
				// instance throws an unknown-type exception.
				if (!needType) {
					System.Type t = o.GetType();
					if ((t == typeof(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg))) {
					}
					else {
						throw this.CreateUnknownTypeException(o);
					}
				}
				this.WriteStartElement(n, ns, ((object)(o)), false, null);
				if ((needType != false)) this.WriteXsiType(@"ClusterCfg", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd");
				// Each child element is written only when its Specified flag is true, so an unset
				// value is left out rather than written as 0 or false. The writer uses this fixed
				// order, while the reader accepts the elements in any order.
				if ((o.__ClassUsageSpecified == true)) {
					// XmlConvert gives culture-independent text, for example true becomes "true"
					// and 42 becomes "42".
					this.WriteElementStringRaw(@"ClassUsage", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd", System.Xml.XmlConvert.ToString(((System.Boolean)(o.__ClassUsage))));
				}
				if ((o.__ClusterMinSizeSpecified == true)) {
					this.WriteElementStringRaw(@"ClusterMinSize", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd", System.Xml.XmlConvert.ToString(((System.UInt32)(o.__ClusterMinSize))));
				}
				if ((o.__MaxClusterCountSpecified == true)) {
					this.WriteElementStringRaw(@"MaxClusterCount", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd", System.Xml.XmlConvert.ToString(((System.UInt32)(o.__MaxClusterCount))));
				}
				if ((o.__MaxPagesSpecified == true)) {
					this.WriteElementStringRaw(@"MaxPages", @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd", System.Xml.XmlConvert.ToString(((System.UInt32)(o.__MaxPages))));
				}
				this.WriteEndElement(o);
			}

			protected override void InitCallbacks() {
			}
		}

		/// <summary>
		/// All name checks below compare against the id fields, which InitIDs fills from the
		/// reader's NameTable before reading; until then they are null and no name would match.
		/// </summary>
		internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {

			/// <summary>
			/// Schema namespace URI that every element check requires.
			/// </summary>
			private string id2_Item;

			private string id3_ClassUsage;

			private string id1_ClusterCfg;

			private string id6_MaxPages;

			private string id4_ClusterMinSize;

			private string id5_MaxClusterCount;

			/// <summary>
			/// Top-level entry point. It skips whitespace and comments, parses a ClusterCfg element
			/// in the schema namespace with type checking on, and throws on any other element. A
			/// non-element node is passed to UnknownNode and yields null.
			/// </summary>
			protected internal object Read3_ClusterCfg() {
				object o = null;
				this.Reader.MoveToContent();
				if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
					if (((this.Reader.LocalName == id1_ClusterCfg) 
								&& (this.Reader.NamespaceURI == id2_Item))) {
						o = this.Read2_ClusterCfg(false, true);
					}
					else {
						throw this.CreateUnknownNodeException();
					}
				}
				else {
					this.UnknownNode(((object)(null)), @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClusterCfg");
				}
				return ((object)(o));
			}

			protected virtual Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg Read2_ClusterCfg(bool isNullable, bool checkType) {
				// The xsi:type attribute must be read while the reader is still on the start tag,
				// before the attribute loop below moves it.
				System.Xml.XmlQualifiedName xsiType = ((checkType ? this.GetXsiType() : null));
				bool isNull = false;
				if ((isNullable == true)) isNull = this.ReadNull();
				// A missing xsi:type, or one naming ClusterCfg in the schema namespace, passes;
				// any other type throws.
				if ((checkType == true)) {
					if (((xsiType == null) 
								|| ((xsiType.Name == id1_ClusterCfg) 
								&& (xsiType.Namespace == id2_Item)))) {
					}
					else {
						throw this.CreateUnknownTypeException(xsiType);
					}
				}
				if ((isNull == true)) {
					return null;
				}
				Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg o = new Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg();
				// One flag per child element, in the order ClassUsage, ClusterMinSize,
				// MaxClusterCount, MaxPages. Once a flag is set, a repeated element falls through
				// to UnknownNode instead of overwriting the first value.
				bool[] paramsRead = new bool[4];
				// No attributes are mapped; anything other than a namespace declaration goes to
				// UnknownNode.
				while (this.Reader.MoveToNextAttribute()) {
					if (!this.IsXmlnsAttribute(this.Reader.Name)) {
						this.UnknownNode(o);
					}
				}
				// Returns to the start tag so that IsEmptyElement and ReadStartElement see the
				// element itself, not its last attribute.
				this.Reader.MoveToElement();
				// An element written as <ClusterCfg/> yields an object with all four Specified
				// flags false.
				if (this.Reader.IsEmptyElement) {
					this.Reader.Skip();
					return o;
				}
				this.Reader.ReadStartElement();
				this.Reader.MoveToContent();
				int whileIterations0 = 0;
				int readerCount0 = this.ReaderCount;
				// The loop stops at the closing tag or at end of input, and children may arrive in
				// any order.
				while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
							&& (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
					if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
						if (((paramsRead[0] == false) 
									&& ((this.Reader.LocalName == id3_ClassUsage) 
									&& (this.Reader.NamespaceURI == id2_Item)))) {
							o.__ClassUsageSpecified = true;
							// ReadElementString consumes the whole child element. ToBoolean
							// accepts true, false, 1 or 0 and throws on anything else.
							o.__ClassUsage = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
							paramsRead[0] = true;
						}
						else if (((paramsRead[1] == false) 
									&& ((this.Reader.LocalName == id4_ClusterMinSize) 
									&& (this.Reader.NamespaceURI == id2_Item)))) {
							o.__ClusterMinSizeSpecified = true;
							// ToUInt32 throws on text such as -1 or 4294967296 that is outside 0
							// to 4294967295. The Specified flag is already true at that point, but
							// the exception ends the read.
							o.__ClusterMinSize = System.Xml.XmlConvert.ToUInt32(this.Reader.ReadElementString());
							paramsRead[1] = true;
						}
						else if (((paramsRead[2] == false) 
									&& ((this.Reader.LocalName == id5_MaxClusterCount) 
									&& (this.Reader.NamespaceURI == id2_Item)))) {
							o.__MaxClusterCountSpecified = true;
							o.__MaxClusterCount = System.Xml.XmlConvert.ToUInt32(this.Reader.ReadElementString());
							paramsRead[2] = true;
						}
						else if (((paramsRead[3] == false) 
									&& ((this.Reader.LocalName == id6_MaxPages) 
									&& (this.Reader.NamespaceURI == id2_Item)))) {
							o.__MaxPagesSpecified = true;
							o.__MaxPages = System.Xml.XmlConvert.ToUInt32(this.Reader.ReadElementString());
							paramsRead[3] = true;
						}
						else {
							// Unexpected elements, including repeats, are reported with the list
							// of expected qualified names.
							this.UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClassUsage, http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClusterMinSize, http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:MaxClusterCount, http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:MaxPages");
						}
					}
					else {
						// Text and other non-element content inside ClusterCfg is reported the
						// same way.
						this.UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClassUsage, http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClusterMinSize, http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:MaxClusterCount, http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:MaxPages");
					}
					this.Reader.MoveToContent();
					// Stops with an error if a pass consumed no input, rather than looping
					// forever.
					this.CheckReaderCount(ref whileIterations0, ref readerCount0);
				}
				// Consumes the closing ClusterCfg tag.
				this.ReadEndElement();
				return o;
			}

			protected override void InitCallbacks() {
			}

			/// <summary>
			/// Called by the serialization framework before any Read method runs; each name is
			/// added once to the reader's NameTable.
			/// </summary>
			protected override void InitIDs() {
				this.id2_Item = this.Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd");
				this.id3_ClassUsage = this.Reader.NameTable.Add(@"ClassUsage");
				this.id1_ClusterCfg = this.Reader.NameTable.Add(@"ClusterCfg");
				this.id6_MaxPages = this.Reader.NameTable.Add(@"MaxPages");
				this.id4_ClusterMinSize = this.Reader.NameTable.Add(@"ClusterMinSize");
				this.id5_MaxClusterCount = this.Reader.NameTable.Add(@"MaxClusterCount");
			}
		}

		/// <summary>
		/// Lookup tables for the XML serialization infrastructure. Each is keyed by a string that
		/// joins the type name, namespace, element name and nullability, and maps that key to
		/// method names or to a serializer for ClusterCfg.
		/// </summary>
		internal class XmlSerializerContract : global::System.Xml.Serialization.XmlSerializerImplementation {
			
			private System.Collections.Hashtable readMethods = null;
			
			private System.Collections.Hashtable writeMethods = null;

			private System.Collections.Hashtable typedSerializers = null;

			public override XmlSerializationReader Reader { 
				get {
					// Each access returns a new BaseReader, never an injected ClusterCfgReader, so
					// reader events do not fire on this path.
					return new BaseReader();
				}
			}
			
			public override XmlSerializationWriter Writer { 
				get {
					return new BaseWriter();
				}
			}
			
			public override System.Collections.Hashtable ReadMethods { 
				get {
					// The table is built in a temporary and assigned only if the field is still
					// null. Concurrent callers may each build one, but only one of them is kept.
					// WriteMethods and TypedSerializers follow the same pattern.
					if ((this.readMethods == null)) { 
						System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
						_tmp[@"Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg:http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClusterCfg:False:"] = @"Read3_ClusterCfg";
						if ((this.readMethods == null)) { 
							this.readMethods = _tmp;
						}
					}
					return this.readMethods;
				}
			}
			
			public override System.Collections.Hashtable WriteMethods { 
				get {
					if ((this.writeMethods == null)) { 
						System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
						_tmp[@"Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg:http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClusterCfg:False:"] = @"Write3_ClusterCfg";
						if ((this.writeMethods == null)) { 
							this.writeMethods = _tmp;
						}
					}
					return this.writeMethods;
				}
			}

			public override System.Collections.Hashtable TypedSerializers { 
				get {
					if ((this.typedSerializers == null)) { 
						System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
						_tmp.Add(@"Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg:http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd:ClusterCfg:False:", new ClusterCfgSerializer());
						if ((this.typedSerializers == null)) { 
							this.typedSerializers = _tmp;
						}
					}
					return this.typedSerializers;
				}
			}

			/// <summary>
			/// Only the exact ClusterCfg type is supported; derived types return false.
			/// </summary>
			public override System.Boolean CanSerialize(System.Type type) {
				if ((type == typeof(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg))) return true;
				return false;
			}

			public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
				// The returned serializer has no injected reader or writer; any other type gets
				// null.
				if ((type == typeof(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg))) return new ClusterCfgSerializer();
				return null;
			}
		}
	}
}
