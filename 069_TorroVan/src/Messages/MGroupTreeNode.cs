/*
 * Holds one node of a tree, made of a code, a text value and child nodes, and converts it to and
 * from XML and JSON. Writing recurses down the child list, and each child goes through the same
 * methods as a "node" element or an array entry, so output nesting follows tree depth. Reading
 * moves the reader forward and hands each direct child element or property to a name switch that
 * fills the matching field. Unknown XML tags are logged as warnings, and unknown JSON properties
 * are skipped. The public methods open and close the wrapper, while the protected Elem methods
 * handle only the contents.
 */
namespace TorroVan.Messages
{
  using TorroVan.LowLevel;
  using Newtonsoft.Json;
  using Newtonsoft.Json.Linq;
  using TorroVan.Messages;
  using Newtonsoft.Json.Serialization;
  using TorroVan.Types;
  using ZalmeZa.Tools;
  using System;
  using System.Xml;
  using System.Collections;
  using System.Collections.Generic;
  #pragma warning disable 108
  #pragma warning disable 618

  /// <summary>
  /// *** MGroupTreeNode ***
  /// 
  ///  Description: Message MGroupTreeNode defines the classification scheme used by the server.&#x000D;
  /// </summary>
  [Serializable]
  public class MGroupTreeNode : TorroVan.LowLevel.IMessage
  {

    /// <summary>
    /// Field Field of message MGroupTreeNode
    /// </summary>
    public MCode Field;

    /// <summary>
    /// Field Value of message MGroupTreeNode
    /// </summary>
    public String Value;

    /// <summary>
    /// (This field is ignored if not used by the server).&#x000D;
    ///  Field Nodes of message MGroupTreeNode
    /// </summary>
    public IList<TorroVan.Messages.MGroupTreeNode> Nodes = new List<TorroVan.Messages.MGroupTreeNode>();

    public MGroupTreeNode() : base()
    {
      InitializeSpecificFields();
    }

    public MGroupTreeNode(MGroupTreeNode toCopy) : base()
    {
      // Field is rebuilt by reflection, calling a constructor of its runtime type that takes the
      // source object, so a subclass of MCode keeps its type; null stays null.
      Field = (toCopy.Field != null) ? (MCode) Activator.CreateInstance(toCopy.Field.GetType(), toCopy.Field) : null;
      Value = toCopy.Value;
      // The new list holds the same child node objects as the source: adding or removing children
      // affects one tree only, but changing a child shows in both.
      Nodes = new List<TorroVan.Messages.MGroupTreeNode>(toCopy.Nodes);
    }

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    public virtual void ReadFromXML(DeserializationContext context)
    {
      // The reader stands on this node's start tag, so initialDepth is the depth of its direct
      // children; for a root at depth 0 the fields sit at depth 1.
      int initialDepth = context.XmlTextReader.Depth + 1;

      // A self-closing tag has no content and no separate end tag, so the loop below would run
      // into the nodes that follow it.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return; 
      }
      while (true)
      {
        context.XmlTextReader.Read();
        // Only element nodes at child depth are dispatched; text, end tags and anything nested
        // inside an unrecognised child fail this test and are stepped over by later Reads.
        if ((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context))
          {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }

          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth)
        {
          // The end tag of this node lies one level above its children, depth 0 in the example,
          // and ends the read.
          break;
        }
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "field":
          Field = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "value":
          Value = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        case "nodes":
          // Child "node" elements inside "nodes" are read into the list this instance already
          // holds, which starts empty, each expected as MGroupTreeNode.
          ListTools<TorroVan.Messages.MGroupTreeNode>.ReadListInElement(Nodes, context, "node", typeof (MGroupTreeNode));
          return true;
      }

      return false;
    }

    public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MGroupTreeNode");
      }

      // The sdstype attribute appears only when the caller names an expected type and this object
      // is of another, such as a subclass written where MGroupTreeNode is expected; it has to
      // precede any child element.
      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement(); 
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMessageInElement(Field, context, "field", typeof (MCode));
      XMLTools.WriteMandatoryStringInElement(Value, context, "value");
      context.XmlTextWriter.WriteStartElement("nodes");
      foreach (TorroVan.Messages.MGroupTreeNode elem in Nodes)
      {
        // Each child writes itself with tag "node" and expected type MGroupTreeNode, so a subclass
        // child carries its own sdstype; the "nodes" wrapper is written even for an empty list.
        elem.WriteToXML(context, "node", typeof (TorroVan.Messages.MGroupTreeNode));
      }
      context.XmlTextWriter.WriteEndElement(); 
    }

    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MGroupTreeNode");
      }
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(Field, context, "field", typeof (MCode));
      JSONTools.WriteMandatoryStringInElement(Value, context, "value");
      context.JsonTextWriter.WritePropertyName("nodes");
      context.JsonTextWriter.WriteStartArray();
      foreach (TorroVan.Messages.MGroupTreeNode elem in Nodes)
      {
        elem.WriteToJSON(context, typeof (TorroVan.Messages.MGroupTreeNode));
      }
      context.JsonTextWriter.WriteEndArray(); 
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            context.JsonTextReader.Skip();
          }
        }

        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch (context.JsonTextReader.Value.ToString())
        {
        case "field":
          context.JsonTextReader.Read();
          Field = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "value":
          Value = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        case "nodes":
          ListTools<TorroVan.Messages.MGroupTreeNode>.ReadListInJsonElement(Nodes, context, "node", typeof (TorroVan.Messages.MGroupTreeNode));
          return true;
      }

      return false;
    }
  }

}
