using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using TorroVan.Types;

namespace TorroVan.Messages
{
    /// <summary>
    /// Prototype for a message 
    /// </summary>
    [Serializable()]
    public class MBinaryContent : IMessage
    {
        #region Attributes
	
		
		/// <summary>
		/// Created with the message so the binary reader always has an existing instance to fill.
		/// </summary>
		public BinaryData Binary = new BinaryData();

        #endregion

        #region Construction
        public MBinaryContent()
        {
			InitializeSpecificFields();
        }

        public MBinaryContent(MBinaryContent toCopy)
        {
			Binary = toCopy.Binary;
		}
        #endregion

        #region Methode d'initialisation

        public virtual void Initialize()
        {
			InitializeSpecificFields();
        }

        // remove this private keyword to redefine the method
        private void InitializeSpecificFields()
        {
		}
        #endregion
		
		#region XML Management

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Depth of the direct children of the element the reader is on. For a root at depth 2,
            // children sit at depth 3.
            int rootDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no end tag, so reading on would walk into the content
            // that follows it.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            // Ends only when a node comes back above child depth, which is the root's end tag.
            // Deeper nodes that the element reader did not consume are passed over.
            while(true)
            {
                // Read the next node
                context.XmlTextReader.Read();

                // On est bien dans une balise fille
                if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Warnings raised while reading this child are tagged with its name. Every
                    // push needs the matching pop below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // on cherche à reconnaitre la balise
                    if (!ReadFromXMLElem(context))
                    {
                        // Unknown children are recorded and passed over, not treated as fatal.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        // We do not stop the parsing on a error related to a tag
                        // that means that we left the full parsing of the message
                        // to client code
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < rootDepth)
                {
                    // Depth inferior to beginning : nothing more to read
                    // We have crawled all the needed range
                    break;
                }
            }            
        }

        /// <summary>
        /// Returns false for a name it does not know, so a derived class can try the base names
        /// first and then its own.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
				case "binary":
					XMLTools.ReadBinaryDataInElement(Binary, context);
					break;
				
                default:
                    // not recognized
                    return false;
            }

            return true;
        }

        /// <summary>
        /// The sdstype attribute is written only when the runtime type differs from the type the
        /// caller expects. With no defaultType it is never written.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride=null, Type defaultType=null)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MBinaryContent");

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
				XMLTools.WriteBinaryDataInElement(Binary, context, "binary");
		}
		
        #endregion

        #region JSON Management

        /// <summary>
        /// Writes an unnamed object, for use where a value is expected, such as an array item.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType = null)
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
        /// Writes a property name first, so the writer must already be inside an object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MBinaryContent");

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
            JSONTools.WriteBinaryDataInElement(Binary, context, "binary");
        }

        /// <summary>
        /// The reader must start inside the object. Any EndObject token ends the loop, so nested
        /// objects must be fully consumed by the element reader or by Skip.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // Read the next node
                if(context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        //Skip the element (including its children)
                        context.JsonTextReader.Skip();
                        // We do not stop the parsing on a error related to a tag
                        // that means that we left the full parsing of the message
                        // to client code
                    }
                }

                // Moves past the token the element reader or Skip left the reader on.
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // At this point Value holds the property name.
            switch (context.JsonTextReader.Value.ToString())
            {
				case "binary":
					JSONTools.ReadBinaryDataInElement(Binary, context);
					break;
				
                default:
                    // not recognized
                    return false;
            }

            return true;
        }
		#endregion
    }

}
