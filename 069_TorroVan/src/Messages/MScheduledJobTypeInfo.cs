/*
 * Describes a type of scheduled job: a code plus lists of localized labels, localized descriptions
 * and form fields, converted to and from XML and JSON. It implements IMessage directly, so it
 * holds all of its read and write logic itself instead of chaining to a base. Each list is written
 * as a wrapper ("labels", "descriptions", "fields") with one entry per item and read back through
 * ListTools with the matching item tag. Reading dispatches child names in ReadFromXMLElem and
 * ReadFromJSONElem, which subclasses can override.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Xml;
using System.Collections.Generic;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
   [Serializable]
   public class MScheduledJobTypeInfo : IMessage
   {
      public MCode Code;
      /// <summary>
      /// The three lists start empty, so an instance that never had items still writes empty
      /// wrappers and arrays.
      /// </summary>
      public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
      public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
      public IList<MFormFieldInfo> Fields = new List<MFormFieldInfo>();
      public MScheduledJobTypeInfo()
      {
         InitializeSpecificFields();
      }

      public MScheduledJobTypeInfo(MScheduledJobTypeInfo toCopy)
      {
         // Code is cloned as its runtime type through a constructor taking the source object; a
         // null Code stays null.
         Code = toCopy.Code != null ? (MCode)System.Activator.CreateInstance(toCopy.Code.GetType(),toCopy.Code) : null;
         // A new list is made, but its entries are the same objects as in the source, so changing
         // an item through one instance shows in the other, while adding or removing items does
         // not.
         Labels = new List<MLocalizedLabel>(toCopy.Labels);
         Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
         Fields = new List<MFormFieldInfo>(toCopy.Fields);
      }

      public virtual void Initialize()
      {
         InitializeSpecificFields();
      }

      private void InitializeSpecificFields()
      {
      }

      /// <summary>
      /// Called with the reader on this message's start element; it returns with the reader on the
      /// matching end element, or still on the start element when that is self-closing.
      /// </summary>
      public virtual void ReadFromXML(DeserializationContext context)
      {
         int elemDepth = context.XmlTextReader.Depth + 1;
         if (context.XmlTextReader.IsEmptyElement)
         {
            return;
         }
         while (true)
         {
            context.XmlTextReader.Read();
            if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
               context.ErrorBag.PushContext(context.XmlTextReader.Name);
               bool read = ReadFromXMLElem(context);
               if (!read)
               {
                  context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
               }
               context.ErrorBag.PopContext();
            }
            else if (context.XmlTextReader.Depth < elemDepth)
            {
               break;
            }
         }
      }

      /// <summary>
      /// Each case returns true after handing its element to a reader; an unmatched name returns
      /// false, so ReadFromXML logs "Unknown tag read". The message subclasses in this set call the
      /// base version first and only then test their own tags.
      /// </summary>
      protected virtual bool ReadFromXMLElem(DeserializationContext context)
      {
         string elementName = context.XmlTextReader.Name;
         switch (elementName)
         {
            case "code":
             Code = (MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
             return true;
            case "labels":
            // The item tag "label" is passed together with the expected item type, matching what
            // WriteToXMLElem writes for each entry.
            ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
             return true;
            case "descriptions":
            ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
             return true;
            case "fields":
            ListTools<MFormFieldInfo>.ReadListInElement(Fields, context, "field", typeof(MFormFieldInfo));
             return true;
         }
         return false;
      }

      public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
      {
         if (rootTagOverride != null)
         {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
         }
         else
         {
            context.XmlTextWriter.WriteStartElement("MScheduledJobTypeInfo");
         }
         if (defaultType != null && !defaultType.Equals(GetType()))
         {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
         }
         WriteToXMLElem(context);
         context.XmlTextWriter.WriteEndElement();
      }
      
      protected virtual void WriteToXMLElem(SerializationContext context)
      {
         XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
         // The wrapper is written even when Labels is empty, giving an empty labels element; each
         // item is written with MLocalizedLabel as its default type, so only items of a subclass
         // get an sdstype attribute.
         context.XmlTextWriter.WriteStartElement("labels");
         foreach (MLocalizedLabel listElem in Labels)
         {
            listElem.WriteToXML(context, "label", typeof(MLocalizedLabel));
         }
         context.XmlTextWriter.WriteEndElement();
         context.XmlTextWriter.WriteStartElement("descriptions");
         foreach (MLocalizedDescription listElem in Descriptions)
         {
            listElem.WriteToXML(context, "description", typeof(MLocalizedDescription));
         }
         context.XmlTextWriter.WriteEndElement();
         context.XmlTextWriter.WriteStartElement("fields");
         foreach (MFormFieldInfo listElem in Fields)
         {
            listElem.WriteToXML(context, "field", typeof(MFormFieldInfo));
         }
         context.XmlTextWriter.WriteEndElement();
      }

      public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
      {
         context.JsonTextWriter.WriteStartObject();
         if (defaultType != null && !defaultType.Equals(GetType()))
         {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
         }
         WriteToJSONElem(context);
         context.JsonTextWriter.WriteEndObject();
      }


      public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
      {
         if (rootTagOverride != null)
         {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
         }
         else 
         {
            context.JsonTextWriter.WritePropertyName("MScheduledJobTypeInfo");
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
	    
      protected virtual void WriteToJSONElem(SerializationContext context)
      {
         JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
         context.JsonTextWriter.WritePropertyName("labels");
         // In JSON each list becomes an array, and items go through the unnamed WriteToJSON
         // overload because array entries have no property name.
         context.JsonTextWriter.WriteStartArray();
         foreach (MLocalizedLabel listElem in Labels)
         {
            listElem.WriteToJSON(context, typeof(MLocalizedLabel));
         }
         context.JsonTextWriter.WriteEndArray();
         context.JsonTextWriter.WritePropertyName("descriptions");
         context.JsonTextWriter.WriteStartArray();
         foreach (MLocalizedDescription listElem in Descriptions)
         {
            listElem.WriteToJSON(context, typeof(MLocalizedDescription));
         }
         context.JsonTextWriter.WriteEndArray();
         context.JsonTextWriter.WritePropertyName("fields");
         context.JsonTextWriter.WriteStartArray();
         foreach (MFormFieldInfo listElem in Fields)
         {
            listElem.WriteToJSON(context, typeof(MFormFieldInfo));
         }
         context.JsonTextWriter.WriteEndArray();
      }

      public virtual void ReadFromJSON(DeserializationContext context)
      {
         // The loop ends on the first EndObject it meets, so each handler must fully consume
         // nested objects and arrays, or their EndObject would end this loop early.
         while (context.JsonTextReader.TokenType != JsonToken.EndObject)
         {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
            {
               bool read = ReadFromJSONElem(context);
               if (!read)
               {
                  context.JsonTextReader.Skip();
               }
            }
            context.JsonTextReader.Read();
         }
      }

      protected virtual bool ReadFromJSONElem(DeserializationContext context)
      {
         string elementName = context.JsonTextReader.Value.ToString();
         switch (elementName)
         {
            case "code":
             // Moves onto the value before reading the code object, whereas the list cases below
             // hand ListTools the reader still on the property name.
             context.JsonTextReader.Read();
             Code = (MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
             return true;
            case "labels":
            ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
             return true;
            case "descriptions":
            ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
             return true;
            case "fields":
            ListTools<MFormFieldInfo>.ReadListInJsonElement(Fields, context, "field", typeof(MFormFieldInfo));
             return true;
         }
         return false;
      }
   }
}
