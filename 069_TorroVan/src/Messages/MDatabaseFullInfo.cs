using System;
using System.Xml;
using TorroVan.LowLevel;
using TorroVan.Messages;
using ZalmeZa.Tools;

namespace TorroVan.Messages

{
/// <summary>
/// Class MDatabaseFullInfo.
/// Implements the <see cref="TorroVan.Messages.MDatabaseCreateData" />
/// </summary>
/// <seealso cref="TorroVan.Messages.MDatabaseCreateData" />
[Serializable]
public class MDatabaseFullInfo : MDatabaseCreateData
{
        /// <summary>
        /// State of the database.
        /// </summary>
        public MState State;

        /// <summary>
        /// Initializes a new instance of the <see cref="MDatabaseFullInfo"/> class.
        /// </summary>
        public MDatabaseFullInfo()
        {
            InitializeSpecificFields();
        }  
       
        /// <summary>
        /// Initializes a new instance of the <see cref="MDatabaseFullInfo"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MDatabaseFullInfo(MDatabaseFullInfo toCopy) :base(toCopy)
        {
            // Builds a new instance of the runtime type of State, passing the original to it, so a
            // subclass of MState is kept. That type needs a constructor taking the instance to
            // copy. A null State stays null. The base constructor has already copied the inherited
            // fields.
            State = toCopy.State == null ? null : (MState)Activator.CreateInstance(toCopy.State.GetType(),toCopy.State);
        }   
       

        /// <summary>
        /// Setup default values for the message.
        /// </summary>
        public override void Initialize()
        {            
            // Base defaults are set first, then the fields of this class.
            base.Initialize();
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
        public override void ReadFromXML(DeserializationContext context)
        {
            // Same depth walk as the base. It is repeated here, but every child is passed to the
            // overridden ReadFromXMLElem, so state is read too.
            int baseDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element leaves every field, inherited ones included, as it was.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while(true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) 
                    {
                        // Tags known to neither this class nor the base only add a warning.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();   
                }
                else if (context.XmlTextReader.Depth < baseDepth)
                {
                    break;
                }
            }   
        }

        /// <summary>
        /// Read from XML the element.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns><c>true</c> if a sub-element has been successfully read,<c>false</c> otherwise.</returns>
        protected override bool ReadFromXMLElem(DeserializationContext context) 
        {
            // Inherited tags are tried first. A name handled by the base can never reach the
            // switch below.
            if (base.ReadFromXMLElem (context))
            {
              return true;
            }
            switch(context.XmlTextReader.Name)
            {
                case "state":
                    // The object read may be of a subclass of MState, chosen from the element's
                    // content.
                    State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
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
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                // The default element name is this class's name, not the base one. A reader
                // expecting MDatabaseCreateData needs sdstype to build this type.
                context.XmlTextWriter.WriteStartElement("MDatabaseFullInfo");
            }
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
        protected override void WriteToXMLElem(SerializationContext context) 
        {
            // Inherited fields are written first and state comes last, after localizedInfos.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
        }

        /// <summary>
        /// Write listed elements to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload is for array items and writes no property name.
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDatabaseFullInfo"); 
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
        protected override void WriteToJSONElem(SerializationContext context) 
        {
            // Base properties are written first and state is appended after the localizedInfos
            // array.
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
        }
        /// <summary>
        /// Reads from JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        public override void ReadFromJSON(DeserializationContext context)
        {    
            // Stops at the EndObject of this message. Nested values, state included, are consumed
            // by their handlers.
            while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if(!ReadFromJSONElem(context))
                    {
                        // Skip drops the whole value of an unknown property.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read from JSON the element.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns><c>true</c> if a sub-element has been successfully read,<c>false</c> otherwise.</returns>
        protected override bool ReadFromJSONElem(DeserializationContext context) 
        {
            // The base handles every inherited property, so only "state" is left for this class.
            if (base.ReadFromJSONElem (context)) 
            {
                return true; 
            }
            switch(context.JsonTextReader.Value.ToString())
            {
                case "state":
                    // Moves the reader from the property name onto the object's start token, as
                    // ReadCompatibleObject requires.
                    context.JsonTextReader.Read();
                    State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                default:
                    return false;
            }
        } 
    }
}
