/*
 * Adds no data to the inherited job run info: every field is read and written by the base class,
 * and this class contributes only its runtime type and its default root name. When writing, that
 * type is compared with the caller's expected type, and if they differ its name is stored as
 * "sdstype". Reading walks child elements or JSON properties by name, warns about unknown XML tags
 * and skips unknown JSON properties.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Xml;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
   [Serializable]
   public class MScheduledJobRunInfo : MJobRunInfo
   {
      public MScheduledJobRunInfo()
      {
         InitializeSpecificFields();
      }

      /// <summary>
      /// Only base fields are copied, since the class has none of its own.
      /// </summary>
      public MScheduledJobRunInfo(MScheduledJobRunInfo toCopy) : base(toCopy)
      {
      }

      /// <summary>
      /// The base reset runs first, then this class's own step, which has nothing to set.
      /// </summary>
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
         // With no cases, every tag the base rejects ends here and returns false, which
         // ReadFromXML reports as a warning.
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
            context.XmlTextWriter.WriteStartElement("MScheduledJobRunInfo");
         }
         // The marker is written only when the caller names an expected type and the object is of
         // another one; e.g. a subclass written where MScheduledJobRunInfo is expected gets
         // sdstype set to the subclass name, while an exact match writes none.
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

      /// <summary>
      /// Writes an unnamed object, as needed for array items; the overload below first writes a
      /// property name, for use as a field of an enclosing object.
      /// </summary>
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
            context.JsonTextWriter.WritePropertyName("MScheduledJobRunInfo");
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
         // Expects the reader inside this object and stops on its EndObject token, leaving the
         // reader there.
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
