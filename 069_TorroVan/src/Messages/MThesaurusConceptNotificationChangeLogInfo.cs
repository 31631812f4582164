/*
 * Logs which concept notifications were created and which were removed in one change, keeping two
 * lists of MThesaurusConceptNotificationLogInfo. It reads and writes them as XML and JSON through
 * the context objects. The read entry points iterate over the children or properties of the
 * current node and send each name to an overridable handler, which fills the matching list. The
 * write entry points open a root, add an "sdstype" marker for a runtime type other than the
 * expected one, and let the element writer emit both containers, created before deleted. Item tag
 * names are shared between readers and writers, so any change has to be made on both sides at
 * once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Newtonsoft.Json;

using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	[Serializable]
	public class MThesaurusConceptNotificationChangeLogInfo: IMessage
	{
		
		// Constructor : "all-initialized by default"
		public MThesaurusConceptNotificationChangeLogInfo()
		{
			this.InitializeSpecificFields();
		}
		
		// Constructor : "field-by-field copy"
		public MThesaurusConceptNotificationChangeLogInfo(MThesaurusConceptNotificationChangeLogInfo toCopy)
		{
			// New lists are built from the source lists, so each copy's lists can be changed
			// separately while the notification objects in them are the same references.
			this.CreatedNotifications = new List<MThesaurusConceptNotificationLogInfo>(toCopy.CreatedNotifications);
			this.DeletedNotifications = new List<MThesaurusConceptNotificationLogInfo>(toCopy.DeletedNotifications);
		}
		
		// Field Initializer implementation.
		public virtual void Initialize()
		{
			// InitializeSpecificFields has no body, so this call leaves both lists as they are.
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		// XML parser implementation.
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Children are expected exactly one level below the current element; for a root at
			// depth 1, children are read at depth 2 and the loop exits at the root's closing tag
			// at depth 1.
			var rootXmlDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing root is taken as an element with no children, and both lists keep
			// their current contents.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return ;
			}
			
			while (true)
			{
				context.XmlTextReader.Read();
				
				if ((context.XmlTextReader.Depth == rootXmlDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// Every push here is matched by the pop after the handler, so the error
					// context stays balanced even when a warning is added.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					
					// overridable content reading
					if(!this.ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					
					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < rootXmlDepth)
				{
					break;
				}
			}
		}
		
		// allow to override the default xml reading content of the class, such as sub element reading.
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "createdNotifications":
					// Items are read from "createdNotification" children into the list object
					// CreatedNotifications already holds.
					ListTools<MThesaurusConceptNotificationLogInfo>.ReadListInElement(this.CreatedNotifications, context, "createdNotification", typeof(MThesaurusConceptNotificationLogInfo));
					return true;
				case "deletedNotifications":
					// The deleted items are read under the "deletedLink" tag, the same tag
					// WriteToXMLElem writes for them; renaming it in only one place would lose
					// these items on read.
					ListTools<MThesaurusConceptNotificationLogInfo>.ReadListInElement(this.DeletedNotifications, context, "deletedLink", typeof(MThesaurusConceptNotificationLogInfo));
					return true;
				default:
					break;
			}
			
			return false;
		}
		
		// XML write implementation.
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MThesaurusConceptNotificationChangeLogInfo");
			}
			
			// Only when a non-null expected type differs from the runtime type is the class name
			// written as an attribute.
			if((defaultType != null) && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		// allow to override the default xml write content of the class. Usefull to add new xml elements, such as sub elements.
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// The containers are written even when empty, so a reader always finds both elements.
			context.XmlTextWriter.WriteStartElement("createdNotifications");
			
			foreach (var tmpData in this.CreatedNotifications)
			{
				tmpData.WriteToXML(context, "createdNotification", typeof(MThesaurusConceptNotificationLogInfo));
			}
			
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("deletedNotifications");
			
			foreach (var tmpData in this.DeletedNotifications)
			{
				// Uses the same "deletedLink" item tag as ReadFromXMLElem.
				tmpData.WriteToXML(context, "deletedLink", typeof(MThesaurusConceptNotificationLogInfo));
			}
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		// Json dumper implementation.
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Writes this object without a property name, as an array entry or top-level value
			// needs.
			context.JsonTextWriter.WriteStartObject();
			
			if((defaultType != null) && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			
			this.WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		
		// Json dumper implementation with variable rootTag.
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				// Without an override, the class name becomes the property name; the caller must
				// have an object open to hold it.
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptNotificationChangeLogInfo");
			}
			
			context.JsonTextWriter.WriteStartObject();
			
			if((defaultType != null) && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			
			this.WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		
		// allow to override the default json write content of the class. Usefull to add new xml elements, such as subelements.
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			context.JsonTextWriter.WritePropertyName("createdNotifications");
			context.JsonTextWriter.WriteStartArray();
			
			foreach (var tmpData in this.CreatedNotifications)
			{
				// Items are written as unnamed objects whose expected type is the item class, so a
				// plain item gets no "sdstype" property.
				tmpData.WriteToJSON(context, typeof(MThesaurusConceptNotificationLogInfo));
			}
			
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("deletedNotifications");
			context.JsonTextWriter.WriteStartArray();
			
			foreach (var tmpData in this.DeletedNotifications)
			{
				tmpData.WriteToJSON(context, typeof(MThesaurusConceptNotificationLogInfo));
			}
			
			context.JsonTextWriter.WriteEndArray();
		}
		
		// JSON parser implementation.
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// The reader must be inside this object; the loop stops on its closing brace and skips
			// the value of any property the handler does not recognise.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// overridable content reading
					if(!this.ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		
		// allow to override the default json reading content of the class, such as sub element reading.
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value is the property name on a PropertyName token and picks the list to fill; false
			// sends the caller to skip the value.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "createdNotifications":
					ListTools<MThesaurusConceptNotificationLogInfo>.ReadListInJsonElement(this.CreatedNotifications, context, "createdNotification", typeof(MThesaurusConceptNotificationLogInfo));
					return true;
				case "deletedNotifications":
					// The same item names as the XML side are passed to the JSON list reader.
					ListTools<MThesaurusConceptNotificationLogInfo>.ReadListInJsonElement(this.DeletedNotifications, context, "deletedLink", typeof(MThesaurusConceptNotificationLogInfo));
					return true;
				default:
					break;
			}
			
			return false;
		}
		
		/// <summary>
		/// Both lists start empty, so a new instance writes two empty containers or arrays.
		/// </summary>
		public IList<MThesaurusConceptNotificationLogInfo> CreatedNotifications = new List<MThesaurusConceptNotificationLogInfo>();
		public IList<MThesaurusConceptNotificationLogInfo> DeletedNotifications = new List<MThesaurusConceptNotificationLogInfo>();
	}
}
