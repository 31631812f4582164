/*
 * Carries export settings, a mode code, an export type code and a list of exported item strings,
 * and moves them to and from XML and JSON. The read methods walk the children of the current XML
 * element or the properties of the current JSON object and send each name through a switch to the
 * matching field. Unknown XML tags raise a warning, and unknown JSON properties are skipped. The
 * write methods open an element or object named after the class or an override. They add an
 * "sdstype" marker when the runtime type differs from the expected one, then emit the three fields
 * in a fixed order.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MApplicationExportOptions : IMessage {
      //var FIELDS begin
      public string Mode;
      /// <summary>
      /// Mode holds one of these three codes; ALL_MODE gathers them in one array.
      /// </summary>
      public static readonly string MODE_ACTIVE_ONLY = "AO";
      public static readonly string MODE_ACTIVE_WITH_INACTIVE_DEPS = "AI";
      public static readonly string MODE_ACTIVE_WITHOUT_INACTIVE_DEPS = "AA";
      public static readonly string[] ALL_MODE = { MODE_ACTIVE_ONLY, MODE_ACTIVE_WITH_INACTIVE_DEPS, MODE_ACTIVE_WITHOUT_INACTIVE_DEPS };
      public string ExportType;
      /// <summary>
      /// ExportType holds one of these two codes, gathered in ALL_EXPORTTYPE.
      /// </summary>
      public static readonly string EXPORTTYPE_FULL = "F";
      public static readonly string EXPORTTYPE_CUSTOM = "C";
      public static readonly string[] ALL_EXPORTTYPE = { EXPORTTYPE_FULL, EXPORTTYPE_CUSTOM };
      public IList<string> ExportedItems = new List<string>();
      //var FIELDS end

      public MApplicationExportOptions() {
         InitializeSpecificFields();
      }

      public MApplicationExportOptions(MApplicationExportOptions toCopy) {
        //copy begin
        Mode = toCopy.Mode;
        ExportType = toCopy.ExportType;
        // Strings are immutable, so copying the list gives the new instance its own item list that
        // changes to the original cannot reach.
        ExportedItems = new List<string>(toCopy.ExportedItems);
        //copy end
      }


      public virtual void Initialize() {
         InitializeSpecificFields();
      }

      private void InitializeSpecificFields() {
      }


      public virtual void ReadFromXML(DeserializationContext context) {
         // For a root element at depth 0 the fields are read at depth 1, and the closing tag at
         // depth 0 ends the loop.
         var elementDepth = context.XmlTextReader.Depth + 1;

         // An element like <MApplicationExportOptions/> has no end tag and no children, so the
         // loop is skipped and all fields keep their current values.
         if (context.XmlTextReader.IsEmptyElement) {
            return;
         }

         while (true) {
            context.XmlTextReader.Read();

            // Deeper nodes, such as the contents of an unknown tag, match neither branch and are
            // passed over.
            if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
               // The push and pop bracket the handler, so the pushed context is removed even when
               // the tag is unknown.
               context.ErrorBag.PushContext(context.XmlTextReader.Name);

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
            // Each case returns true, which keeps the caller from logging the unknown-tag warning.
            case "mode" : Mode = XMLTools.ReadMandatoryStringInElement(context); return true;
            case "exportType" : ExportType = XMLTools.ReadMandatoryStringInElement(context); return true;
            // The existing ExportedItems list instance is passed to the helper rather than being
            // replaced.
            case "exportedItems" : XMLTools.ReadStringListInElement(ExportedItems, context, "exportedItem"); return true;
         }

         //xmlread end

         return false;
      }

      public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
         if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
         }
         else {
           context.XmlTextWriter.WriteStartElement("MApplicationExportOptions");
         }

         if ((defaultType!=null) && !defaultType.Equals(this.GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
         }

         WriteToXMLElem(context);
         context.XmlTextWriter.WriteEndElement();
      }


      protected virtual void WriteToXMLElem(SerializationContext context) {
         //xmlwrite begin
         XMLTools.WriteMandatoryStringInElement(Mode, context, "mode");
         XMLTools.WriteMandatoryStringInElement(ExportType, context, "exportType");
         // The "exportedItems" wrapper is always written, so an empty list gives an empty wrapper
         // element.
         context.XmlTextWriter.WriteStartElement("exportedItems");
         foreach (string s in ExportedItems) {
 		      XMLTools.WriteMandatoryStringInElement(s, context, "exportedItem");
		   }
         context.XmlTextWriter.WriteEndElement();
      //xmlwrite end
      }

      public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
         // This overload writes an unnamed object, for use as an array element; the next one
         // writes a property name first.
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
           context.JsonTextWriter.WritePropertyName("MApplicationExportOptions");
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
         JSONTools.WriteMandatoryStringInElement(Mode, context, "mode");
         JSONTools.WriteMandatoryStringInElement(ExportType, context, "exportType");
         context.JsonTextWriter.WritePropertyName("exportedItems");
         context.JsonTextWriter.WriteStartArray();
         foreach (string s in ExportedItems) {
 		      // Null entries are left out of the JSON array, so a list holding "x" and null is
 		      // written as ["x"].
 		      if (s != null) {
 		         context.JsonTextWriter.WriteValue(s);
 		      }
		   }
		   context.JsonTextWriter.WriteEndArray();
      //jsonwrite end
      }

      public virtual void ReadFromJSON(DeserializationContext context) {
         // Stops at the first EndObject token, so each handler must leave the reader past any
         // nested object it reads.
         while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
               var validElement = ReadFromJSONElem(context);
               if (!validElement) {
                  // Skip passes over the unknown property's whole value before the Read below
                  // moves on.
                  context.JsonTextReader.Skip();
               }
            }

            context.JsonTextReader.Read();
         }
      }

      protected virtual bool ReadFromJSONElem(DeserializationContext context) {
         // Value is a property name here, because the loop calls this only on PropertyName tokens.
         string fieldName = context.JsonTextReader.Value.ToString();

         //jsonread begin
         switch (fieldName) {
            case "mode" : Mode = JSONTools.ReadMandatoryStringInElement(context); return true;
            case "exportType" : ExportType = JSONTools.ReadMandatoryStringInElement(context); return true;
            case "exportedItems" : JSONTools.ReadStringListInElement(ExportedItems, context, "exportedItem"); return true;
         }

         //jsonread end

         return false;
      }

      //var METHODS begin

      //var METHODS end
   

    }
}
