/*
 * Defines a group search filter that converts to and from XML and JSON and can yield a pruned copy
 * of itself. The public read and write methods handle the enclosing element or object and the
 * sdstype type marker. They then hand each child to the protected Elem methods, which let the base
 * class claim its fields first. No fields are added here, so every tag this class accepts is one
 * the base class handles. computeSimplifiedCopy recursively simplifies the child filters and drops
 * those that return null.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{

	[Serializable()]
	public class MDCObjectSearchFilterOnObjectType : MDCObjectSearchFilterGroup
	{

		public MDCObjectSearchFilterOnObjectType()
			:base()
		{
			InitializeSpecificFields();
		}


		public MDCObjectSearchFilterOnObjectType(MDCObjectSearchFilterOnObjectType toCopy)
			: base(toCopy)
		{
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}


		public override void ReadFromXML(DeserializationContext context)
		{
			// Expects the reader on this object's start tag; direct children sit one level deeper,
			// so rootDepth is the depth to dispatch on.
			int rootDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				// Deeper nodes, such as the content of a tag no handler took, are passed over by
				// later reads; climbing above child depth means this element's end tag was
				// reached.
				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// The pushed tag name labels any warning raised while that tag is read, and
					// the pop keeps the context stack balanced.
					if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			string name = context.XmlTextReader.Name;
	
			switch (name)
			{
				default:
					return false;
			}
		}


		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnObjectType");
			// E.g. defaultType MDCObjectSearchFilterGroup writes
			// sdstype="MDCObjectSearchFilterOnObjectType"; a null or matching defaultType writes
			// no attribute.
			if (defaultType != null && !defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);    
			WriteToXMLElem(context);    
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
		}

		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) 
			{ 
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}       
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
			else context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnObjectType");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) 
			{ 
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
				{
					// Skip moves past the unclaimed property and its value, so unknown JSON names
					// are dropped without the warning the XML path records.
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}

		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			string name = context.JsonTextReader.Value.ToString();
	
			switch (name)
			{
				default:
					return false;
			}
		}

		public override MDCObjectSearchFilterBase computeSimplifiedCopy()
		{
			// If children A, B, C simplify to A', null, C', the copy holds A' and C' in that
			// order; with none left the group itself becomes null, so an enclosing group built
			// here leaves it out too.
			List<MDCObjectSearchFilterBase> filters = new List<MDCObjectSearchFilterBase>(Filters.Count);
			MDCObjectSearchFilterBase f;
			foreach (MDCObjectSearchFilterBase c in Filters) 
			{
				f=c.computeSimplifiedCopy(); 
				if (f != null) filters.Add(f);
			}
			if (filters.Count == 0) return null;
			// The copy gets the same Operator and a fresh list, so it shares no list with this
			// object.
			var copy = new MDCObjectSearchFilterOnObjectType();
			copy.Operator = this.Operator;
			copy.Filters = filters;
			return copy;
		}

	}
}
