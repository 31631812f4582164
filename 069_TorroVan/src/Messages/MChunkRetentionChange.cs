/*
 * Carries a chunk reference and a date, and moves them to and from XML and JSON. WriteToXML and
 * the two WriteToJSON overloads open an element or object, add sdstype when the runtime type
 * differs from the expected one, and delegate to the virtual Elem writers. ReadFromXML and
 * ReadFromJSON walk the children and hand each name to the virtual Elem readers, which store the
 * matching field or return false. The chunk is a nested MCode message, copied through its runtime
 * type, while the date is a plain DateTime value.
 */
namespace TorroVan.Messages
{
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

    //==============================================================
    [System.Serializable]
    public class MChunkRetentionChange : IMessage
    {
        /// <summary>
        /// Chunk is a nested message and may be null. Date is a value type, so it is never null and
        /// holds DateTime.MinValue until it is read or set.
        /// </summary>
        public MCode Chunk;
        public System.DateTime Date;
        

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkRetentionChange"/> class.
        /// </summary>
        public MChunkRetentionChange()
        {
            // The set-up helper is empty, so Chunk starts null and Date starts at its default.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MChunkRetentionChange"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MChunkRetentionChange(MChunkRetentionChange toCopy)
        {
            // Chunk is copied by Activator from its runtime type, with the source as the only
            // argument, so the copy keeps the subtype. A null Chunk stays null, and the Date value
            // is copied as it is.
            this.Chunk = toCopy.Chunk != null ? ((MCode)Activator.CreateInstance(toCopy.Chunk.GetType(), new object[] { toCopy.Chunk })) : null;
            this.Date = toCopy.Date;
        }


        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public virtual void Initialize()
        {
            // Calling Initialize on an existing instance changes nothing, because the helper it
            // calls is empty.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        //==============================================================
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // ParentDepth marks where this element's children sit. A node shallower than that is
            // this element's end tag or lies beyond it, and ends the loop.
            int ParentDepth = context.XmlTextReader.Depth + 1;
            // An empty element such as <MChunkRetentionChange/> has no end tag to stop at, so the
            // method returns with both fields unchanged.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            do
            {
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == ParentDepth)
                && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unrecognised child name only produces a warning, and reading carries on
                    // with the nodes that follow.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < ParentDepth)
                    break;
            } while (true);
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // Matches child names exactly. The chunk element goes through the compatible-object
            // reader, the date element through the mandatory DateTime reader, and any other name
            // returns false.
            switch (context.XmlTextReader.Name)
            {
                case "chunk":
                    this.Chunk = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); 
                    return true;
                case "date":
                    this.Date = XMLTools.ReadMandatoryDateTimeInElement(context); 
                    return true;
            }
            return false;
        }

        //==============================================================
        public virtual void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MChunkRetentionChange");
            // sdstype marks an instance of another type written where this type was expected. It
            // is left out when defaultType is null or equals the runtime type.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Chunk is written under the element name chunk with MCode as its declared type, the
            // same type the reader passes back in.
            XMLTools.WriteMessageInElement(this.Chunk, context, "chunk", typeof(MCode));
            XMLTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
        }

        //==============================================================
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Writes a bare object with no property name in front of it.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the override or MChunkRetentionChange as the key of the object that follows.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MChunkRetentionChange");
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(this.Chunk, context, "chunk", typeof(MCode));
            JSONTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
        }

        //==============================================================
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Walks tokens until EndObject and acts only on property names.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // Skip discards an unknown property's whole value, so nested names under it
                    // are not mistaken for this object's own names.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "chunk":
                    // The chunk reader is given the value token, so the reader first moves off the
                    // property name. The date is read by its helper from the name position.
                    context.JsonTextReader.Read();
                    this.Chunk = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); 
                    return true;
                case "date":
                    this.Date = JSONTools.ReadMandatoryDateTimeInElement(context); 
                    return true;
            }
            return false;
        }

    }
}
