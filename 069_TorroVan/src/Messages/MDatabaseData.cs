using System;
using System.Xml;
using TorroVan.LowLevel;
using TorroVan.Messages;
using ZalmeZa.Tools;
using System.Collections;
using System.Collections.Generic; 

namespace TorroVan.Messages

{

/// <summary>
/// Class MDatabaseData.
/// Implements the <see cref="TorroVan.LowLevel.IMessage" />
/// </summary>
/// <seealso cref="TorroVan.LowLevel.IMessage" />
[Serializable]
public class MDatabaseData : IMessage
{
        /// <summary>
        /// Language specific labels.
        /// </summary>
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
        /// <summary>
        /// Database description.
        /// </summary>
        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

        /// <summary>
        /// Initializes a new instance of the <see cref="MDatabaseData"/> class.
        /// </summary>
        public MDatabaseData()
        {
            // No fields need defaults, so InitializeSpecificFields leaves the empty lists from the
            // field initializers as they are.
            InitializeSpecificFields();
        }  
       
        /// <summary>
        /// Initializes a new instance of the <see cref="MDatabaseData"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MDatabaseData(MDatabaseData toCopy)
        {
            // New lists holding the same label and description references. The copy's lists can
            // change on their own, but the elements are shared.
            Labels = new List<MLocalizedLabel>(toCopy.Labels);
            Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
        }   
       

        /// <summary>
        /// Setup default values for the message.
        /// </summary>
        public virtual void Initialize()
        {            
            InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Reads from XML.
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Child fields are expected exactly one level below the start tag the reader is on
            // now.
            int baseDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag to stop at. The lists stay as they were.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while(true)
            {
                // Anything that is not a direct child element is stepped over until the depth
                // drops below baseDepth.
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
                {
                    // Each field is read inside an error context named after its tag. The push and
                    // pop must stay paired.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) 
                    {
                        // An unknown child only adds a warning. Reading goes on.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();   
                }
                else if (context.XmlTextReader.Depth < baseDepth)
                {
                    // Depth below baseDepth means the end tag of this element has been reached.
                    break;
                }
            }   
        }

        /// <summary>
        /// Read from XML the element.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns><c>true</c> if a sub-element has been successfully read,<c>false</c> otherwise.</returns>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) 
        {
            switch(context.XmlTextReader.Name)
            {
                case "labels":
                    // Entries are appended to Labels without clearing it, so reading into a filled
                    // message keeps the old labels too.
                    ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    // The item tag names "label" and "description" must match the ones used in
                    // WriteToXMLElem.
                    ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Write to XML.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="rootTagOverride">Overrides the root tag name.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDatabaseData");
            }
            // sdstype is only written when the runtime type differs from the type the reader
            // expects, so the reader can build the subclass.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();   
        }

        /// <summary>
        /// Write listed elements to XML.
        /// </summary>
        /// <param name="context">The context.</param>
        protected virtual void WriteToXMLElem(SerializationContext context) 
        {
            // Both wrappers are always written, even for empty lists, so the output always has a
            // labels and a descriptions element.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach(MLocalizedLabel tempMessage in Labels)
            {
                tempMessage.WriteToXML(context,"label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach(MLocalizedDescription tempMessage in Descriptions)
            {
                tempMessage.WriteToXML(context,"description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write listed elements to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload is for array items and writes no property name. The rootTagOverride
            // overload writes the name first.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="rootTagOverride">Overrides the root tag name.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDatabaseData"); 
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) 
            {
               context.JsonTextWriter.WritePropertyName("sdstype");
               context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();   
            
        }
        /// <summary>
        /// Write listed elements to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        protected virtual void WriteToJSONElem(SerializationContext context) 
        {
            // Both arrays are always present in the output, even when empty.
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach(MLocalizedLabel tempMessage in Labels)
            {
                tempMessage.WriteToJSON(context,typeof(MLocalizedLabel));
            }
             context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach(MLocalizedDescription tempMessage in Descriptions)
            {
                tempMessage.WriteToJSON(context,typeof(MLocalizedDescription));
            }
             context.JsonTextWriter.WriteEndArray();
        }
        /// <summary>
        /// Reads from JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {    
            // The loop starts inside this message's object and stops at its EndObject, which is
            // the only one reached here because the list readers consume nested items whole.
            while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if(!ReadFromJSONElem(context))
                    {
                        // Skip passes over the unknown property's entire value, so its nested
                        // tokens are not mistaken for this message's end.
                        context.JsonTextReader.Skip();
                    }
                }
                // This also moves the reader past a value a handler left the reader on.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read from JSON the element.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns><c>true</c> if a sub-element has been successfully read,<c>false</c> otherwise.</returns>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) 
        {
            // Here the reader is on a PropertyName token, so Value is the property name.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "labels":
                    // Items are appended to the existing list and it is not cleared.
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                default:
                    return false;
            }
        } 
    }
}
