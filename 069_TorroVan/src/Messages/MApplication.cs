/*
 * Holds a list of MIndexModelInfo entries and moves it to and from XML and JSON through the
 * context objects passed in. ReadFromXML walks the child elements of the current element and hands
 * each one to ReadFromXMLElem, which recognises only "indexModels"; ReadFromJSON does the same for
 * JSON properties through ReadFromJSONElem. The writers emit an element or property named
 * "MApplication" or an override, an optional "sdstype" type marker, then the "indexModels" wrapper
 * with one entry per list item. All these methods are virtual, so a derived message can extend the
 * tag switches and the writers.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MApplication : IMessage {
      //var FIELDS begin
      public IList<MIndexModelInfo> IndexModels = new List<MIndexModelInfo>();
      //var FIELDS end

      public MApplication() {
         InitializeSpecificFields();
      }

      /// <summary>
      /// A new list is built, so adding or removing entries on either instance leaves the other
      /// unchanged, but both lists point to the same MIndexModelInfo objects.
      /// </summary>
      public MApplication(MApplication toCopy) {
        //copy begin
        IndexModels = new List<MIndexModelInfo>(toCopy.IndexModels);
        //copy end
      }


      public virtual void Initialize() {
         InitializeSpecificFields();
      }

      private void InitializeSpecificFields() {
      }


      public virtual void ReadFromXML(DeserializationContext context) {
         // Children sit one level below the current element: for a root at depth 0 they are at
         // depth 1, and the root's closing tag comes back to depth 0, which ends the loop below.
         var elementDepth = context.XmlTextReader.Depth + 1;

         // A self-closing element has no end tag, so reading on would run into the following
         // siblings.
         if (context.XmlTextReader.IsEmptyElement) {
            return;
         }

         while (true) {
            context.XmlTextReader.Read();

            // Nodes deeper than elementDepth, such as the content of an unknown tag, match neither
            // branch and are passed over.
            if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
               context.ErrorBag.PushContext(context.XmlTextReader.Name);

               // A false result means the tag is not one this class knows.
               bool isValid = ReadFromXMLElem(context);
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
         string tagName = context.XmlTextReader.Name;

         //xmlread begin
         switch (tagName) {
            case "indexModels" : ListTools<MIndexModelInfo>.ReadListInElement(IndexModels, context, "indexModel", typeof(MIndexModelInfo)); return true;
         }

         //xmlread end

         return false;
      }

      public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
         if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
         }
         else {
           context.XmlTextWriter.WriteStartElement("MApplication");
         }

         // The marker is written only when the caller names an expected type and this instance's
         // runtime type differs, for example a derived class written where MApplication is
         // expected; it holds the simple class name.
         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
         }

         WriteToXMLElem(context);
         context.XmlTextWriter.WriteEndElement();
      }


      protected virtual void WriteToXMLElem(SerializationContext context) {
         //xmlwrite begin
         context.XmlTextWriter.WriteStartElement("indexModels");
         foreach (var item in IndexModels){
            item.WriteToXML(context, "indexModel", typeof(MIndexModelInfo));
         }
         context.XmlTextWriter.WriteEndElement();
         //xmlwrite end
      }

      public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
         // This overload writes an unnamed object, as an array element needs; the overload below
         // first writes a property name, for use inside an enclosing object.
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
           context.JsonTextWriter.WritePropertyName("MApplication");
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
         context.JsonTextWriter.WritePropertyName("indexModels");
         context.JsonTextWriter.WriteStartArray();
         foreach (var item in IndexModels){
            item.WriteToJSON(context, typeof(MIndexModelInfo));
         }
         context.JsonTextWriter.WriteEndArray();
         //jsonwrite end
      }

      public virtual void ReadFromJSON(DeserializationContext context) {
         // Expects the reader inside the object and stops at the first EndObject token, so each
         // field handler must consume nested objects fully or the loop would end early.
         while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
               var validElement = ReadFromJSONElem(context);
               if (!validElement) {
                  // Skip on a property name passes over its whole value, nested objects and arrays
                  // included; the Read below then moves on to the next token.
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
            case "indexModels": ListTools<MIndexModelInfo>.ReadListInJsonElement(IndexModels, context, "indexModel", typeof(MIndexModelInfo)); return true;
         }

         //jsonread end

         return false;
      }

      //var METHODS begin

      //var METHODS end
   

    }
}
