/*
 * Converts an action carrying an object code expression and a nested security settings message to
 * and from XML and JSON, and copies it. The public WriteToXML and WriteToJSON methods open the
 * element or object and add an sdstype marker when a declared type is given that differs from the
 * runtime type. The protected Elem writers then fill in the base fields followed by these two.
 * ReadFromXML and ReadFromJSON iterate the children and dispatch each name to the Elem readers,
 * which return false for names that neither this class nor its base handles.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
    [Serializable] public class MActionUpdateSecurity : MAction
    {

        public string ObjectCodeExpression;
        /// <summary>
        /// May hold a subclass instance; the copy constructor works from its runtime type rather
        /// than the declared one.
        /// </summary>
        public MActionSecuritySettings SecuritySettings;



        public MActionUpdateSecurity() : base()
        {
            InitializeSpecificFields();
        }
        public MActionUpdateSecurity(MActionUpdateSecurity toCopy) : base(toCopy)
        {

            ObjectCodeExpression = toCopy.ObjectCodeExpression;
            // The new settings object is made through the source's runtime type and its
            // constructor taking that object, so a subclass stays a subclass; null is copied as
            // null.
            SecuritySettings = toCopy.SecuritySettings != null ? (MActionSecuritySettings)Activator.CreateInstance(toCopy.SecuritySettings.GetType(), toCopy.SecuritySettings) : null;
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
            // With the reader on this element at depth 0, fields are read at depth 1, and the end
            // tag at depth 0 stops the loop.
            int rootElemId = context.XmlTextReader.Depth + 1;
            // A self-closing tag leaves both fields as they were and consumes nothing more.
            if (context.XmlTextReader.IsEmptyElement) return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == rootElemId && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // A false result only logs a warning under the pushed tag name; reading
                    // continues with the next sibling.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();


                }
                else if (context.XmlTextReader.Depth < rootElemId) { break; }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base class gets the first chance at every tag, so its fields are matched before
            // the two here.
            if (base.ReadFromXMLElem(context)) return true;
            switch (context.XmlTextReader.Name)
            {
                case "objectCodeExpression":
                    this.ObjectCodeExpression = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "securitySettings":
                    this.SecuritySettings = (MActionSecuritySettings)XMLTools.ReadCompatibleObject(context, typeof(MActionSecuritySettings));
                    return true;
            }
            return false;
        }



        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
                else context.XmlTextWriter.WriteStartElement("MActionUpdateSecurity");
                if (defaultType != null && !defaultType.Equals(this.GetType()))
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                this.WriteToXMLElem(context);
                {
                    context.XmlTextWriter.WriteEndElement();
                }
            }

        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // The output order is base fields, then objectCodeExpression, then securitySettings;
            // both readers match by name, so they accept the fields in any order.
            XMLTools.WriteMandatoryStringInElement(this.ObjectCodeExpression, context, "objectCodeExpression");
            XMLTools.WriteMessageInElement(this.SecuritySettings, context, "securitySettings", typeof(MActionSecuritySettings));
        }


        /// <summary>
        /// Opens a nameless JSON object; any property name must already have been written by the
        /// caller.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            {
                context.JsonTextWriter.WriteStartObject();
                if (defaultType != null && !defaultType.Equals(this.GetType()))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }

        }
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null)
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                else context.JsonTextWriter.WritePropertyName("MActionUpdateSecurity");
                context.JsonTextWriter.WriteStartObject();
                if (defaultType != null && !defaultType.Equals(this.GetType()))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }

        }
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(this.ObjectCodeExpression, context, "objectCodeExpression");
            JSONTools.WriteMessageInElement(this.SecuritySettings, context, "securitySettings", typeof(MActionSecuritySettings));
        }


        public override void ReadFromJSON(DeserializationContext context)
        {
            JsonTextReader re = context.JsonTextReader;
            // Runs until it lands on an EndObject; field readers must finish on the last token of
            // their value so that this Read steps past nested objects.
            while (re.TokenType != JsonToken.EndObject)
            {
                if (re.TokenType == JsonToken.PropertyName)
                {
                    // Skip discards the unknown property's value, however deeply nested, with no
                    // error entry.
                    if (!ReadFromJSONElem(context))
                        re.Skip();
                }
                re.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) return true;

            JsonTextReader re = context.JsonTextReader;
            switch (re.Value.ToString())
            {
                case "objectCodeExpression":
                    this.ObjectCodeExpression = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "securitySettings":
                    // Moves from the property name onto the value so the compatible-object reader
                    // starts at the nested object's first token.
                    re.Read();
                    this.SecuritySettings = (MActionSecuritySettings)(JSONTools.ReadCompatibleObject(context, typeof(MActionSecuritySettings)));
                    return true;
            }
            return false;
        }

    }
}
