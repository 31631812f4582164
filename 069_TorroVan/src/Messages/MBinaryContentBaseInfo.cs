/*
 * Describes a stored binary by its original file name, MIME type and optional size, and converts
 * it to and from XML and JSON. WriteToXML and both WriteToJSON overloads open the element or
 * object, may add an "sdstype" marker, and then hand the fields to WriteToXMLElem or
 * WriteToJSONElem. Reading loops over the children of the current element or object and passes
 * each name to ReadFromXMLElem or ReadFromJSONElem, which return false for an unknown name so an
 * overriding method can fall back on them. A read must begin with the reader on the element's
 * start tag or the object's start.
 */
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
    public class MBinaryContentBaseInfo : IMessage
    {
        #region Attributes
	
		
		public String OriginalFileName;		
		public String MimeType;		
		/// <summary>
		/// Nullable so a missing size is kept apart from zero; it goes through the optional long
		/// helpers in both formats, while OriginalFileName uses the mandatory string helpers and
		/// MimeType the optional ones.
		/// </summary>
		public Int64? FileSize;

        #endregion

        #region Construction
        public MBinaryContentBaseInfo()
        {
			InitializeSpecificFields();
        }

        /// <summary>
        /// Copies the three fields one by one; strings are immutable and Int64? is a value type, so
        /// the copy shares no mutable state with toCopy. Unlike the parameterless constructor, it
        /// does not run InitializeSpecificFields.
        /// </summary>
        public MBinaryContentBaseInfo(MBinaryContentBaseInfo toCopy)
        {
					OriginalFileName = toCopy.OriginalFileName;
					MimeType = toCopy.MimeType;
					FileSize = toCopy.FileSize;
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
            // Direct children sit one level below the current element: with the reader on the root
            // at depth 0, child tags are at depth 1, tags nested inside a child at depth 2 are
            // passed over, and the root's end tag at depth 0 ends the loop.
            int rootDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no end tag, so without this return the loop would read
            // into the following node before it noticed the depth drop.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while(true)
            {
                // Read the next node
                context.XmlTextReader.Read();

                // On est bien dans une balise fille
                if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Warnings raised while this child is read are filed under its tag name; the
                    // PopContext below keeps pushes and pops paired for each child.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // on cherche à reconnaitre la balise
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown child is only reported; its descendants lie deeper than
                        // rootDepth, so the loop steps over them without dispatching them.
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

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
				case "originalFileName":
					OriginalFileName = XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "mimeType":
					MimeType = XMLTools.ReadOptionalStringInElement(context);
					break;
				case "fileSize":
					FileSize = XMLTools.ReadOptionalLongInElement(context);
					break;
				
                default:
                    // not recognized
                    return false;
            }

            return true;
        }

        /// <summary>
        /// rootTagOverride replaces the default element name. The sdstype attribute holds the short
        /// class name and appears only when defaultType is given and differs from the runtime type;
        /// an instance of this class written with defaultType typeof(MBinaryContentBaseInfo) gets
        /// none.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride=null, Type defaultType=null)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MBinaryContentBaseInfo");

            // The attribute has to come before WriteToXMLElem adds child elements, because an
            // XmlWriter accepts no attributes once element content has started.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
				XMLTools.WriteMandatoryStringInElement(OriginalFileName, context, "originalFileName");
				XMLTools.WriteOptionalStringInElement(MimeType, context, "mimeType");
				XMLTools.WriteOptionalLongInElement(FileSize, context, "fileSize");
		}
		
        #endregion

        #region JSON Management

        /// <summary>
        /// Writes an unnamed object, as for an array item; the overload below writes a property
        /// name first and so has to be called inside an open object.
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

        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MBinaryContentBaseInfo");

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
            JSONTools.WriteMandatoryStringInElement(OriginalFileName, context, "originalFileName");
            JSONTools.WriteOptionalStringInElement(MimeType, context, "mimeType");
            JSONTools.WriteOptionalLongInElement(FileSize, context, "fileSize");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Starting on StartObject, the first Read reaches the first property, and each
            // property name is dispatched until the reader stands on EndObject. An unknown
            // property is skipped with its value, so the following Read lands on the next property
            // or the closing brace. Unlike the XML path, unknown names go unreported.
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

                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
				case "originalFileName":
					OriginalFileName = JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "mimeType":
					MimeType = JSONTools.ReadOptionalStringInElement(context);
					break;
				case "fileSize":
					FileSize = JSONTools.ReadOptionalLongInElement(context);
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
