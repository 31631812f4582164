/*
 * Search criteria for scheduled jobs that carry only the fields of the inherited job search
 * criteria and convert them to and from XML and JSON. The write methods emit a wrapper named after
 * the class or after a tag the caller gives, optionally mark the runtime type with "sdstype", and
 * delegate the contents to the base. The read methods loop over the wrapper's children and pass
 * each name to the base; with no cases of its own, anything the base rejects counts as unknown.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Xml;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
   [Serializable]
   public class MScheduledJobSearchCriteria : MJobSearchCriteria
   {
      public MScheduledJobSearchCriteria()
      {
         InitializeSpecificFields();
      }

      /// <summary>
      /// Copies the inherited criteria through the base copy constructor; there are no fields of
      /// its own.
      /// </summary>
      public MScheduledJobSearchCriteria(MScheduledJobSearchCriteria toCopy) : base(toCopy)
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
         int elemDepth = context.XmlTextReader.Depth + 1;
         if (context.XmlTextReader.IsEmptyElement)
         {
            return;
         }
         while (true)
         {
            context.XmlTextReader.Read();
            // A child's end tag is at the same depth as its start, so the node-type check keeps it
            // from being dispatched a second time.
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
            context.XmlTextWriter.WriteStartElement("MScheduledJobSearchCriteria");
         }
         if (defaultType != null && !defaultType.Equals(GetType()))
         {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
         }
         // The inner write runs between the start and end element, so the fields nest inside it;
         // the sdstype attribute must come before it, since an XML writer takes attributes only
         // straight after a start tag.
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
            context.JsonTextWriter.WritePropertyName("MScheduledJobSearchCriteria");
         }
         // The property name is written before the object, so this overload must be called while
         // an enclosing object is open.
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
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
            {
               bool read = ReadFromJSONElem(context);
               if (!read)
               {
                  // Skip on a property name passes over its whole value, so an unknown nested
                  // object or array is not parsed as fields of this one.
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
         // On a PropertyName token the reader's Value is the name; ReadFromJSON calls here only on
         // such tokens.
         string elementName = context.JsonTextReader.Value.ToString();
         switch (elementName)
         {
         }
         return false;
      }
   }
}
