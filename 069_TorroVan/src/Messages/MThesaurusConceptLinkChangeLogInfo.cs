/*
 * Records the thesaurus links added and removed in one change, as two lists of
 * MThesaurusLinkLogInfo, and serialises them to XML and JSON. The public read methods loop over
 * the children or properties of the current node and send each name to ReadFromXMLElem or
 * ReadFromJSONElem, which fill the matching list. The write methods open a root, optionally mark
 * the runtime type, and call the matching element writer, which always emits both containers with
 * created links first. Each item is written and read under its own tag name, so reader and writer
 * must use the same names.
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
	public class MThesaurusConceptLinkChangeLogInfo: IMessage
	{
		
		// Constructor : "all-initialized by default"
		public MThesaurusConceptLinkChangeLogInfo()
		{
			this.InitializeSpecificFields();
		}
		
		// Constructor : "field-by-field copy"
		public MThesaurusConceptLinkChangeLogInfo(MThesaurusConceptLinkChangeLogInfo toCopy)
		{
			// Both lists are new List objects holding the same link references, so the copy's
			// lists can change independently while the link objects themselves are shared.
			this.CreatedLinks = new List<MThesaurusLinkLogInfo>(toCopy.CreatedLinks);
			this.DeletedLinks = new List<MThesaurusLinkLogInfo>(toCopy.DeletedLinks);
		}
		
		// Field Initializer implementation.
		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		// XML parser implementation.
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Children of the current element are one level deeper; the loop ends when the reader
			// climbs back to the root's own depth on its closing tag.
			var rootXmlDepth = context.XmlTextReader.Depth + 1;
			
			if (context.XmlTextReader.IsEmptyElement)
			{
				return ;
			}
			
			while (true)
			{
				context.XmlTextReader.Read();
				
				if ((context.XmlTextReader.Depth == rootXmlDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					
					// overridable content reading
					if(!this.ReadFromXMLElem(context))
					{
						// An unknown child only adds a warning and is not skipped as a unit; its
						// inner nodes are deeper than rootXmlDepth, so the loop steps through them
						// without acting.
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
				case "createdLinks":
					// List items are read from "createLink" children, the same item tag
					// WriteToXMLElem uses for CreatedLinks; changing one side alone would leave
					// items unread.
					ListTools<MThesaurusLinkLogInfo>.ReadListInElement(this.CreatedLinks, context, "createLink", typeof(MThesaurusLinkLogInfo));
					return true;
				case "deletedLinks":
					// Items use "deletedLink", matching the writer below.
					ListTools<MThesaurusLinkLogInfo>.ReadListInElement(this.DeletedLinks, context, "deletedLink", typeof(MThesaurusLinkLogInfo));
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
				context.XmlTextWriter.WriteStartElement("MThesaurusConceptLinkChangeLogInfo");
			}
			
			// Marks the element with the runtime class name only when a non-null expected type is
			// given and differs from it; writing with the exact class as defaultType adds no
			// attribute.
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
			// Both containers are always written, even when empty, and in this order: created
			// links before deleted ones.
			context.XmlTextWriter.WriteStartElement("createdLinks");
			
			foreach (var tmpData in this.CreatedLinks)
			{
				tmpData.WriteToXML(context, "createLink", typeof(MThesaurusLinkLogInfo));
			}
			
			context.XmlTextWriter.WriteEndElement();
			
			context.XmlTextWriter.WriteStartElement("deletedLinks");
			
			foreach (var tmpData in this.DeletedLinks)
			{
				tmpData.WriteToXML(context, "deletedLink", typeof(MThesaurusLinkLogInfo));
			}
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		// Json dumper implementation.
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Unnamed form, used where the object is an array item or top-level value; the caller
			// must not have a pending property name.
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
				// The class name is the default property name when no override is given; an object
				// must already be open around this call.
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptLinkChangeLogInfo");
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
			context.JsonTextWriter.WritePropertyName("createdLinks");
			context.JsonTextWriter.WriteStartArray();
			
			foreach (var tmpData in this.CreatedLinks)
			{
				// Each link is written as an unnamed object with MThesaurusLinkLogInfo as its
				// expected type, so only a subclass instance gets an "sdstype" property.
				tmpData.WriteToJSON(context, typeof(MThesaurusLinkLogInfo));
			}
			
			context.JsonTextWriter.WriteEndArray();
			
			context.JsonTextWriter.WritePropertyName("deletedLinks");
			context.JsonTextWriter.WriteStartArray();
			
			foreach (var tmpData in this.DeletedLinks)
			{
				tmpData.WriteToJSON(context, typeof(MThesaurusLinkLogInfo));
			}
			
			context.JsonTextWriter.WriteEndArray();
		}
		
		// JSON parser implementation.
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Loops until the reader sits on this object's closing brace; properties not handled
			// by ReadFromJSONElem have their value skipped, and the trailing Read advances to the
			// next token.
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
			// For a property-name token, Value holds the name, which selects the list to fill.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "createdLinks":
					ListTools<MThesaurusLinkLogInfo>.ReadListInJsonElement(this.CreatedLinks, context, "createLink", typeof(MThesaurusLinkLogInfo));
					return true;
				case "deletedLinks":
					ListTools<MThesaurusLinkLogInfo>.ReadListInJsonElement(this.DeletedLinks, context, "deletedLink", typeof(MThesaurusLinkLogInfo));
					return true;
				default:
					break;
			}
			
			return false;
		}
		
		/// <summary>
		/// Both lists start empty, so a fresh instance serialises as two empty containers or
		/// arrays.
		/// </summary>
		public IList<MThesaurusLinkLogInfo> CreatedLinks = new List<MThesaurusLinkLogInfo>();
		public IList<MThesaurusLinkLogInfo> DeletedLinks = new List<MThesaurusLinkLogInfo>();
	}
}
