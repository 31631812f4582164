using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  /// <summary>
  /// Object representing the message type MDCObjectTextualNoteCreateData
  /// </summary>
  [Serializable]
  public class MDCObjectTextualNoteCreateData : IMessage
  {

    #region Members
    
    /// <summary>
    /// Type of version
    /// </summary>
    public MCode Version;

    /// <summary>
    /// Type of text
    /// </summary>
    public String Text;
    #endregion

    #region Constructor
    
    /// <summary>
    /// Initializes a new instance of the MDCObjectTextualNoteCreateData class
    /// </summary>
    public MDCObjectTextualNoteCreateData()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Initializes a new instance of the MDCObjectTextualNoteCreateData class cloned from another one
    /// </summary>
    /// <param name="toCopy">TextualNote to copy</param>
    public MDCObjectTextualNoteCreateData(MDCObjectTextualNoteCreateData toCopy)
    {
      // A null Version stays null; otherwise the copy is built by the runtime type's own copy
      // constructor, so a subclass of MCode is copied as that subclass and not sliced down to
      // MCode.
      this.Version = toCopy.Version == null ? (MCode) null : (MCode) Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version);
      this.Text = toCopy.Text;
    }
    #endregion

    #region Initialize

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    #endregion

    #region Methods
    
    private void InitializeSpecificFields()
    {
    }


    #region XML

    /// <summary>
    /// Deserializes from XML
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextReader of the stream</param>
    public virtual void ReadFromXML(DeserializationContext context)
    {
      // Child elements sit one level below the start tag the reader is on, so only elements at
      // exactly this depth are dispatched; deeper nodes are left to the per-field readers.
      int iXmlDepth = context.XmlTextReader.Depth + 1;
      // A self-closing tag has no children and no end tag, so looping here would read past the
      // message into its parent.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }
      while (true)
      {
        context.XmlTextReader.Read();
        if ((context.XmlTextReader.Depth == iXmlDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
        {
          // The tag name is pushed so that warnings raised while reading this field are reported
          // under it; every push is matched by the pop below.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!this.ReadFromXMLElem(context))
          {
            // An unknown tag is only warned about, not rejected, so a message carrying extra
            // fields still deserializes.
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < iXmlDepth)
        {
          // Reaching a node shallower than the children means the end tag of this message was
          // passed, which ends the read.
          break;
        }
      }
    }

    /// <summary>
    /// Read <i>TextualNote</i> elements. 
    /// This method is called by <see cref="ReadFromXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextReader of the stream</param>
    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "version":
          this.Version = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "text":
          this.Text = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        default:
          return false;
      }
    }


    /// <summary>
    /// Serializes to XML
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    /// <param name="rootTagOverride">To give a specific name to the XML message tag instead of "TextualNote". May be null. In case of abstract message.</param>
    /// <param name="defaultType">Type of the object, to compare with the type of this object (if different: sdstype will be written). May be null</param>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MDCObjectTextualNoteCreateData");
      }
      // sdstype is written only when the runtime type differs from the declared one, so a reader
      // expecting the base type can build the right subclass; a null defaultType never writes it.
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Write <i>TextualNote</i> elements. 
    /// This method is called by <see cref="WriteToXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
      XMLTools.WriteMandatoryStringInElement(Text, context, "text");
    }
    #endregion

    #region JSON

    /// <summary>
    /// Serializes to JSON
    /// </summary>
    /// <param name="context">Context holding information about the JsonTextWriter of the stream</param>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// This overload writes a named property before the object, for use inside an enclosing JSON
    /// object; the other overload writes a bare object, for array items.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MDCObjectTextualNoteCreateData");
      }
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
      JSONTools.WriteMandatoryStringInElement(Text, context, "text");
    }


    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // Expects the reader on or before the first property of this object and stops at its closing
      // brace; properties not recognised are skipped whole so nested values do not end the loop
      // early.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!this.ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      // Called with the reader on a property name, so Value holds the name.
      switch (context.JsonTextReader.Value.ToString())
      {
        case "version":
          // Version needs the reader moved onto the value first; the string helper for text is
          // called on the name itself.
          context.JsonTextReader.Read();
          this.Version = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "text":
          this.Text = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
}
