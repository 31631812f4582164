/*
 * Reads and writes search criteria for scheduled job runs in XML and JSON, reusing every field of
 * the inherited run search criteria. Each format has a pair of methods. A public outer one handles
 * the framing: the start and end element or object and the optional "sdstype" marker. A protected
 * inner one only writes or reads fields, and each override chains to base. Writing calls the inner
 * method between the outer one's start and end, and reading calls it once per child name.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Xml;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
   [Serializable]
   public class MScheduledJobRunSearchCriteria : MJobRunSearchCriteria
   {
      /// <summary>
      /// The base constructor runs first, then this class's own setup, which has nothing to set.
      /// </summary>
      public MScheduledJobRunSearchCriteria()
      {
         InitializeSpecificFields();
      }

      public MScheduledJobRunSearchCriteria(MScheduledJobRunSearchCriteria toCopy) : base(toCopy)
      {
      }

      public override void Initialize()
      {
         base.Initialize();
         InitializeSpecificFields();
      }

      private void InitializeSpecificFields()
      {
      }

      public override void ReadFromXML(DeserializationContext context)
      {
         // Direct children are one level below the current element; the loop ends at the first
         // node shallower than that, which in a well-formed document is this element's end tag.
         int elemDepth = context.XmlTextReader.Depth + 1;
         if (context.XmlTextReader.IsEmptyElement)
         {
            return;
         }
         while (true)
         {
            // Read runs before each check, so the start element the method was entered on is never
            // itself dispatched.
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

      protected override bool ReadFromXMLElem(DeserializationContext context)
      {
         if (base.ReadFromXMLElem(context))
         {
            return true;
         }
         string elementName = context.XmlTextReader.Name;
         switch (elementName)
         {
         }
         return false;
      }

      public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
      {
         if (rootTagOverride != null)
         {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
         }
         else
         {
            // Without an override the element is named after the class; a caller nesting it as a
            // field passes the field's tag instead.
            context.XmlTextWriter.WriteStartElement("MScheduledJobRunSearchCriteria");
         }
         if (defaultType != null && !defaultType.Equals(GetType()))
         {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
         }
         WriteToXMLElem(context);
         context.XmlTextWriter.WriteEndElement();
      }
      
      protected override void WriteToXMLElem(SerializationContext context)
      {
         base.WriteToXMLElem(context);
      }

      public override void WriteToJSON(SerializationContext context, System.Type defaultType)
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


      public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
      {
         if (rootTagOverride != null)
         {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
         }
         else 
         {
            context.JsonTextWriter.WritePropertyName("MScheduledJobRunSearchCriteria");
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
	    
      protected override void WriteToJSONElem(SerializationContext context)
      {
         base.WriteToJSONElem(context);
      }

      public override void ReadFromJSON(DeserializationContext context)
      {
         while (context.JsonTextReader.TokenType != JsonToken.EndObject)
         {
            // Only property names are dispatched; other tokens, such as a StartObject the reader
            // may still be on, are simply passed by the Read below.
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

      protected override bool ReadFromJSONElem(DeserializationContext context)
      {
         if (base.ReadFromJSONElem(context))
         {
            return true;
         }
         string elementName = context.JsonTextReader.Value.ToString();
         switch (elementName)
         {
         }
         return false;
      }
   }
}
