/*
 * Holds a concept code and its localized labels, and moves them to and from XML and JSON through
 * the context objects. Reading walks the direct children of the current element, or the properties
 * of the current object, and passes each name to an overridable per-element method that fills Code
 * or Labels. Unrecognised names become XML warnings or skipped JSON values. Writing opens the
 * root, adds an "sdstype" marker when the runtime type differs from the expected one, lets the
 * per-element method write "code" and a "labels" container, then closes the root.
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
	public class MThesaurusConceptDeleteLogInfo: IMessage
	{
		
		// Constructor : "all-initialized by default"
		public MThesaurusConceptDeleteLogInfo()
		{
			this.InitializeSpecificFields();
		}
		
		// Constructor : "field-by-field copy"
		public MThesaurusConceptDeleteLogInfo(MThesaurusConceptDeleteLogInfo toCopy)
		{
			// Builds a new list holding the same label references, so adding or removing labels on
			// the copy leaves the source list alone while each label object stays shared; a null
			// source list makes the List constructor throw.
			this.Code = toCopy.Code;
			this.Labels = new List<MLocalizedDescription>(toCopy.Labels);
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
			// Direct children sit one level below the current element: for a root at depth 2,
			// children are handled at depth 3, and the loop ends when the root's closing tag
			// brings the reader back to depth 2; deeper nodes match neither branch and are passed
			// over.
			var rootXmlDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing root has no end tag, so without this return the loop would read on
			// into whatever node follows it.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return ;
			}
			
			while (true)
			{
				context.XmlTextReader.Read();
				
				if ((context.XmlTextReader.Depth == rootXmlDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// The pushed name lets any warning raised while this child is read name the
					// element; the pop below must stay paired with it.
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
				case "code":
					this.Code = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "labels":
					// Items come from "label" children and go into the list object Labels already
					// holds, so the field itself is never reassigned here.
					ListTools<MLocalizedDescription>.ReadListInElement(this.Labels, context, "label", typeof(MLocalizedDescription));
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
				context.XmlTextWriter.WriteStartElement("MThesaurusConceptDeleteLogInfo");
			}
			
			// The marker is written only when a default type is given and differs, e.g. a subclass
			// instance written where this class is expected; a null defaultType never writes it.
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
			XMLTools.WriteMandatoryStringInElement(this.Code, context, "code");
			
			// The container is written even for an empty list, giving an empty "labels" element; a
			// null Labels would throw at the foreach.
			context.XmlTextWriter.WriteStartElement("labels");
			
			foreach (var tmpData in this.Labels)
			{
				tmpData.WriteToXML(context, "label", typeof(MLocalizedDescription));
			}
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		// Json dumper implementation.
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Writes an unnamed object, as used for array items; the overload below writes the
			// property name first and so needs an object already open.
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
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptDeleteLogInfo");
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
			JSONTools.WriteMandatoryStringInElement(this.Code, context, "code");
			
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			
			foreach (var tmpData in this.Labels)
			{
				tmpData.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			
			context.JsonTextWriter.WriteEndArray();
		}
		
		// JSON parser implementation.
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Expects the reader inside this object and stops on its closing brace; for an unknown
			// property, Skip passes over that property's value before Read moves on.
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
			switch(context.JsonTextReader.Value.ToString())
			{
				case "code":
					this.Code = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Labels, context, "label", typeof(MLocalizedDescription));
					return true;
				default:
					break;
			}
			
			return false;
		}
		
		public string Code;
		public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();
	}
}
