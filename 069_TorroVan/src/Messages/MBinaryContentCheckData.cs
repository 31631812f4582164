/*
 * Pairs an algorithm code with a check key and converts the pair to and from XML and JSON. The
 * write methods open an element or object, may add "sdstype", and call the virtual field writers;
 * the read methods loop over children and send each name to the virtual field readers. Four code
 * constants and the ALL_ALGORITHM list sit alongside, but the readers store any string given for
 * algorithm without comparing it to them. MBinaryContentCheckInfo derives from this class and
 * calls each of its virtual field methods before its own.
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
    public class MBinaryContentCheckData : IMessage
    {
        #region Attributes
	
			public static readonly string ALGORITHM_NONE = "N";
			public static readonly string ALGORITHM_SIZE = "S";
			public static readonly string ALGORITHM_CRC32 = "C";
			public static readonly string ALGORITHM_SHA256 = "H";
			/// <summary>
			/// Static field initializers run in textual order, so this array must stay below the
			/// four codes it lists or it would capture nulls. readonly fixes only the array
			/// reference; its elements can still be assigned.
			/// </summary>
			public static readonly string[] ALL_ALGORITHM = new string[]{ALGORITHM_NONE,ALGORITHM_SIZE,ALGORITHM_CRC32,ALGORITHM_SHA256};
		
		/// <summary>
		/// Algorithm goes through the mandatory string helpers and CheckKey through the optional
		/// ones in both formats.
		/// </summary>
		public String Algorithm;		
		public String CheckKey;

        #endregion

        #region Construction
        public MBinaryContentCheckData()
        {
			InitializeSpecificFields();
        }

        /// <summary>
        /// Copying the string references is enough, since strings are immutable; the
        /// MBinaryContentCheckInfo copy constructor runs this one before copying its own fields.
        /// </summary>
        public MBinaryContentCheckData(MBinaryContentCheckData toCopy)
        {
					Algorithm = toCopy.Algorithm;
					CheckKey = toCopy.CheckKey;
		}
        #endregion

        #region Methode d'initialisation

        /// <summary>
        /// Virtual so MBinaryContentCheckInfo can run this set-up first and then its own.
        /// </summary>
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
            // Children of the current element are one level deeper; reaching a shallower node,
            // which is this element's end tag, stops the loop.
            int rootDepth = context.XmlTextReader.Depth + 1;

            if (context.XmlTextReader.IsEmptyElement)
                return;

            while(true)
            {
                // Read the next node
                context.XmlTextReader.Read();

                // On est bien dans une balise fille
                if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // on cherche à reconnaitre la balise
                    if (!ReadFromXMLElem(context))
                    {
                        // Reading carries on after an unknown tag, and this warning under the
                        // pushed tag name is the only record of it.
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
        /// For MBinaryContentCheckInfo this runs first on every child tag; returning false for any
        /// other name lets that override try lastCheck and lastCheckStatus.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
				case "algorithm":
					Algorithm = XMLTools.ReadMandatoryStringInElement(context);
					break;
				case "checkKey":
					CheckKey = XMLTools.ReadOptionalStringInElement(context);
					break;
				
                default:
                    // not recognized
                    return false;
            }

            return true;
        }

        public virtual void WriteToXML(SerializationContext context, String rootTagOverride=null, Type defaultType=null)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MBinaryContentCheckData");

            // Only the short Name is written, not the namespace-qualified one, and with no
            // defaultType no attribute appears.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// The derived class calls this before it writes its own fields, so algorithm and checkKey
        /// come first in its output.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
				XMLTools.WriteMandatoryStringInElement(Algorithm, context, "algorithm");
				XMLTools.WriteOptionalStringInElement(CheckKey, context, "checkKey");
		}
		
        #endregion

        #region JSON Management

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
        /// Writes the property name itself, so the caller must be inside an open JSON object; the
        /// overload above writes only an unnamed object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MBinaryContentCheckData");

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
            JSONTools.WriteMandatoryStringInElement(Algorithm, context, "algorithm");
            JSONTools.WriteOptionalStringInElement(CheckKey, context, "checkKey");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The Read at the end of each pass runs before this test, so after an unknown nested
            // object is skipped with the reader on its EndObject, the reader moves on and the
            // inner EndObject does not end the loop.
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
            // At a PropertyName token, Value holds the property name, which the switch then
            // matches.
            switch (context.JsonTextReader.Value.ToString())
            {
				case "algorithm":
					Algorithm = JSONTools.ReadMandatoryStringInElement(context);
					break;
				case "checkKey":
					CheckKey = JSONTools.ReadOptionalStringInElement(context);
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
