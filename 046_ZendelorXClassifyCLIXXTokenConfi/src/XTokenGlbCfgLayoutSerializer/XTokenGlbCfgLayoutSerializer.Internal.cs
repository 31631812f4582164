/*
 * Implements a hand-wired XmlSerializer for the XTokenGlbCfgLayout object, mapping it to one root
 * element with StartPage, PageBound and Mode children. The serializer class hands out either an
 * injected reader or writer, or whatever its base supplies, then casts it to BaseReader or
 * BaseWriter to do the work. BaseReader accepts the children in any order, each at most once, and
 * sets the matching Specified flags. XTokenGlbCfgLayoutReader raises an event after each object is
 * built, and XmlSerializerContract exposes the same type-to-method mapping through the framework's
 * XmlSerializerImplementation lookups.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayoutSerializer {
  using XTokenGlbCfgLayout = Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout.XTokenGlbCfgLayout;

  internal sealed class XTokenGlbCfgLayoutSerializer : XTokenGlbCfgLayoutSerializerBase {
    public XTokenGlbCfgLayoutSerializer() {
    }

    /// <summary>
    /// Passing a reader lets the caller subscribe to its deserialized event before Deserialize
    /// runs; CreateReader then returns this same instance each time.
    /// </summary>
    public XTokenGlbCfgLayoutSerializer(XTokenGlbCfgLayoutReader reader) {
      _reader = reader;
    }

    public XTokenGlbCfgLayoutSerializer(XTokenGlbCfgLayoutWriter writer) {
      _writer = writer;
    }

    public XTokenGlbCfgLayoutSerializer(XTokenGlbCfgLayoutReader reader, XTokenGlbCfgLayoutWriter writer) {
      _reader = reader;
      _writer = writer;
    }

    protected override XmlSerializationReader CreateReader() {
      return _reader != null ? _reader : base.CreateReader();
    }

    protected override XmlSerializationWriter CreateWriter() {
	    return _writer != null ? _writer : base.CreateWriter();
    }

    /// <summary>
    /// XmlReader.IsStartElement moves to content first, then checks both the local name and the
    /// namespace, so a root with the right name in another namespace yields false.
    /// </summary>
    public override bool CanDeserialize(System.Xml.XmlReader xmlReader) {
      return xmlReader.IsStartElement("XTokenGlbCfgLayout", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd");
    }

    /// <summary>
    /// The cast requires CreateWriter to have produced a BaseWriter or a subclass; anything else
    /// throws InvalidCastException.
    /// </summary>
    protected override void Serialize(object objectToSerialize, XmlSerializationWriter writer) {
      ((XTokenGlbCfgLayoutSerializer.BaseWriter)writer).Write3_XTokenGlbCfgLayout(objectToSerialize);
    }

    protected override object Deserialize(XmlSerializationReader reader) {
      return ((XTokenGlbCfgLayoutSerializer.BaseReader)reader).Read3_XTokenGlbCfgLayout();
    }

    private XTokenGlbCfgLayoutReader _reader = null;

    private XTokenGlbCfgLayoutWriter _writer = null;

    /// <summary>
    /// These lookup tables are used by the XmlSerializer infrastructure. Each key joins type name,
    /// namespace, element name and nullability with colons, and the same key appears in all three
    /// tables.
    /// </summary>
    internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation {
      public override System.Xml.Serialization.XmlSerializationReader Reader {
        get { return new XTokenGlbCfgLayoutSerializer.BaseReader(); }
      }

      public override System.Xml.Serialization.XmlSerializationWriter Writer {
        get { return new XTokenGlbCfgLayoutSerializer.BaseWriter(); }
      }

      public override Hashtable ReadMethods {
        get {
          // Built lazily without a lock. The null check is repeated after building, and any table
          // built here holds the same single entry.
          if (readMethods == null) {
            Hashtable _tmp = new Hashtable();
            _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout.XTokenGlbCfgLayout:http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:XTokenGlbCfgLayout:False:"] = "Read3_XTokenGlbCfgLayout";
            if (readMethods == null)
              readMethods = _tmp;
          }
          return readMethods;
        }
      }

      public override Hashtable WriteMethods {
        get {
          if (writeMethods == null) {
            Hashtable _tmp = new Hashtable();
            _tmp["Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout.XTokenGlbCfgLayout:http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:XTokenGlbCfgLayout:False:"] = "Write3_XTokenGlbCfgLayout";
            if (writeMethods == null)
              writeMethods = _tmp;
          }
          return writeMethods;
        }
      }

      public override Hashtable TypedSerializers {
        get {
          if (typedSerializers == null) {
            Hashtable _tmp = new Hashtable();
            _tmp.Add("Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout.XTokenGlbCfgLayout:http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:XTokenGlbCfgLayout:False:", new XTokenGlbCfgLayoutSerializer());
            if (typedSerializers == null)
              typedSerializers = _tmp;
          }
          return typedSerializers;
        }
      }

      /// <summary>
      /// The type is compared with ==, so subclasses of XTokenGlbCfgLayout are not serializable
      /// here, and GetSerializer returns null for them.
      /// </summary>
      public override bool CanSerialize(System.Type type) {
        return type == typeof(XTokenGlbCfgLayout);
      }

      public override XmlSerializer GetSerializer(System.Type type) {
        if (type == typeof(XTokenGlbCfgLayout))
          return new XTokenGlbCfgLayoutSerializer();
        return null;
      }
      private Hashtable readMethods = null;

      private Hashtable writeMethods = null;

      private Hashtable typedSerializers = null;
    }

    internal class BaseWriter : XmlSerializationWriter {
      /// <summary>
      /// A null object becomes an empty root tag. Otherwise the root is written with needType
      /// false, so a subclass instance is rejected by the type check below instead of receiving an
      /// xsi:type.
      /// </summary>
      protected internal void Write3_XTokenGlbCfgLayout(System.Object o) {
        WriteStartDocument();
        if ((object)o == null) {
          WriteEmptyTag("XTokenGlbCfgLayout", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd");
          return;
        }
        TopLevelElement();
        Write2_XTokenGlbCfgLayout("XTokenGlbCfgLayout", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd", ((XTokenGlbCfgLayout)o), false, false);
      }

      private void Write2_XTokenGlbCfgLayout(string n, string ns, XTokenGlbCfgLayout o, bool isNullable, bool needType) {
        if ((object)o == null) {
          if (isNullable) WriteNullTagLiteral(n, ns);
          return;
        }
        if (!needType) {
          System.Type t = o.GetType();
          if (t != typeof(XTokenGlbCfgLayout)) {
            throw CreateUnknownTypeException(o);
          }
        }

        WriteStartElement(n, ns, o, false, null);

        if (needType) WriteXsiType("XTokenGlbCfgLayout", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd");

        // StartPage and PageBound are written only when their flags are set. XmlConvert makes the
        // text culture-independent, so 12 becomes "12" and -1 becomes "-1".
        if (o.__StartPageSpecified) {
          WriteElementStringRaw("StartPage", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)o.__StartPage)));
        }

        if (o.__PageBoundSpecified) {
          WriteElementStringRaw("PageBound", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd", System.Xml.XmlConvert.ToString((System.Int32)((System.Int32)o.__PageBound)));
        }

        // Mode has no Specified flag and goes through WriteElementString, which escapes its text,
        // unlike the raw writes used for the numbers.
        WriteElementString("Mode", "http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd", ((System.String)o.__Mode));

        WriteEndElement(o);
      }
      protected override void InitCallbacks() {
      }
    }

    /// <summary>
    /// InitIDs fills the id fields with strings atomized in the reader's NameTable. Names are then
    /// compared by reference, which works only because the reader returns names from that same
    /// table.
    /// </summary>
    internal class BaseReader : XmlSerializationReader {
      private string id2_Item;
      private string id3_StartPage;
      private string id1_XTokenGlbCfgLayout;
      private string id4_PageBound;
      private string id5_Mode;

      /// <summary>
      /// A matching root element is parsed and any other element throws. A non-element node, such
      /// as end of input, goes to UnknownNode, and null is returned.
      /// </summary>
      protected internal object Read3_XTokenGlbCfgLayout() {
        object o = null;
        Reader.MoveToContent();
        if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
          if ((object)Reader.LocalName == (object)id1_XTokenGlbCfgLayout && (object)Reader.NamespaceURI == (object)id2_Item) {
            o = Read2_XTokenGlbCfgLayout(false, true);
          }
          else {
            throw CreateUnknownNodeException();
          }
        }
        else {
          UnknownNode(null, @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:XTokenGlbCfgLayout");
        }
        return (object)o;
      }

      protected virtual XTokenGlbCfgLayout Read2_XTokenGlbCfgLayout(bool isNullable, bool checkType) {
        // With checkType true, an xsi:type is accepted only when it is absent or names this type
        // in the expected namespace. With isNullable false, as Read3 passes it, ReadNull is
        // skipped and isNull stays false.
        System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
        bool isNull = false;
        if (isNullable) isNull = ReadNull();

        if (checkType) {
        if ((object)xsiType == null || ((object)((object)xsiType.Name) == (object)id1_XTokenGlbCfgLayout && (object)((object)xsiType.Namespace) == (object)id2_Item)) {
        }
        else
            throw CreateUnknownTypeException(xsiType);
        }
        if (isNull) return null;
        XTokenGlbCfgLayout o = new XTokenGlbCfgLayout();
        // Holds one flag per child, in StartPage, PageBound, Mode order. A second occurrence of
        // the same child fails its flag test and goes to UnknownNode instead of overwriting the
        // first value.
        System.Boolean[] paramsRead = new System.Boolean[3];
        // Every attribute except namespace declarations goes to UnknownNode.
        while (Reader.MoveToNextAttribute()) {
          if (!IsXmlnsAttribute(Reader.Name)) {
            UnknownNode(o);
          }
        }

        Reader.MoveToElement();
        // An empty root yields an object whose fields keep their constructor values.
        if (Reader.IsEmptyElement) {
          Reader.Skip();
          return o;
        }

        Reader.ReadStartElement();
        Reader.MoveToContent();
        int whileIterations0 = 0;
        int readerCount0 = ReaderCount;
        while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
          if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
            if (!paramsRead[0] && (object)Reader.LocalName == (object)id3_StartPage && (object)Reader.NamespaceURI == (object)id2_Item) {
              // The flag is set before conversion. Text such as "abc", or a value outside the
              // Int32 range, makes XmlConvert.ToInt32 throw, and the whole read fails.
              o.__StartPageSpecified = true;

              o.__StartPage = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

              paramsRead[0] = true;
            }
            else if (!paramsRead[1] && (object)Reader.LocalName == (object)id4_PageBound && (object)Reader.NamespaceURI == (object)id2_Item) {
              o.__PageBoundSpecified = true;

              o.__PageBound = System.Xml.XmlConvert.ToInt32(Reader.ReadElementString());

              paramsRead[1] = true;
            }
            else if (!paramsRead[2] && (object)Reader.LocalName == (object)id5_Mode && (object)Reader.NamespaceURI == (object)id2_Item) {

              o.__Mode = Reader.ReadElementString();

              paramsRead[2] = true;
            }
            else {
              UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:PageBound, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:Mode");
            }
          }
          else {
            UnknownNode(o, @"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:StartPage, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:PageBound, http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd:Mode");
          }
          Reader.MoveToContent();
          // If the reader stops advancing, this throws instead of looping forever.
          CheckReaderCount(ref whileIterations0, ref readerCount0);
        }

        ReadEndElement();
        return o;
      }
      protected override void InitCallbacks() {
      }

      protected override void InitIDs() {
        id2_Item = Reader.NameTable.Add(@"http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd");
        id3_StartPage = Reader.NameTable.Add(@"StartPage");
        id1_XTokenGlbCfgLayout = Reader.NameTable.Add(@"XTokenGlbCfgLayout");
        id4_PageBound = Reader.NameTable.Add(@"PageBound");
        id5_Mode = Reader.NameTable.Add(@"Mode");
      }
    }
  }

  internal class XTokenGlbCfgLayoutReader : XTokenGlbCfgLayoutSerializer.BaseReader {
    internal XTokenGlbCfgLayout Read() {
      return (XTokenGlbCfgLayout)Read3_XTokenGlbCfgLayout();
    }

    /// <summary>
    /// Raises the event once per object read, after the base builds it. The handler is copied to a
    /// local first, so an unsubscribe between the null test and the call cannot leave a null
    /// delegate to invoke.
    /// </summary>
    protected override XTokenGlbCfgLayout Read2_XTokenGlbCfgLayout(bool isNullable, bool checkType) {
      XTokenGlbCfgLayout result = base.Read2_XTokenGlbCfgLayout(isNullable, checkType);
      XTokenGlbCfgLayoutDeserializedHandler handler = this.XTokenGlbCfgLayoutDeserialized;
      if (handler != null) {
		handler(result);
      }
      return result;
    }

    public event XTokenGlbCfgLayoutDeserializedHandler XTokenGlbCfgLayoutDeserialized;
  }

  internal class XTokenGlbCfgLayoutWriter : XTokenGlbCfgLayoutSerializer.BaseWriter {
    /// <summary>
    /// Typed entry to Write3; a null value produces an empty root tag.
    /// </summary>
    internal void Write(XTokenGlbCfgLayout value) {
      Write3_XTokenGlbCfgLayout(value);
    }
  }
}
