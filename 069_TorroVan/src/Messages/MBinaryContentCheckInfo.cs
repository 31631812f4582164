/*
 * Extends the check data with the time and outcome of the last check, adding both fields to every
 * XML and JSON read and write. Each field-level method calls its MBinaryContentCheckData
 * counterpart first. On writing, algorithm and checkKey come before lastCheck and lastCheckStatus.
 * On reading, a name goes to the base dispatcher first and is tried here only when the base
 * returns false. The outer read and write methods repeat the base loops and framing and change
 * only the default element or property name.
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
    public class MBinaryContentCheckInfo : MBinaryContentCheckData
    {
        #region Attributes
	
		
		/// <summary>
		/// Both fields are non-nullable value types, so an instance that was never given values
		/// holds DateTime.MinValue and false, and those values are still passed to the mandatory
		/// writers.
		/// </summary>
		public DateTime LastCheck;		
		public Boolean LastCheckStatus;

        #endregion

        #region Construction
        public MBinaryContentCheckInfo()
        {
			InitializeSpecificFields();
        }

        /// <summary>
        /// base(toCopy) copies Algorithm and CheckKey before this body runs; DateTime and Boolean
        /// are value types, so the copy does not depend on toCopy.
        /// </summary>
        public MBinaryContentCheckInfo(MBinaryContentCheckInfo toCopy)
            :base(toCopy)
        {
					LastCheck = toCopy.LastCheck;
					LastCheckStatus = toCopy.LastCheckStatus;
		}
        #endregion

        #region Methode d'initialisation

        /// <summary>
        /// Base set-up runs before this class's own, the same order in which the constructors run.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
			InitializeSpecificFields();
        }

        // remove this private keyword to redefine the method
        private void InitializeSpecificFields()
        {
		}
        #endregion
		
		#region XML Management

        public override void ReadFromXML(DeserializationContext context)
        {
            // This is the same loop as the base ReadFromXML; because ReadFromXMLElem is virtual,
            // each direct child goes through this class's dispatcher, which tries the base names
            // first.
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
                        // A tag is reported only when neither this class nor
                        // MBinaryContentCheckData recognises it.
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
        /// For example, for an algorithm tag the base call returns true and the switch is skipped.
        /// For a lastCheck tag the base returns false, the case below reads it and true is
        /// returned. For any other name both return false.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;

            switch (context.XmlTextReader.Name)
            {
				case "lastCheck":
					LastCheck = XMLTools.ReadMandatoryDateTimeInElement(context);
					break;
				case "lastCheckStatus":
					LastCheckStatus = XMLTools.ReadMandatoryBoolInElement(context);
					break;
				
                default:
                    // not recognized
                    return false;
            }

            return true;
        }

        /// <summary>
        /// With defaultType typeof(MBinaryContentCheckData), an instance of this class gets
        /// sdstype="MBinaryContentCheckInfo"; with defaultType typeof(MBinaryContentCheckInfo), no
        /// attribute is written.
        /// </summary>
        public override void WriteToXML(SerializationContext context, String rootTagOverride=null, Type defaultType=null)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MBinaryContentCheckInfo");

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// The base fields are written first, which gives the order algorithm, checkKey, lastCheck,
        /// lastCheckStatus; reading matches by name and does not depend on this order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
	        base.WriteToXMLElem(context);

				XMLTools.WriteMandatoryDateTimeInElement(LastCheck, context, "lastCheck");
				XMLTools.WriteMandatoryBoolInElement(LastCheckStatus, context, "lastCheckStatus");
		}
		
        #endregion

        #region JSON Management

        public override void WriteToJSON(SerializationContext context, Type defaultType = null)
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
        /// The property name is written before the object, so this overload is valid only inside an
        /// open object; the one above writes an unnamed object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MBinaryContentCheckInfo");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
	        base.WriteToJSONElem(context);

            JSONTools.WriteMandatoryDateTimeInElement(LastCheck, context, "lastCheck");
            JSONTools.WriteMandatoryBoolInElement(LastCheckStatus, context, "lastCheckStatus");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // An unknown property is skipped with its whole value, so an EndObject inside it
            // cannot stop this loop before the object's own closing brace.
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

        /// <summary>
        /// algorithm and checkKey are tried first; lastCheck and lastCheckStatus are tried only
        /// when the base returns false, and false from both makes ReadFromJSON skip the property.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;

            switch (context.JsonTextReader.Value.ToString())
            {
				case "lastCheck":
					LastCheck = JSONTools.ReadMandatoryDateTimeInElement(context);
					break;
				case "lastCheckStatus":
					LastCheckStatus = JSONTools.ReadMandatoryBoolInElement(context);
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
