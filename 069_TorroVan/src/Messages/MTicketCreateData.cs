/*
 * Holds a user code, an optional validity date and a one-time flag, and converts them between
 * object copies, XML and JSON with the same read and write pattern as MThesaurusUpdateLogInfo.
 * WriteToXML and WriteToJSON open the container and call the Elem method; ReadFromXML and
 * ReadFromJSON loop over child tags or properties and send each name to ReadFromXMLElem or
 * ReadFromJSONElem. The class implements IMessage directly, so there is no base class to defer to,
 * and the virtual hooks let subclasses add fields.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	[Serializable]
	public class MTicketCreateData : IMessage
	   {
	
	    /// <summary>
	    /// Copied through its runtime type's constructor, so a subclass of MCode is copied as that
	    /// subclass; read through ReadCompatibleObject with MCode as the expected type.
	    /// </summary>
	    public MCode User;
	
	    /// <summary>
	    /// null means no date; read and written only through the Optional date helpers.
	    /// </summary>
	    public DateTime? ValidityDate;
	
	    /// <summary>
	    /// Stays false when the oneTime tag or property is absent, since the readers assign it only
	    /// when that name appears.
	    /// </summary>
	    public bool OneTime;
	
	        	
	       
	
	        /// <summary>
	        /// All fields keep their defaults: User null, ValidityDate null, OneTime false.
	        /// </summary>
	        public MTicketCreateData()
	        {
	            InitializeSpecificFields();
	        }
	
	        /// <summary>
	        /// ValidityDate and OneTime are value types, so plain assignment already gives the copy
	        /// its own values; only User has to be rebuilt, and a null User stays null.
	        /// </summary>
	        public MTicketCreateData(MTicketCreateData toCopy)
	        {
	                User = toCopy.User != null ? (MCode) Activator.CreateInstance(toCopy.User.GetType(), new object[] { toCopy.User }) : null;
	                ValidityDate = toCopy.ValidityDate;
	            OneTime = toCopy.OneTime;
	            	        }
	
	        /// <summary>
	        /// Calls the empty class hook, so no field is reset.
	        /// </summary>
	        public virtual void Initialize()
	        {
	            InitializeSpecificFields();
	        }
	
	        
	        private void InitializeSpecificFields()
	        {
	        }
	
	                /// <summary>
	                /// Expects the reader on this object's start tag and stops on the first node
	                /// shallower than its children, normally the end tag; unknown child tags
	                /// produce a warning.
	                /// </summary>
	                public virtual void ReadFromXML(DeserializationContext context)
	        {
	            int depth = context.XmlTextReader.Depth + 1;
	            if (context.XmlTextReader.IsEmptyElement)
	                return;
	            while (true)
	            {
	                context.XmlTextReader.Read();
	                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
	                {
	                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
	                    if (!this.ReadFromXMLElem(context))
	                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
	                    context.ErrorBag.PopContext();
	                }
	                else if (context.XmlTextReader.Depth < depth)
	                    break;
	            }
	        }
	
	        /// <summary>
	        /// With no base class to consult, this returns false for any name other than user,
	        /// validityDate and oneTime.
	        /// </summary>
	        protected virtual bool ReadFromXMLElem(DeserializationContext context)
	        {
	            switch (context.XmlTextReader.Name)
	            {
	                case "user":
	                    
	                    {
	                    
	                    User = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
	                    
	                    }
	                    
	                    return true;
	                case "validityDate":
	                    
	                    // An absent or empty date is read through the Optional helper into a
	                    // nullable value rather than a required one.
	                    ValidityDate = XMLTools.ReadOptionalDateTimeInElement(context);
	                    
	                    return true;
	                case "oneTime":
	                    
	                    OneTime = XMLTools.ReadMandatoryBoolInElement(context);
	                    
	                    return true;
	            }
	            return false;
	        }
	
	                /// <summary>
	                /// sdstype is added only when the runtime type differs from defaultType, for
	                /// example a subclass written where MTicketCreateData is expected.
	                /// </summary>
	                public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		        {
		            if (rootTagOverride != null)
		                context.XmlTextWriter.WriteStartElement(rootTagOverride);
		            else
		                context.XmlTextWriter.WriteStartElement("MTicketCreateData");
		
		            if (defaultType != null && (!defaultType.Equals(GetType())))
		                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		
		            WriteToXMLElem(context);
		            context.XmlTextWriter.WriteEndElement();
		        }
		
		        /// <summary>
		        /// Writes user, validityDate and oneTime in that order, using the tag names the
		        /// reader's switch matches.
		        /// </summary>
		        protected virtual void WriteToXMLElem(SerializationContext context)
		        {
		                // write for a message type 
		                XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
		    	
		                // write for a basic type 
		                XMLTools.WriteOptionalDateTimeInElement(ValidityDate, context, "validityDate");
		    	
		                // write for a basic type 
		                XMLTools.WriteMandatoryBoolInElement(OneTime, context, "oneTime");
		    	
		        }
		
	        #region JSON Tools
	
	                        /// <summary>
	                        /// Writes an unnamed object, suited to an array item or a top-level
	                        /// value.
	                        /// </summary>
	                        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		        {
		            context.JsonTextWriter.WriteStartObject();
		            if (defaultType != null && (!defaultType.Equals(GetType())))
		            {
		                context.JsonTextWriter.WritePropertyName("sdstype");
		                context.JsonTextWriter.WriteValue(GetType().Name);
		            }
		            WriteToJSONElem(context);
		            context.JsonTextWriter.WriteEndObject();
		        }
		        /// <summary>
		        /// Writes a named property, so it must be called inside an enclosing JSON object.
		        /// </summary>
		        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		        {			
		            if (rootTagOverride != null)
		                context.JsonTextWriter.WritePropertyName(rootTagOverride);
		            else
		                context.JsonTextWriter.WritePropertyName("MTicketCreateData");
		
		            context.JsonTextWriter.WriteStartObject();
		            if (defaultType != null && (!defaultType.Equals(GetType())))
		            {
		                context.JsonTextWriter.WritePropertyName("sdstype");
		                context.JsonTextWriter.WriteValue(GetType().Name);
		            }
		            WriteToJSONElem(context);
		            context.JsonTextWriter.WriteEndObject();
		        }
		
		        /// <summary>
		        /// Writes the same three names as the XML writer, each as a JSON property.
		        /// </summary>
		        protected virtual void WriteToJSONElem(SerializationContext context)
		        {
		                // Json write for a message type 
		                JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
		    	
		                // Json write for a basic type 
		                JSONTools.WriteOptionalDateTimeInElement(ValidityDate, context, "validityDate");
		    	
		                // Json write for a basic type 
		                JSONTools.WriteMandatoryBoolInElement(OneTime, context, "oneTime");
		    	
		        }
		
		        /// <summary>
		        /// Stops on this object's EndObject; unhandled properties are skipped together with
		        /// their values.
		        /// </summary>
		        public virtual void ReadFromJSON(DeserializationContext context)
		        {
		            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
		            {
		                if (context.JsonTextReader.TokenType == JsonToken.PropertyName 
		                    && (!this.ReadFromJSONElem(context)))
		                    context.JsonTextReader.Skip();
		
		                context.JsonTextReader.Read();
		            }
		        }
		
		
		        /// <summary>
		        /// Only user steps onto the value token before reading; the date and bool helpers
		        /// are called with the reader still on the property name.
		        /// </summary>
		        protected virtual bool ReadFromJSONElem(DeserializationContext context)
		        {
		            switch (context.JsonTextReader.Value.ToString())
		            {
		                case "user":
		                    context.JsonTextReader.Read();
		                    {
		                    
		                    User = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
		                    
		                    }
		                    
		                    return true;
		                case "validityDate":
		                    ValidityDate = JSONTools.ReadOptionalDateTimeInElement(context);
		                    
		                    return true;
		                case "oneTime":
		                    OneTime = JSONTools.ReadMandatoryBoolInElement(context);
		                    
		                    return true;
		            }
		            return false;
		        }
		
	        #endregion
	    }
}
