/*
 * Describes one variable of an XML import format, made of a name, an XPath and a mode code, and
 * converts it to and from XML and JSON. It implements IMessage directly, so unlike the other
 * messages it has no base fields, and its element readers and writers make no base calls. Both
 * formats use the same three names. The members are virtual, so a subclass can override the
 * element methods to handle further fields.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// Used as the item type of MImportXMLFormat.Variables, where each instance is written under
    /// the tag "variable" or as a bare JSON array entry.
    /// </summary>
    [Serializable]
    public class MImportXMLFormatVariable : IMessage
    {
        public String Name;
        public String Xpath;
        /// <summary>
        /// Mode is meant to hold one of the codes in ALL_MODE, "S" or "A", but the readers store
        /// whatever string they get without checking it against that array.
        /// </summary>
        public String Mode;
        public static readonly String MODE_STRING = "S";
        public static readonly String MODE_STRING_ARRAY = "A";
        public static readonly String[] ALL_MODE = {MODE_STRING, MODE_STRING_ARRAY};
        
        public MImportXMLFormatVariable()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// All three fields are strings, which are immutable, so the copy is independent of the
        /// source.
        /// </summary>
        public MImportXMLFormatVariable(MImportXMLFormatVariable toCopy)
        {
            Name = toCopy.Name;
            Xpath = toCopy.Xpath;
            Mode = toCopy.Mode;
        }
        
        /// <summary>
        /// Runs only this class's step, since there is no base class to reset first.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }
        
        /// <summary>
        /// Expects the reader on this variable's start element. Children one level deeper are
        /// dispatched, and the first node shallower than them, the end tag, stops the loop.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            int messageDepth = context.XmlTextReader.Depth+1;
            // A self-closing element has no children, so the method returns before any Read moves
            // past it.
            if (context.XmlTextReader.IsEmptyElement) return;
            while(true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == messageDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag adds only a warning. Its deeper content is passed over by the
                    // loop.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                    continue;
                }
                if (context.XmlTextReader.Depth < messageDepth)
                    break;
            }
        }
        
        /// <summary>
        /// Every field uses the mandatory string reader. An unknown name returns false so
        /// ReadFromXML can record the warning.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch(context.XmlTextReader.Name)
            {
                case "name":
                    Name = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "xpath":
                    Xpath = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "mode":
                    Mode = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
        
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MImportXMLFormatVariable");
            // sdstype is written only when an expected type is given and differs from the runtime
            // type, which for list items means a subclass of this class.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// Writes the three fields in declaration order. The readers match by name, so they do not
        /// need that order.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Name, context, "name");
            XMLTools.WriteMandatoryStringInElement(Xpath, context, "xpath");
            XMLTools.WriteMandatoryStringInElement(Mode, context, "mode");
        }
        
        /// <summary>
        /// Writes a bare object with no property name, the overload MImportXMLFormat uses for each
        /// array entry.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a named property with this object as its value. The class name is used when no
        /// override is given.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MImportXMLFormatVariable");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Name, context, "name");
            JSONTools.WriteMandatoryStringInElement(Xpath, context, "xpath");
            JSONTools.WriteMandatoryStringInElement(Mode, context, "mode");
        }
        
        /// <summary>
        /// Stops at the first EndObject token. Unknown properties have their whole value skipped,
        /// so they do not end the read early.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }
        
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value holds a property name here because ReadFromJSON calls this only on
            // PropertyName tokens. Names are matched case-sensitively.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "name":
                    Name = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "xpath":
                    Xpath = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "mode":
                    Mode = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
