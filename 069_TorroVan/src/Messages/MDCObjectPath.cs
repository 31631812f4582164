/*
 * Holds a reference code plus an ordered list of string elements, with copying and XML and JSON
 * round-tripping. In XML the list becomes an "elements" wrapper containing one "element" tag per
 * entry; in JSON it becomes an "elements" array of strings. Reading dispatches each child name
 * through ReadFromXMLElem or ReadFromJSONElem, which a subclass extends by trying these names
 * first.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using TorroVan.Types;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages {
[Serializable]
public class MDCObjectPath : IMessage
{
	public MCode Reference;
	/// <summary>
	/// Starts empty rather than null, so the read helpers that receive this list have an instance
	/// to fill, and the write loops get an empty list when nothing was added.
	/// </summary>
	public IList<string> Elements = new List<string>();
	public MDCObjectPath()
	{
		this.InitializeSpecificFields();
	}

	public MDCObjectPath(MDCObjectPath typeToCopy)
	{
		Reference = typeToCopy.Reference == null ? null : (MCode)Activator.CreateInstance(typeToCopy.Reference.GetType(), typeToCopy.Reference);
		// The list is copied into a new List, so adding to or removing from the copy's Elements
		// leaves the source untouched. The strings themselves are shared, since they are
		// immutable.
		Elements = new List<string>(typeToCopy.Elements);
	}

	public virtual void Initialize()
	{
		this.InitializeSpecificFields();
	}
	private void InitializeSpecificFields()
	{
	}
	public virtual void ReadFromXML(DeserializationContext context)
	{
		// The loop stops at the first node shallower than the children, which is this element's
		// own end tag.
		int enclosingDepth = context.XmlTextReader.Depth + 1;
		if(context.XmlTextReader.IsEmptyElement) return;

		while (true)
		{
			context.XmlTextReader.Read();
			if (context.XmlTextReader.Depth == enclosingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
			{
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!this.ReadFromXMLElem(context))
				{
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			}
			else if (context.XmlTextReader.Depth < enclosingDepth)
			{
				break;
			}
		}
	}

	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch (context.XmlTextReader.Name)
		{
			case "reference":
				Reference = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
			case "elements": 
				// The helper is given the existing list and the name of each item tag, and it
				// fills Elements in place.
				XMLTools.ReadStringListInElement(Elements, context, "element"); return true; 
		}
		return false;
	}

	public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			context.XmlTextWriter.WriteStartElement("MDCObjectPath");
		}
		if (defaultType != null && !defaultType.Equals(this.GetType()))
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		this.WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}

	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		XMLTools.WriteMessageInElement(Reference, context, "reference", typeof(MCode));
		// The wrapper is written even when the list is empty, which gives an empty elements
		// element.
		context.XmlTextWriter.WriteStartElement("elements");
		foreach (string item in Elements)
		{
			XMLTools.WriteMandatoryStringInElement(item, context, "element");
		}
		context.XmlTextWriter.WriteEndElement();
	}

	public virtual void WriteToJSON(SerializationContext context, Type defaultType)
	{
		context.JsonTextWriter.WriteStartObject();
		if(defaultType != null && !defaultType.Equals(this.GetType()))
		{
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}

		this.WriteToJSONElem(context);
		context.JsonTextWriter.WriteEndObject();
	}

	public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		}
		else
		{
			context.JsonTextWriter.WritePropertyName("MDCObjectPath");
		}
		context.JsonTextWriter.WriteStartObject();

		if(defaultType != null && !defaultType.Equals(this.GetType()))
		{
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}

		this.WriteToJSONElem(context);
		context.JsonTextWriter.WriteEndObject();
	}

	protected virtual void WriteToJSONElem(SerializationContext context)
	{
		JSONTools.WriteMessageInElement(Reference, context, "reference", typeof(MCode));
		context.JsonTextWriter.WritePropertyName("elements");
		context.JsonTextWriter.WriteStartArray();
		foreach (string item in Elements)
		{
			// Null entries are left out of the JSON array, so the array can hold fewer values than
			// Elements has entries. The XML loop above passes every entry, including nulls, to the
			// string writer.
			if (item != null)
			{
				context.JsonTextWriter.WriteValue(item);
			}
		}
		context.JsonTextWriter.WriteEndArray();
	}

	public virtual void ReadFromJSON(DeserializationContext context)
	{
		while(context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				if(!this.ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}
	
	protected virtual bool ReadFromJSONElem(DeserializationContext context)
	{
		switch (context.JsonTextReader.Value.ToString())
		{
			case "reference":
			{
				// Move from the property name onto the reference value before it is parsed.
				context.JsonTextReader.Read();
				Reference = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			case "elements": 
			{
				JSONTools.ReadStringListInElement(Elements, context, "element"); 
				return true; 
			}
		}
		return false;
	}
}
}
