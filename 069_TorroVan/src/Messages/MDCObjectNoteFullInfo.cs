/*
 * Extends the note record with a binary payload in Binary, which is carried through copy, XML and
 * JSON alongside the inherited note fields. Each write runs the base class's field output first
 * and then adds the "binary" element or property, so the payload always follows the inherited
 * fields. Reading walks the child elements or properties one at a time and hands each name to
 * ReadFromXMLElem or ReadFromJSONElem, which try the inherited names before "binary".
 */
using System;
using System.Xml;
using TorroVan.Types;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages {
using TBinaryData = Types.BinaryData;
[Serializable]
public class MDCObjectNoteFullInfo : MDCObjectNoteInfo
{
	/// <summary>
	/// Starts as an empty instance, so a note read from input that has no "binary" element still
	/// has a non-null Binary.
	/// </summary>
	public TBinaryData Binary = new TBinaryData();
	public MDCObjectNoteFullInfo()
	{
		this.InitializeSpecificFields();
	}

	/// <summary>
	/// Binary is taken from the source, so the copy carries the same binary content.
	/// </summary>
	public MDCObjectNoteFullInfo(MDCObjectNoteFullInfo typeToCopy) : base(typeToCopy)
	{
		this.Binary = typeToCopy.Binary;
	}

	/// <summary>
	/// Runs the base initialization before this class's own, in the same order as construction,
	/// where the base constructor runs first.
	/// </summary>
	public override void Initialize()
	{
		base.Initialize();
		this.InitializeSpecificFields();
	}
	private void InitializeSpecificFields()
	{
	}
	public override void ReadFromXML(DeserializationContext context)
	{
		// Children of the note sit one level below the current element. With the reader on the
		// note at depth 2, only elements at depth 3 are dispatched, deeper nodes are passed over,
		// and the end tag back at depth 2 ends the loop.
		int enclosingDepth = context.XmlTextReader.Depth + 1;
		// A self-closing element has no children and no end tag, so without this return the loop
		// would consume the node after it.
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

	/// <summary>
	/// Returns true when either level claims the name; false makes ReadFromXML log an "Unknown tag
	/// read" warning under that tag's context.
	/// </summary>
	protected override bool ReadFromXMLElem(DeserializationContext context)
	{
		if(base.ReadFromXMLElem(context)) return true;

		switch (context.XmlTextReader.Name)
		{
			case "binary":
				// The helper fills the existing Binary object instead of assigning a new one.
				XMLTools.ReadBinaryDataInElement(Binary, context); 
				return true; 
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
			context.XmlTextWriter.WriteStartElement("MDCObjectNoteFullInfo");
		}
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
		XMLTools.WriteBinaryDataInElement(Binary, context, "binary");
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
			context.JsonTextWriter.WritePropertyName("MDCObjectNoteFullInfo");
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
		JSONTools.WriteBinaryDataInElement(Binary, context, "binary");
	}

	public override void ReadFromJSON(DeserializationContext context)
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
	
	protected override bool ReadFromJSONElem(DeserializationContext context)
	{
		if(base.ReadFromJSONElem(context)) return true;

		switch (context.JsonTextReader.Value.ToString())
		{
			case "binary": 
			{
				JSONTools.ReadBinaryDataInElement(Binary, context); 
				return true; 
			}
		}
		return false;
	}
}
}
