/*
 * Carries a key and value pair of strings and writes or reads it as XML or JSON. AttributeKey goes
 * through the Mandatory string helpers and AttributeValue through the Optional ones. Readers walk
 * child elements or JSON properties and pass each name to a switch that assigns the matching
 * field. Unknown names become a warning in XML and are skipped in JSON.
 */
using System;
using System.Xml;

using Newtonsoft.Json;
using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages {
[Serializable]
public class MWFAttribute : IMessage {
    #region Sdt variables
    public string                    AttributeKey ;
    public string                    AttributeValue ;
    #endregion


    public MWFAttribute() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Both fields are strings, so copying the references yields a copy that toCopy cannot change
    /// later.
    /// </summary>
    public MWFAttribute(MWFAttribute toCopy)
    {
        AttributeKey = toCopy.AttributeKey;
        AttributeValue = toCopy.AttributeValue;
    }

    public virtual void Initialize() {
        InitializeSpecificFields();
    }
    private void InitializeSpecificFields() {
    }

    #region XML serialization & deserialization
    /// <summary>
    /// Children are at Depth + 1; reaching a node above that level, this element's end tag, ends
    /// the loop. A self-closing element returns immediately because it has no children and no end
    /// tag.
    /// </summary>
    public virtual void ReadFromXML(DeserializationContext context)
    {
        int initialDepth = context.XmlTextReader.Depth + 1;

        if(context.XmlTextReader.IsEmptyElement)
            return;

        while( true )
        {
            context.XmlTextReader.Read();

            // Only direct child elements reach the switch; their text and end tags are read past
            // by later iterations.
            if( context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element )
            { 
                context.ErrorBag.PushContext( context.XmlTextReader.Name );

                if( !ReadFromXMLElem(context) ) //Unknown tag
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

                context.ErrorBag.PopContext();
            }
            else if( context.XmlTextReader.Depth < initialDepth )
                break;
        }

    }

    /// <summary>
    /// A missing tag leaves the field unchanged, null on a new instance; a repeated tag keeps the
    /// later value.
    /// </summary>
    protected virtual bool ReadFromXMLElem( DeserializationContext context )
    {
         switch( context.XmlTextReader.Name )
         {
            
            case "attributeKey":  
                AttributeKey =  XMLTools.ReadMandatoryStringInElement(context);
                return true;
                
            case "attributeValue":  
                AttributeValue =  XMLTools.ReadOptionalStringInElement(context);
                return true;
                
             default:
                return false;
         }
    }


        /// <summary>
        /// Uses the given tag or "MWFAttribute", and adds sdstype only when defaultType is set and
        /// differs from the runtime type.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFAttribute");

            if(defaultType != null && (!defaultType.Equals(GetType())) )
                context.XmlTextWriter.WriteAttributeString( "sdstype", GetType().Name );

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// attributeKey is always written before attributeValue; the reader matches by name and
        /// does not rely on that order.
        /// </summary>
        protected virtual void WriteToXMLElem( SerializationContext context )
        {

            XMLTools.WriteMandatoryStringInElement(AttributeKey, context, "attributeKey");
            
            XMLTools.WriteOptionalStringInElement(AttributeValue, context, "attributeValue");
            
        }

    #endregion

    #region JSON serialization & deserialization
        /// <summary>
        /// Unnamed object form for array items; sdstype, when written, is the first property.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName( "sdstype" );
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Needs an open object on the writer so a property name is allowed; writes the name, then
        /// the object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFAttribute");

            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName( "sdstype" );
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem( SerializationContext context )
        {

            JSONTools.WriteMandatoryStringInElement(AttributeKey, context, "attributeKey");
            
            JSONTools.WriteOptionalStringInElement(AttributeValue, context, "attributeValue");
            
        }

        /// <summary>
        /// Stops at the first EndObject token seen after a Read, so field readers must not leave
        /// the reader inside a nested object. If called on StartObject, the first pass only
        /// advances to the first property.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {

            while( context.JsonTextReader.TokenType != JsonToken.EndObject )
            {
                if( context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if( !ReadFromJSONElem(context) )//Tag not recognized
                        context.JsonTextReader.Skip();

                context.JsonTextReader.Read(); //by default, proceed to next token.
            }
        }


        protected virtual bool ReadFromJSONElem( DeserializationContext context )
        {
            // Switches on the property name; an unknown name returns false and ReadFromJSON skips
            // its value.
            switch( context.JsonTextReader.Value.ToString() )
            {
                
                case "attributeKey":
                    AttributeKey =  JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                    
                case "attributeValue":
                    AttributeValue =  JSONTools.ReadOptionalStringInElement(context);
                    return true;
                    
                default:
                    return false;
            }
        }
    #endregion
}
}
