/*
 * Holds the content of a thesaurus (labels, descriptions, concept and link type definitions,
 * micro-thesauri, concepts, links and the AutoId flag) and converts it to and from XML and JSON
 * through the reader or writer carried by the context object. The public entry points handle the
 * enclosing element or object and hand each field to the virtual *Elem methods. Subclasses
 * override those methods and call the base first. As a result, base fields are written before
 * subclass fields, and base names are tried first when reading. Both formats use the same field
 * names in the same order, and every list is written even when it is empty.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Data posted to the service to create a thesaurus. This message may be
  /// interpreted by the service (ex: automatic creation of identifiers) and completed by filling
  /// additional fields.
  /// </summary>
  [Serializable]
  public class MThesaurusData : IMessage
  {
    #region Members

    /// <summary>
    /// Labels defining the name of the object.
    /// </summary>
    public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

    /// <summary>
    /// true if the service must generate automatically an idenfier for this object,
    /// ignoring the content of the "code" property.
    /// </summary>
    public bool AutoId;

    /// <summary>
    /// Descriptions of the thesaurus.
    /// </summary>
    public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

    /// <summary>
    /// Definitions of concept types.
    /// </summary>
    public IList<MThesaurusConceptType> ConceptTypes = new List<MThesaurusConceptType>();

    /// <summary>
    /// Definitions for link types.
    /// </summary>
    public IList<MThesaurusLinkType> LinkTypes = new List<MThesaurusLinkType>();

    /// <summary>
    /// Initialized micro-thesauri.
    /// </summary>
    public IList<MMicroThesaurus> MicroThesauri = new List<MMicroThesaurus>();

    /// <summary>
    /// Initial concepts.
    /// </summary>
    public IList<MThesaurusConcept> Concepts = new List<MThesaurusConcept>();

    /// <summary>
    /// Initial links between concepts.
    /// </summary>
    public IList<MThesaurusLink> Links = new List<MThesaurusLink>();

    #endregion

    #region Constructors

    /// <summary>
    /// Create a new message of this type.
    /// </summary>
    public MThesaurusData()
    {
      // The field initializers have already run before this body. A new message therefore starts
      // with seven empty lists and AutoId set to false.
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    public MThesaurusData(MThesaurusData toCopy)
    {
      // Each list is rebuilt as a new List holding the same items as the source, and the items are
      // not cloned. Adding or removing items on the copy leaves the source list untouched. A null
      // list on the source throws ArgumentNullException here.
      this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
      this.AutoId = toCopy.AutoId;
      this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
      this.ConceptTypes = new List<MThesaurusConceptType>(toCopy.ConceptTypes);
      this.LinkTypes = new List<MThesaurusLinkType>(toCopy.LinkTypes);
      this.MicroThesauri = new List<MMicroThesaurus>(toCopy.MicroThesauri);
      this.Concepts = new List<MThesaurusConcept>(toCopy.Concepts);
      this.Links = new List<MThesaurusLink>(toCopy.Links);
    }

    #endregion

    #region Initialization functions

    /// <summary>
    /// Prepare this object to be reused with the same parameters as constructed.
    /// </summary>
    public virtual void Initialize()
    {
      // This only calls the empty InitializeSpecificFields, so the lists and AutoId keep their
      // current content. Callers reusing an instance have to clear them themselves.
      InitializeSpecificFields();
    }

    /// <summary>
    /// Prepare the fields specific to this type.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }

    #endregion

    #region Serialization functions
    /// <summary>
    /// Deserialization function.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    public virtual void ReadFromXML(DeserializationContext context)
    {
      // Child elements of this message sit one level below the reader's current element. For
      // example, a message element at depth 0 gives readUntil 1.
      int readUntil = context.XmlTextReader.Depth+1;
      // A self-closing element has no content and no end tag. Reading on from it would consume the
      // siblings that follow.
      if(context.XmlTextReader.IsEmptyElement)
        return;
      // Each Read moves one node forward. Nodes deeper than readUntil, such as a label item at
      // depth 2 that a helper did not consume, match neither branch and are passed over. The loop
      // stops at the first shallower node, which is this message's end tag.
      while(context.XmlTextReader.Read())
      {
        if(context.XmlTextReader.Depth == readUntil && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // The tag name is pushed so that any error recorded while reading this child is reported
          // under it. It is popped once the child has been handled.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // An unknown tag only adds a warning. Its content is then passed over by the loop,
          // because its children are deeper and its end tag is not an Element node.
          if(!this.ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if(context.XmlTextReader.Depth < readUntil)
          break;
      }
    }

    /// <summary>
    /// Attempt to read an element in the XML message.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    /// <returns>true if the element has been read.</returns>
    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      // Returns false for names it does not know, so an override can try its own names after
      // calling this base version. The reader is on the child's start element.
      switch(context.XmlTextReader.Name)
      {
        case "labels":
          // The helper receives the existing Labels list and the item tag name "label", which
          // matches what WriteToXMLElem writes for each item.
          ListTools<MLocalizedLabel>.ReadListInElement(this.Labels, context,"label",typeof(MLocalizedLabel));
          break;
        case "autoId":
          AutoId = XMLTools.ReadMandatoryBoolInElement(context);
          break;
        case "descriptions":
          ListTools<MLocalizedDescription>.ReadListInElement(this.Descriptions, context,"description",typeof(MLocalizedDescription));
          break;
        case "conceptTypes":
          ListTools<MThesaurusConceptType>.ReadListInElement(this.ConceptTypes, context,"conceptType",typeof(MThesaurusConceptType));
          break;
        case "linkTypes":
          ListTools<MThesaurusLinkType>.ReadListInElement(this.LinkTypes, context,"linkType",typeof(MThesaurusLinkType));
          break;
        case "microThesauri":
          ListTools<MMicroThesaurus>.ReadListInElement(this.MicroThesauri, context,"microThesaurus",typeof(MMicroThesaurus));
          break;
        case "concepts":
          ListTools<MThesaurusConcept>.ReadListInElement(this.Concepts, context,"concept",typeof(MThesaurusConcept));
          break;
        case "links":
          ListTools<MThesaurusLink>.ReadListInElement(this.Links, context,"link",typeof(MThesaurusLink));
          break;
        default:
          return false;
      }
      return true;
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      // A caller-given tag replaces the class name as the root, as WriteToXMLElem does for list
      // items with "label", "description" and so on.
      if(rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MThesaurusData");

      // sdstype is written only when defaultType is given and differs from the runtime type. For
      // example, an MThesaurusInfo written with defaultType MThesaurusData gets
      // sdstype="MThesaurusInfo", while a plain MThesaurusData gets no attribute.
      if(defaultType != null && ! defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

      // This is a virtual call, so a subclass's WriteToXMLElem writes its extra fields inside this
      // same root element.
      this.WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Serialize the element of this message.
    /// </summary>
    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      // Each collection gets a container element even when its list is empty. A null list throws
      // in the foreach below.
      context.XmlTextWriter.WriteStartElement("labels");
      // Items are written with their own tag and with the list's element type as defaultType. Only
      // items whose runtime type differs from that element type carry an sdstype attribute.
      foreach(MLocalizedLabel elem in Labels)
        elem.WriteToXML(context, "label", typeof(MLocalizedLabel));
      context.XmlTextWriter.WriteEndElement();

      // The position here sets the order a reader sees. ReadFromXMLElem matches by name and does
      // not depend on that order.
      XMLTools.WriteMandatoryBoolInElement(AutoId, context, "autoId");

      context.XmlTextWriter.WriteStartElement("descriptions");
      foreach(MLocalizedDescription elem in Descriptions)
        elem.WriteToXML(context, "description", typeof(MLocalizedDescription));
      context.XmlTextWriter.WriteEndElement();

      context.XmlTextWriter.WriteStartElement("conceptTypes");
      foreach(MThesaurusConceptType elem in ConceptTypes)
        elem.WriteToXML(context, "conceptType", typeof(MThesaurusConceptType));
      context.XmlTextWriter.WriteEndElement();

      context.XmlTextWriter.WriteStartElement("linkTypes");
      foreach(MThesaurusLinkType elem in LinkTypes)
        elem.WriteToXML(context, "linkType", typeof(MThesaurusLinkType));
      context.XmlTextWriter.WriteEndElement();

      context.XmlTextWriter.WriteStartElement("microThesauri");
      foreach(MMicroThesaurus elem in MicroThesauri)
        elem.WriteToXML(context, "microThesaurus", typeof(MMicroThesaurus));
      context.XmlTextWriter.WriteEndElement();

      context.XmlTextWriter.WriteStartElement("concepts");
      foreach(MThesaurusConcept elem in Concepts)
        elem.WriteToXML(context, "concept", typeof(MThesaurusConcept));
      context.XmlTextWriter.WriteEndElement();

      context.XmlTextWriter.WriteStartElement("links");
      foreach(MThesaurusLink elem in Links)
        elem.WriteToXML(context, "link", typeof(MThesaurusLink));
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      // Writes an unnamed object, the form used for array items in WriteToJSONElem. The writer
      // must be at a position where a value is allowed.
      context.JsonTextWriter.WriteStartObject();

      // As in XML, sdstype comes before the fields and appears only when the runtime type differs
      // from defaultType.
      if(defaultType != null && ! defaultType.Equals(GetType()))
        {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      this.WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      // Writes a named property, so this overload must be called while an enclosing object is
      // open. The name falls back to the class name.
      if(rootTagOverride != null)
        {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MThesaurusData");
      }

      context.JsonTextWriter.WriteStartObject();

      if(defaultType != null && ! defaultType.Equals(GetType()))
        {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      this.WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Serialize the element of this message.
    /// </summary>
    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      // Lists become JSON arrays under the same names as the XML containers. Arrays are written
      // even when empty, giving for example "labels": [].
      context.JsonTextWriter.WritePropertyName("labels");
      context.JsonTextWriter.WriteStartArray();
      // Items use the unnamed-object overload because array entries have no property name. The XML
      // item tags such as "label" have no counterpart in the JSON output.
      foreach(MLocalizedLabel elem in Labels)
        elem.WriteToJSON(context, typeof(MLocalizedLabel));
      context.JsonTextWriter.WriteEndArray();

      JSONTools.WriteMandatoryBoolInElement(AutoId, context, "autoId");

      context.JsonTextWriter.WritePropertyName("descriptions");
      context.JsonTextWriter.WriteStartArray();
      foreach(MLocalizedDescription elem in Descriptions)
        elem.WriteToJSON(context, typeof(MLocalizedDescription));
      context.JsonTextWriter.WriteEndArray();

      context.JsonTextWriter.WritePropertyName("conceptTypes");
      context.JsonTextWriter.WriteStartArray();
      foreach(MThesaurusConceptType elem in ConceptTypes)
        elem.WriteToJSON(context, typeof(MThesaurusConceptType));
      context.JsonTextWriter.WriteEndArray();

      context.JsonTextWriter.WritePropertyName("linkTypes");
      context.JsonTextWriter.WriteStartArray();
      foreach(MThesaurusLinkType elem in LinkTypes)
        elem.WriteToJSON(context, typeof(MThesaurusLinkType));
      context.JsonTextWriter.WriteEndArray();

      context.JsonTextWriter.WritePropertyName("microThesauri");
      context.JsonTextWriter.WriteStartArray();
      foreach(MMicroThesaurus elem in MicroThesauri)
        elem.WriteToJSON(context, typeof(MMicroThesaurus));
      context.JsonTextWriter.WriteEndArray();

      context.JsonTextWriter.WritePropertyName("concepts");
      context.JsonTextWriter.WriteStartArray();
      foreach(MThesaurusConcept elem in Concepts)
        elem.WriteToJSON(context, typeof(MThesaurusConcept));
      context.JsonTextWriter.WriteEndArray();

      context.JsonTextWriter.WritePropertyName("links");
      context.JsonTextWriter.WriteStartArray();
      foreach(MThesaurusLink elem in Links)
        elem.WriteToJSON(context, typeof(MThesaurusLink));
      context.JsonTextWriter.WriteEndArray();
    }

    /// <summary>
    /// Deserialization function.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // Consumes tokens until the EndObject of this message and leaves the reader on it. If the
      // method is called on a StartObject token, that token is simply passed by the Read below.
      while(context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
        if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          // Newtonsoft's Skip on a property name moves past that property's value, including any
          // nested object or array. Unknown JSON properties are therefore dropped without the
          // warning that XML records.
          if(! this.ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }

        // Advances past the token just handled. For a skipped property, that token is the last one
        // of its value.
        context.JsonTextReader.Read();
      }
    }

    /// <summary>
    /// Attempt to read an element in the JSON message.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    /// <returns>true if the element has been read.</returns>
    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      // This is reached only with the reader on a PropertyName, where Value holds the name. The
      // list helpers are handed the reader still on that name, whereas MThesaurusCreateData calls
      // Read itself before reading its "code" object.
      switch(context.JsonTextReader.Value.ToString())
      {
        case "labels":
          // The item names passed here mirror the XML ones, even though the JSON writer emits no
          // item names.
          ListTools<MLocalizedLabel>.ReadListInJsonElement(this.Labels, context,"label",typeof(MLocalizedLabel));
          break;
        case "autoId":
          AutoId = JSONTools.ReadMandatoryBoolInElement(context);
          break;
        case "descriptions":
          ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Descriptions, context,"description",typeof(MLocalizedDescription));
          break;
        case "conceptTypes":
          ListTools<MThesaurusConceptType>.ReadListInJsonElement(this.ConceptTypes, context,"conceptType",typeof(MThesaurusConceptType));
          break;
        case "linkTypes":
          ListTools<MThesaurusLinkType>.ReadListInJsonElement(this.LinkTypes, context,"linkType",typeof(MThesaurusLinkType));
          break;
        case "microThesauri":
          ListTools<MMicroThesaurus>.ReadListInJsonElement(this.MicroThesauri, context,"microThesaurus",typeof(MMicroThesaurus));
          break;
        case "concepts":
          ListTools<MThesaurusConcept>.ReadListInJsonElement(this.Concepts, context,"concept",typeof(MThesaurusConcept));
          break;
        case "links":
          ListTools<MThesaurusLink>.ReadListInJsonElement(this.Links, context,"link",typeof(MThesaurusLink));
          break;
        default:
          // Returning false lets an override try its own names. If those fail too, ReadFromJSON
          // skips the value.
          return false;
      }

      return true;
    }

    #endregion
  }
}
