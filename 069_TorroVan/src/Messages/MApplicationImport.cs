/*
 * Carries an import request, two override flags and a binary payload held in an MBinaryContent,
 * and moves it to and from XML and JSON. Reading walks the child elements or JSON properties and
 * sends each name through a switch to its field. The flags go through the mandatory-bool helpers,
 * and the payload goes through ReadCompatibleObject with MBinaryContent as the expected type.
 * Writing emits an element or object named "MApplicationImport" or an override, an optional
 * "sdstype" marker, and then the two flags followed by the "application" payload.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MApplicationImport : IMessage {
      //var FIELDS begin
      public bool OverrideJobs;
      public bool OverrideSearches;
      public MBinaryContent Application;
      //var FIELDS end

      public MApplicationImport() {
         InitializeSpecificFields();
      }

      public MApplicationImport(MApplicationImport toCopy) {
        //copy begin
        OverrideJobs = toCopy.OverrideJobs;
        OverrideSearches = toCopy.OverrideSearches;
        // Activator builds a copy of the payload's own runtime type by calling its constructor
        // with the original as argument, so a derived payload stays derived; that type needs such
        // a public constructor. A null payload stays null.
        Application = (toCopy.Application != null) ? (MBinaryContent)Activator.CreateInstance(toCopy.Application.GetType(), toCopy.Application) : null;
        //copy end
      }


      public virtual void Initialize() {
         InitializeSpecificFields();
      }

      private void InitializeSpecificFields() {
      }


      public virtual void ReadFromXML(DeserializationContext context) {
         // Fields are expected one level below the current element; the closing tag returns to the
         // parent's depth and ends the loop.
         var elementDepth = context.XmlTextReader.Depth + 1;

         // A self-closing element has no children and no end tag to wait for, so the loop would
         // otherwise read past it.
         if (context.XmlTextReader.IsEmptyElement) {
            return;
         }

         while (true) {
            context.XmlTextReader.Read();

            // Nodes nested deeper, such as the contents of an unknown tag, are passed over by both
            // branches.
            if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
               context.ErrorBag.PushContext(context.XmlTextReader.Name);

               bool isValid = ReadFromXMLElem(context);
               if (!isValid) {
                  // An unknown tag is only logged; reading carries on with the next sibling.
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
         string tagName = context.XmlTextReader.Name;

         //xmlread begin
         switch (tagName) {
            case "overrideJobs" : OverrideJobs = XMLTools.ReadMandatoryBoolInElement(context); return true;
            case "overrideSearches" : OverrideSearches = XMLTools.ReadMandatoryBoolInElement(context); return true;
            // The base type is passed as the expected type, so the element may hold a derived
            // payload; the result is cast back to MBinaryContent.
            case "application" : Application = (MBinaryContent)XMLTools.ReadCompatibleObject(context, typeof(MBinaryContent)); return true;
         }

         //xmlread end

         return false;
      }

      public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
         if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
         }
         else {
           context.XmlTextWriter.WriteStartElement("MApplicationImport");
         }

         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
         }

         WriteToXMLElem(context);
         context.XmlTextWriter.WriteEndElement();
      }


      protected virtual void WriteToXMLElem(SerializationContext context) {
         //xmlwrite begin
         XMLTools.WriteMandatoryBoolInElement(OverrideJobs, context, "overrideJobs");
         XMLTools.WriteMandatoryBoolInElement(OverrideSearches, context, "overrideSearches");
         // MBinaryContent as the default type means a derived payload gets an "sdstype" marker
         // with its own class name.
         XMLTools.WriteMessageInElement(Application, context, "application", typeof(MBinaryContent));
      //xmlwrite end
      }

      public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
         // This overload writes an unnamed object for array positions; the next one first names
         // the property for use inside an enclosing object.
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
           context.JsonTextWriter.WritePropertyName("MApplicationImport");
         }
         context.JsonTextWriter.WriteStartObject();
         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
         }

         WriteToJSONElem(context);
         context.JsonTextWriter.WriteEndObject();
      }

      protected virtual void WriteToJSONElem(SerializationContext context) {
         //jsonwrite begin
         JSONTools.WriteMandatoryBoolInElement(OverrideJobs, context, "overrideJobs");
         JSONTools.WriteMandatoryBoolInElement(OverrideSearches, context, "overrideSearches");
         JSONTools.WriteMessageInElement(Application, context, "application", typeof(MBinaryContent));
      //jsonwrite end
      }

      public virtual void ReadFromJSON(DeserializationContext context) {
         // The loop stops at the first EndObject token, so the payload handler must consume the
         // nested payload object fully.
         while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
               var validElement = ReadFromJSONElem(context);
               if (!validElement) {
                  // Skip drops the unknown property's whole value, including nested objects,
                  // before the Read below advances.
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
            case "overrideJobs" : OverrideJobs = JSONTools.ReadMandatoryBoolInElement(context); return true;
            case "overrideSearches" : OverrideSearches = JSONTools.ReadMandatoryBoolInElement(context); return true;
            // Unlike the flag cases, this case first moves the reader off the property name onto
            // the first token of the value, before the object reader runs.
            case "application" : context.JsonTextReader.Read(); Application = (MBinaryContent)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContent)); return true;
         }

         //jsonread end

         return false;
      }

      //var METHODS begin

      //var METHODS end
   

    }
}
