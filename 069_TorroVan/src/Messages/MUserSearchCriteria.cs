/*
 * A serializable criteria message that extends MSearchCriteria with five string filters, an
 * index-card filter group, ten MCode references and a list of sort column names, and supports copy
 * construction and XML/JSON round-tripping. Every read and write path calls the base class's
 * element handler before its own, so inherited fields are written first and get first claim on
 * input. Reading walks the child elements or JSON properties and passes each by name to
 * ReadFromXMLElem or ReadFromJSONElem, which return false for names they do not know. Writing
 * opens the element or object, tags it with sdstype when the runtime type differs from the
 * expected one, and fills it through WriteToXMLElem or WriteToJSONElem.
 */
using TorroVan.LowLevel;
using System;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  [Serializable]
  public class MUserSearchCriteria : MSearchCriteria
  {
    public const string SORTING_SORTCOLUMN_CODE          = "CODE";
    public const string SORTING_SORTCOLUMN_LABEL         = "LABEL";
    public const string SORTING_SORTCOLUMN_DESCRIPTION   = "DESCRIPTION";
    public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";

       
    /// <summary>
    /// The string filters are written and read through the optional-string helpers, and this class
    /// does not check them, so null is passed to those helpers as is.
    /// </summary>
    public string                   CodeContaining;
    public string                   LabelContaining;
    public string                   DescriptionContaining;
    public string                   Email;
    public string                   Language;
    /// <summary>
    /// Nested message fields: the copy constructor clones each one, and the serializers pass the
    /// declared type (MDCObjectSearchFilterGroup or MCode) to the helpers as the expected type.
    /// </summary>
    public MDCObjectSearchFilterGroup FilterOnIndexCard;
    public MCode                   BasketAllowed;
    public MCode                   BasketAllowedDirectly;
    public MCode                   BasketAllowedIndirectly;
    public MCode                   BasketSupervised;
    public MCode                   BasketSupervisedDirectly;
    public MCode                   BasketSupervisedIndirectly;
    public MCode                    BasketCreatable;
    public MCode                   BasketCreatableDirectly;
    public MCode                   BasketCreatableIndirectly;
    public MCode                   InGroup;
    /// <summary>
    /// The four sort column values, the same as the constants above. This is an instance field, so
    /// each object gets its own array; the copy constructor and the serializers do not touch it.
    /// </summary>
    public string[] ALL_SORTING_SORTCOLUMN = {SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_LABEL, SORTING_SORTCOLUMN_DESCRIPTION, "CRDATE"};

    /// <summary>
    /// Runs the field initializers, including the sort column array, and then the class-specific
    /// hook, whose body is empty.
    /// </summary>
    public MUserSearchCriteria()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// base(toCopy) copies the inherited fields first. The strings are shared, which is enough
    /// because strings cannot change, and each nested message is cloned with
    /// Activator.CreateInstance on its runtime type, passing the source as argument. This keeps a
    /// derived MCode as that derived type, but every such runtime type needs a public constructor
    /// that accepts the instance. A null field stays null, and toCopy itself must not be null.
    /// </summary>
    public MUserSearchCriteria(MUserSearchCriteria toCopy)
      : base(toCopy)
    {
            
      CodeContaining = toCopy.CodeContaining;
      LabelContaining = toCopy.LabelContaining;
      DescriptionContaining = toCopy.DescriptionContaining;
      Email = toCopy.Email;
      Language = toCopy.Language;
      // The cast holds because the clone is built from the source's own runtime type, which is
      // already an MDCObjectSearchFilterGroup or derived from it.
      FilterOnIndexCard = toCopy.FilterOnIndexCard != null ? (MDCObjectSearchFilterGroup)Activator.CreateInstance(toCopy.FilterOnIndexCard.GetType(), toCopy.FilterOnIndexCard) : null;
      BasketAllowed = toCopy.BasketAllowed != null ? (MCode)Activator.CreateInstance(toCopy.BasketAllowed.GetType(), toCopy.BasketAllowed) : null;
      BasketAllowedDirectly = toCopy.BasketAllowedDirectly != null ? (MCode)Activator.CreateInstance(toCopy.BasketAllowedDirectly.GetType(), toCopy.BasketAllowedDirectly) : null;
      BasketAllowedIndirectly = toCopy.BasketAllowedIndirectly != null ? (MCode)Activator.CreateInstance(toCopy.BasketAllowedIndirectly.GetType(), toCopy.BasketAllowedIndirectly) : null;
      BasketSupervised = toCopy.BasketSupervised != null ? (MCode)Activator.CreateInstance(toCopy.BasketSupervised.GetType(), toCopy.BasketSupervised) : null;
      BasketSupervisedDirectly = toCopy.BasketSupervisedDirectly != null ? (MCode)Activator.CreateInstance(toCopy.BasketSupervisedDirectly.GetType(), toCopy.BasketSupervisedDirectly) : null;
      BasketSupervisedIndirectly = toCopy.BasketSupervisedIndirectly != null ? (MCode)Activator.CreateInstance(toCopy.BasketSupervisedIndirectly.GetType(), toCopy.BasketSupervisedIndirectly) : null;
      BasketCreatable = toCopy.BasketCreatable != null ? (MCode)Activator.CreateInstance(toCopy.BasketCreatable.GetType(), toCopy.BasketCreatable) : null;
      BasketCreatableDirectly = toCopy.BasketCreatableDirectly != null ? (MCode)Activator.CreateInstance(toCopy.BasketCreatableDirectly.GetType(), toCopy.BasketCreatableDirectly) : null;
      BasketCreatableIndirectly = toCopy.BasketCreatableIndirectly != null ? (MCode)Activator.CreateInstance(toCopy.BasketCreatableIndirectly.GetType(), toCopy.BasketCreatableIndirectly) : null;
      InGroup = toCopy.InGroup != null ? (MCode)Activator.CreateInstance(toCopy.InGroup.GetType(), toCopy.InGroup) : null;
    }

    /// <summary>
    /// Calls base.Initialize before the class-specific hook; the hook's body is empty, so only the
    /// base reset has an effect.
    /// </summary>
    public override void Initialize()
    {
      base.Initialize();
      InitializeSpecificFields();
    }

    /// <summary>
    /// Empty body: new instances keep null in every field of this class, and Initialize leaves
    /// these fields unchanged.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }


    /// <summary>
    /// Expects the reader on this object's start element.
    /// </summary>
    public override void ReadFromXML(DeserializationContext context)
    {
      Int32 sdsDepth;
      // sdsDepth is the depth of the direct children. For example, a root element at depth 2 has
      // its children at depth 3.
      sdsDepth = context.XmlTextReader.Depth + 1;

      // An empty element such as <MUserSearchCriteria/> has no children and no separate end tag,
      // so reading on would consume the next sibling's nodes. Returning here leaves every field
      // untouched.
      if (context.XmlTextReader.IsEmptyElement) return;

      while (true)
      {
        // Each pass advances one node. Only element nodes at exactly sdsDepth are handled; text,
        // end tags and deeper nodes fall through, which is how an unknown element's content gets
        // passed over.
        context.XmlTextReader.Read();
        if (context.XmlTextReader.Depth == sdsDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // The tag name is pushed on the error bag's context before the handler runs and popped
          // afterwards, so pushes and pops stay paired even for unknown tags.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);

          if (!ReadFromXMLElem(context))
          {
            // An unrecognised child is only a warning; reading goes on with the next sibling.
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }

          context.ErrorBag.PopContext();

        }
        else if (context.XmlTextReader.Depth < sdsDepth)
        {
          // A depth below sdsDepth means the reader has reached this object's end tag at the
          // parent's depth (2 in the example above), so the loop stops with the reader on that
          // tag.
          break;
        }
      }

    }

    /// <summary>
    /// Offers the current element to the base class first, so only names the base rejects reach
    /// this switch. Returns true when a field was set and false otherwise, so ReadFromXML can warn.
    /// The match is case-sensitive: a tag named 'Email' counts as unknown.
    /// </summary>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      if (base.ReadFromXMLElem(context)) return true;
      switch (context.XmlTextReader.Name)
        {
        // Strings use the optional-string reader, while nested messages use ReadCompatibleObject
        // with the declared type, and its result is cast back to that type.
        case "codeContaining": CodeContaining = XMLTools.ReadOptionalStringInElement(context); break;
          case "labelContaining": LabelContaining = XMLTools.ReadOptionalStringInElement(context); break;
          case "descriptionContaining": DescriptionContaining = XMLTools.ReadOptionalStringInElement(context); break;
          case "email": Email = XMLTools.ReadOptionalStringInElement(context); break;
          case "language": Language = XMLTools.ReadOptionalStringInElement(context); break;
          case "filterOnIndexCard": FilterOnIndexCard = (MDCObjectSearchFilterGroup)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectSearchFilterGroup)); break;
          case "basketAllowed": BasketAllowed = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketAllowedDirectly": BasketAllowedDirectly = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketAllowedIndirectly": BasketAllowedIndirectly = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketSupervised": BasketSupervised = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketSupervisedDirectly": BasketSupervisedDirectly = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketSupervisedIndirectly": BasketSupervisedIndirectly = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketCreatable": BasketCreatable = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketCreatableDirectly": BasketCreatableDirectly = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketCreatableIndirectly": BasketCreatableIndirectly = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "inGroup": InGroup = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); break;
          // The name is unknown here and in the base, so the caller is told to log a warning.
          default: return false;
        }
        return true;
    }

    /// <summary>
    /// Opens the element under rootTagOverride when one is given, otherwise under the class name,
    /// so a containing message can embed this object under its own field name.
    /// </summary>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement(@"MUserSearchCriteria");
      }
      
      // sdstype names the runtime class only when an expected type was supplied and differs from
      // it, for example a subclass instance written where MUserSearchCriteria is expected. With a
      // null defaultType or an exact match, nothing is added. The attribute has to come before
      // WriteToXMLElem, because XmlWriter accepts attributes only before the element's content.
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);

      // Closes the single element opened above, so start and end tags stay paired on both
      // branches.
      context.XmlTextWriter.WriteEndElement();
    }
    
    /// <summary>
    /// Writes the base fields first, then this class's fields in declaration order. The readers
    /// look fields up by name, so this order fixes the shape of the output but is not needed to
    /// read it back.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context)
    {
      base.WriteToXMLElem(context);
      XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
      XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
      XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
      XMLTools.WriteOptionalStringInElement(Email, context, "email");
      XMLTools.WriteOptionalStringInElement(Language, context, "language");
      XMLTools.WriteMessageInElement(FilterOnIndexCard, context, "filterOnIndexCard", typeof(MDCObjectSearchFilterGroup));
      XMLTools.WriteMessageInElement(BasketAllowed, context, "basketAllowed", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketAllowedDirectly, context, "basketAllowedDirectly", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketAllowedIndirectly, context, "basketAllowedIndirectly", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketSupervised, context, "basketSupervised", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketSupervisedDirectly, context, "basketSupervisedDirectly", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketSupervisedIndirectly, context, "basketSupervisedIndirectly", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketCreatable, context, "basketCreatable", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketCreatableDirectly, context, "basketCreatableDirectly", typeof(MCode));
      XMLTools.WriteMessageInElement(BasketCreatableIndirectly, context, "basketCreatableIndirectly", typeof(MCode));
      XMLTools.WriteMessageInElement(InGroup, context, "inGroup", typeof(MCode));
    }

    /// <summary>
    /// Writes this object as a bare JSON object where no property name is wanted; the other
    /// overload writes the name as well.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();
      // sdstype becomes the first property, under the same rule as the XML attribute.
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Writes a named property, rootTagOverride or the class name, whose value is this object. The
    /// caller must be inside an open JSON object, because JsonTextWriter accepts a property name
    /// only there.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MUserSearchCriteria");
      }
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// The JSON counterpart of WriteToXMLElem, with the same names and order, so both formats use
    /// one set of field names.
    /// </summary>
    protected override void WriteToJSONElem(SerializationContext context)
    {
      base.WriteToJSONElem(context);
      JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
      JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
      JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
      JSONTools.WriteOptionalStringInElement(Email, context, "email");
      JSONTools.WriteOptionalStringInElement(Language, context, "language");
      JSONTools.WriteMessageInElement(FilterOnIndexCard, context, "filterOnIndexCard", typeof(MDCObjectSearchFilterGroup));
      JSONTools.WriteMessageInElement(BasketAllowed, context, "basketAllowed", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketAllowedDirectly, context, "basketAllowedDirectly", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketAllowedIndirectly, context, "basketAllowedIndirectly", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketSupervised, context, "basketSupervised", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketSupervisedDirectly, context, "basketSupervisedDirectly", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketSupervisedIndirectly, context, "basketSupervisedIndirectly", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketCreatable, context, "basketCreatable", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketCreatableDirectly, context, "basketCreatableDirectly", typeof(MCode));
      JSONTools.WriteMessageInElement(BasketCreatableIndirectly, context, "basketCreatableIndirectly", typeof(MCode));
      JSONTools.WriteMessageInElement(InGroup, context, "inGroup", typeof(MCode));
    }
    
    /// <summary>
    /// Loops from the current token up to this object's EndObject. If it is called on the
    /// StartObject, the first pass only advances. Each PropertyName is handed to ReadFromJSONElem,
    /// and unknown names are passed to Skip, which moves past the name and its whole value, nested
    /// objects included. The loop's own Read then moves on, so a handler must leave the reader on
    /// the last token of the value it consumed.
    /// </summary>
    public override void ReadFromJSON(DeserializationContext context)
    {
      for (; context.JsonTextReader.TokenType != JsonToken.EndObject; context.JsonTextReader.Read())
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            context.JsonTextReader.Skip();
          }
        }
      }
    }
    
    /// <summary>
    /// The base class gets the property first, as in the XML path. While the reader is on a
    /// PropertyName token, Value holds the property name.
    /// </summary>
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      if (base.ReadFromJSONElem(context)) return true;
      switch (context.JsonTextReader.Value.ToString())
      {
        // The string helpers are called with the reader still on the property name, unlike the
        // object cases below, which first Read onto the value.
        case "codeContaining": CodeContaining = JSONTools.ReadOptionalStringInElement(context); break;
          case "labelContaining": LabelContaining = JSONTools.ReadOptionalStringInElement(context); break;
          case "descriptionContaining": DescriptionContaining = JSONTools.ReadOptionalStringInElement(context); break;
          case "email": Email = JSONTools.ReadOptionalStringInElement(context); break;
          case "language": Language = JSONTools.ReadOptionalStringInElement(context); break;
          case "filterOnIndexCard":
          // Steps from the property name onto the first token of the value (the nested object's
          // start, or a null) before ReadCompatibleObject takes over.
          context.JsonTextReader.Read();
          FilterOnIndexCard = (MDCObjectSearchFilterGroup)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectSearchFilterGroup)); break;
          case "basketAllowed":
          context.JsonTextReader.Read();
          BasketAllowed = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketAllowedDirectly":
          context.JsonTextReader.Read();
          BasketAllowedDirectly = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketAllowedIndirectly":
          context.JsonTextReader.Read();
          BasketAllowedIndirectly = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketSupervised":
          context.JsonTextReader.Read();
          BasketSupervised = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketSupervisedDirectly":
          context.JsonTextReader.Read();
          BasketSupervisedDirectly = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketSupervisedIndirectly":
          context.JsonTextReader.Read();
          BasketSupervisedIndirectly = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketCreatable":
          context.JsonTextReader.Read();
          BasketCreatable = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketCreatableDirectly":
          context.JsonTextReader.Read();
          BasketCreatableDirectly = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "basketCreatableIndirectly":
          context.JsonTextReader.Read();
          BasketCreatableIndirectly = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          case "inGroup":
          context.JsonTextReader.Read();
          InGroup = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); break;
          // The name is not known, so returning false makes ReadFromJSON skip the property and its
          // value.
          default: return false;
        }
        return true;
    }

  }
}
