/*
 * Serves as a base message with no fields of its own, holding only the XML and JSON handling it
 * shares with the other messages. Writing produces an empty element or object named after the
 * class or an override. It adds an "sdstype" marker when a derived instance is written against
 * this base type. The tag and property switches are empty, so on read every child XML element
 * gives an unknown-tag warning and every JSON property is skipped. A derived class adds fields by
 * overriding the protected virtual element methods.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MAuthenticationMethodConfigurationBase : IMessage {
      //var FIELDS begin
      

      /*
       Empty placeholder type to indicate authentication configuration options
      */
      //var FIELDS end

      public MAuthenticationMethodConfigurationBase() {
         InitializeSpecificFields();
      }

      public MAuthenticationMethodConfigurationBase(MAuthenticationMethodConfigurationBase toCopy) {
        //copy begin
        //copy end
      }


      public virtual void Initialize() {
         InitializeSpecificFields();
      }

      private void InitializeSpecificFields() {
      }


      public virtual void ReadFromXML(DeserializationContext context) {
         // Children would sit one level down; the closing tag at the parent's depth ends the loop.
         var elementDepth = context.XmlTextReader.Depth + 1;

         // A self-closing element, the usual form here since nothing is written inside it, ends
         // reading at once.
         if (context.XmlTextReader.IsEmptyElement) {
            return;
         }

         while (true) {
            context.XmlTextReader.Read();

            if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
               context.ErrorBag.PushContext(context.XmlTextReader.Name);

               bool isValid = ReadFromXMLElem(context);
               // With the switch empty, any child element reaches this warning unless a derived
               // class handles it.
               if (!isValid) {
                  context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
               }

               context.ErrorBag.PopContext();
            }
            else 
            if (context.XmlTextReader.Depth < elementDepth) {
               break;
            }
         }
      }

      protected virtual bool ReadFromXMLElem(DeserializationContext context) {
         // The switch has no cases, so false is returned for every tag name.
         string tagName = context.XmlTextReader.Name;

         //xmlread begin
         switch (tagName) {
         }

         //xmlread end

         return false;
      }

      public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
         if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
         }
         else {
           context.XmlTextWriter.WriteStartElement("MAuthenticationMethodConfigurationBase");
         }

         // A derived instance written with this base as defaultType records its own class name in
         // this attribute.
         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
         }

         WriteToXMLElem(context);
         context.XmlTextWriter.WriteEndElement();
      }


      /// <summary>
      /// Left empty here; a derived class overrides it to write its fields inside the element that
      /// WriteToXML opens.
      /// </summary>
      protected virtual void WriteToXMLElem(SerializationContext context) {
         //xmlwrite begin
      //xmlwrite end
      }

      public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
         // This overload writes an unnamed object; the next one first writes a property name.
         context.JsonTextWriter.WriteStartObject();
         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
         }

         WriteToJSONElem(context);
         context.JsonTextWriter.WriteEndObject();
      }

      public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
         if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
         }
         else {
           context.JsonTextWriter.WritePropertyName("MAuthenticationMethodConfigurationBase");
         }
         context.JsonTextWriter.WriteStartObject();
         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
         }

         WriteToJSONElem(context);
         context.JsonTextWriter.WriteEndObject();
      }

      /// <summary>
      /// Empty, so the JSON object holds at most the "sdstype" property.
      /// </summary>
      protected virtual void WriteToJSONElem(SerializationContext context) {
         //jsonwrite begin
      //jsonwrite end
      }

      public virtual void ReadFromJSON(DeserializationContext context) {
         // Stops at the first EndObject token, which for this class is the end of its own object.
         while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
               var validElement = ReadFromJSONElem(context);
               if (!validElement) {
                  // Skip passes over the unknown property's value, nested objects included, so an
                  // inner EndObject does not end the loop early.
                  context.JsonTextReader.Skip();
               }
            }

            context.JsonTextReader.Read();
         }
      }

      protected virtual bool ReadFromJSONElem(DeserializationContext context) {
         string fieldName = context.JsonTextReader.Value.ToString();

         //jsonread begin
         switch (fieldName) {
         }

         //jsonread end

         return false;
      }

      //var METHODS begin

      //var METHODS end
   

    }
}
