/*
 * Pairs a decimal Weight with a string Theme and converts the pair to and from XML and JSON, each
 * as a mandatory element or property named weight and theme. The writers open an element or
 * object, add an sdstype marker when the runtime class differs from the expected type, and pass
 * the fields to the virtual *Elem methods. The readers walk the fields and dispatch them by name.
 * They add a warning for an unknown XML tag and skip an unknown JSON property. The two fields can
 * arrive in either order.
 */
using System;using System.Collections.Generic;using System.Xml;using Newtonsoft.Json;using TorroVan.LowLevel;using ZalmeZa.Tools;using Tools=ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MWeightedTheme : IMessage
    {
        /// <summary>
        /// Weight is 0 and Theme is null until they are assigned or read.
        /// </summary>
        public decimal Weight;
        public string Theme;

        // Normal contructor
        public MWeightedTheme()
        {
            InitializeSpecificFields();
        }
        // Copy constructor
        public MWeightedTheme(MWeightedTheme toCopy)
        {
            // Both fields are a value type and an immutable string, so a field-by-field copy gives
            // an independent object.
            Weight=toCopy.Weight;
            Theme=toCopy.Theme;

        }
        // Virtual initialize method
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public virtual void Initialize()
        {
        // Initialization of generated specific fields
            InitializeSpecificFields();
        }

        // Initialization of specific fields initialization
        // Generated initialization is done in the constructor
        private void InitializeSpecificFields()
        {
        }
        #pragma warning disable 561,162

        /// <summary>
        /// Reads up to the end tag of the element the reader is on. An empty element returns at
        /// once, because it has no end tag to stop at.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {   // We assume we're already into the element, so we'll read all until we
            // reach the end of the element, i.e. nodetype=endelement and
            // depth = depthbeginning .
            if (context.XmlTextReader.IsEmptyElement) return;
            // Example: a start element at depth 0 has weight and theme at depth 1. The end tag at
            // depth 0 is shallower, so it ends the loop and stays the current node.
            int depth = context.XmlTextReader.Depth+1;
            while (context.XmlTextReader.Read())
            {
                if (context.XmlTextReader.Depth == depth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        // The tag name is pushed onto the error bag's context while the field is
                        // read and popped afterwards. An unknown tag yields a warning and reading
                        // goes on.
                        if(!ReadFromXMLElem(context))
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }
        /// <summary>
        /// Returns true only for weight and theme. Matching is by exact, case-sensitive tag name.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch(context.XmlTextReader.Name)
            {
                case "weight":
                    // The element content is parsed as a decimal. If weight or theme appears
                    // twice, the later value wins.
                    Weight=XMLTools.ReadMandatoryDecimalInElement(context);
                    return true;
                case "theme":
                    Theme=XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        #pragma warning restore

        //XML Serialization
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
	{
            // The element name defaults to MWeightedTheme unless the caller passes an override
            // tag.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWeightedTheme");
            if (defaultType!=null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
	{
            // Weight is written before Theme, but neither reader depends on that order.
            XMLTools.WriteMandatoryDecimalInElement(Weight,context,"weight");
            XMLTools.WriteMandatoryStringInElement(Theme,context,"theme");
        }

        //JSON Serialization
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object, as used for items inside a JSON array.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            // This overload writes a property name first, so it must be called inside an enclosing
            // object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWeightedTheme");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            // The JSON property names match the XML element names, weight and theme.
            JSONTools.WriteMandatoryDecimalInElement(Weight,context,"weight");
            JSONTools.WriteMandatoryStringInElement(Theme,context,"theme");
        }

        // JSON Deserialization
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Expects the reader inside this object and ends on its EndObject token. Tokens that
            // are not property names are stepped over by the Read at the bottom.
            while(!(context.JsonTextReader.TokenType == JsonToken.EndObject))
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // For an unknown property, Skip moves to the end of its value, so the Read
                    // below reaches the next property or the closing brace.
                    if(!ReadFromJSONElem(context))
                    {
                        // Unknown entry
                        context.JsonTextReader.Skip();
                    }

                }
                context.JsonTextReader.Read();
            }
        }
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the name, so ToString gives the key to match.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "weight":
                    // A repeated weight property overwrites the earlier value, so the last one
                    // wins.
                    Weight=JSONTools.ReadMandatoryDecimalInElement(context);
                    return true;
                case "theme":
                    Theme=JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
    }
}
