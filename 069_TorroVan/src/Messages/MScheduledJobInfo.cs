/*
 * Reads and writes a scheduled job's info in XML and JSON, adding one nested details object to the
 * inherited job info. Reading walks the children of the current element or object and passes each
 * name first to the base class and then to this class's own switch, so a base tag takes priority
 * over "details". Writing opens the element or object and adds an "sdstype" marker when needed. It
 * then lets the base write its fields and appends "details" last. The copy constructor clones
 * Details as its runtime type.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Xml;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
   [Serializable]
   public class MScheduledJobInfo : MJobInfo
   {
      /// <summary>
      /// May be null; the copy constructor keeps it null, and it is set only when a "details" child
      /// is read.
      /// </summary>
      public MScheduledJobDetails Details;
      public MScheduledJobInfo()
      {
         InitializeSpecificFields();
      }

      public MScheduledJobInfo(MScheduledJobInfo toCopy) : base(toCopy)
      {
         // Activator builds a new object of Details' runtime type through a constructor that takes
         // the source object, so a subclass of MScheduledJobDetails stays that subclass; if that
         // type has no such constructor the call throws.
         Details = toCopy.Details != null ? (MScheduledJobDetails)System.Activator.CreateInstance(toCopy.Details.GetType(),toCopy.Details) : null;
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
         // Fields sit one level below the element the reader is on; e.g. a root at depth 0 has its
         // fields at depth 1, and its closing tag, back at depth 0, ends the loop.
         int elemDepth = context.XmlTextReader.Depth + 1;
         // A self-closing element has no children and no end tag; returning here leaves the reader
         // on it instead of consuming the node after it.
         if (context.XmlTextReader.IsEmptyElement)
         {
            return;
         }
         while (true)
         {
            context.XmlTextReader.Read();
            if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
            {
               // The tag name is pushed so warnings from this child are recorded under it, and
               // popped afterwards so it does not carry over to the next sibling.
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
            case "details":
             Details = (MScheduledJobDetails)XMLTools.ReadCompatibleObject(context,typeof(MScheduledJobDetails));
             return true;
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
            context.XmlTextWriter.WriteStartElement("MScheduledJobInfo");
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
         XMLTools.WriteMessageInElement(Details, context, "details", typeof(MScheduledJobDetails));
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
            context.JsonTextWriter.WritePropertyName("MScheduledJobInfo");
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
         JSONTools.WriteMessageInElement(Details, context, "details", typeof(MScheduledJobDetails));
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
                  // For an unrecognised property, Skip moves past its value, including any nested
                  // object or array, before the Read below advances.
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
            case "details":
             // Moves from the property name onto its value before the nested object is read.
             context.JsonTextReader.Read();
             Details = (MScheduledJobDetails)JSONTools.ReadCompatibleObject(context,typeof(MScheduledJobDetails));
             return true;
         }
         return false;
      }
   }
}
