/*
 * Extends the path with an ObjectType code, which is carried through copy, XML and JSON after the
 * inherited reference and elements. Every read and write goes through the base class first. The
 * base element methods handle "reference" and "elements", and only names they reject reach the
 * "objectType" case here. Output therefore lists objectType last, after the elements list.
 */
using System;
using System.Xml;
using TorroVan.Types;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages {
[Serializable]
public class MDCObjectPathCreateData : MDCObjectPath
{
	public MCode ObjectType;
	public MDCObjectPathCreateData()
	{
		this.InitializeSpecificFields();
	}

	public MDCObjectPathCreateData(MDCObjectPathCreateData typeToCopy) : base(typeToCopy)
	{
		// The base constructor copies reference and elements first. ObjectType is then rebuilt
		// through its runtime type's copy constructor, or left null when the source has none.
		ObjectType = typeToCopy.ObjectType == null ? null : (MCode)Activator.CreateInstance(typeToCopy.ObjectType.GetType(), typeToCopy.ObjectType);
	}

	/// <summary>
	/// Base initialization runs before this class's own, in the same order as construction.
	/// </summary>
	public override void Initialize()
	{
		base.Initialize();
		this.InitializeSpecificFields();
	}
	private void InitializeSpecificFields()
	{
	}
	/// <summary>
	/// Uses the same child walk as the base: only elements one level below the current node are
	/// dispatched. An empty element returns at once because it has no end tag to stop the loop.
	/// </summary>
	public override void ReadFromXML(DeserializationContext context)
	{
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

	protected override bool ReadFromXMLElem(DeserializationContext context)
	{
		// A name the base accepts, such as "reference" or "elements", never reaches the switch
		// below.
		if(base.ReadFromXMLElem(context)) return true;

		switch (context.XmlTextReader.Name)
		{
			case "objectType":
				ObjectType = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
		}
		return false;
	}

	public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			context.XmlTextWriter.WriteStartElement("MDCObjectPathCreateData");
		}
		// With defaultType MDCObjectPath and a runtime type of MDCObjectPathCreateData, the
		// attribute sdstype="MDCObjectPathCreateData" is added. When defaultType equals the
		// runtime type, the attribute is left out.
		if (defaultType != null && !defaultType.Equals(this.GetType()))
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		this.WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}

	protected override void WriteToXMLElem(SerializationContext context)
	{
		base.WriteToXMLElem(context);
		XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
	}

	public override void WriteToJSON(SerializationContext context, Type defaultType)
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

	public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		}
		else
		{
			context.JsonTextWriter.WritePropertyName("MDCObjectPathCreateData");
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

	protected override void WriteToJSONElem(SerializationContext context)
	{
		base.WriteToJSONElem(context);
		JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
	}

	public override void ReadFromJSON(DeserializationContext context)
	{
		while(context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				// The value of any name that neither level recognises is skipped, and the loop
				// continues until the object's EndObject.
				if(!this.ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}
	
	protected override bool ReadFromJSONElem(DeserializationContext context)
	{
		if(base.ReadFromJSONElem(context)) return true;

		switch (context.JsonTextReader.Value.ToString())
		{
			case "objectType":
			{
				// Step onto the value token before reading the code object.
				context.JsonTextReader.Read();
				ObjectType = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
		}
		return false;
	}
}
}
