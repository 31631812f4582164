/*
 * Extends the version description with a binary payload and adds that one field to the inherited
 * XML and JSON reading and writing. Each element reader first offers the current tag or property
 * to the base class. It handles "binary" only when the base returns false, so names the base knows
 * take precedence. On output the inherited fields come first and "binary" last. A type marker is
 * added when the object is written into a slot declared with another type.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.Types;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.Messages;

namespace TorroVan.Messages
{
#pragma warning disable 1591

////////////////////////////////////////////////////////////////////////
// MDCObjectFullVersionInfo
////////////////////////////////////////////////////////////////////////
[ System.Serializable()]
public class MDCObjectFullVersionInfo : MDCObjectVersionInfo
{
	public MDCObjectFullVersionInfo()
	{
		this. InitializeSpecificFields();	}

	/// <summary>
	/// Binary is taken from the source, so the copy carries the same binary payload.
	/// </summary>
	public MDCObjectFullVersionInfo(MDCObjectFullVersionInfo toCopy) :
		base((MDCObjectVersionInfo) toCopy)
	{
		this. Binary = toCopy. Binary;
		} 

	public override void Initialize()
	{
		// The base reset runs before this class's own hook, so inherited fields are prepared
		// first.
		base. Initialize();
		this. InitializeSpecificFields();	}
	private void InitializeSpecificFields()
	{
		} 
	// Members
	public BinaryData Binary = new BinaryData();

	public override void ReadFromXML(DeserializationContext context)
	{
		// Fields of this message sit one level below the element the reader is on. For a message
		// element at depth 2, its fields are read at depth 3.
		int messageDepth = context.XmlTextReader.Depth+1;

		// It the message is an empty element, we are done
		if (context. XmlTextReader. IsEmptyElement)
		{
			// An empty element has no children and no end tag, so reading on would consume nodes
			// that belong to the parent.
			return;
		}
	
		// Read sub elements until we've found the closing tag at the right depth
		while ((context. XmlTextReader. Read ()))
		{
			if ((context. XmlTextReader. Depth ==(messageDepth)) && (context. XmlTextReader. NodeType == XmlNodeType. Element))
			{
				context. ErrorBag. PushContext(context. XmlTextReader. Name);
				bool foundTag = this. ReadFromXMLElem(context);

				if (!foundTag)
				{
					// An unmatched tag only produces a warning, and the loop carries on with the
					// next sibling.
					context. ErrorBag. AddEntry(ErrorBag. EntryType. Warning, "Unknown tag read");
				}

				context. ErrorBag. PopContext();
			}
			else if ((context. XmlTextReader. Depth) < messageDepth)
			{
				// The reader has climbed back above field level, which means this element's end
				// tag was reached. The reader is left on it for the caller.
				break;
			}
		}
	}
	
	protected override bool ReadFromXMLElem(DeserializationContext context)
	{
		if (base. ReadFromXMLElem(context))
		{
			// A tag the base class recognises never reaches the switch below.
			return true;
		}

		switch (context. XmlTextReader. Name)
		{
			case ("binary"):
				XMLTools. ReadBinaryDataInElement(this. Binary, context);
				break;
			default:
				return false;
		}
		return true;
	}

	public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context. XmlTextWriter. WriteStartElement(rootTagOverride);
		}
		else
		{
			context. XmlTextWriter. WriteStartElement("MDCObjectFullVersionInfo");
		}
		
		// The concrete class name is recorded only when a declared type is given and differs from
		// it. For example, this object written where MDCObjectVersionInfo is declared gets
		// sdstype="MDCObjectFullVersionInfo".
		if ((defaultType != null) && (!defaultType. Equals(GetType())))
		{
			context. XmlTextWriter. WriteAttributeString("sdstype", this. GetType(). Name);
		}
		
		this. WriteToXMLElem(context);
		context. XmlTextWriter. WriteEndElement();
	}
	
	protected override void WriteToXMLElem(SerializationContext context)
	{
		base. WriteToXMLElem(context);
		// Binary is written after all inherited elements. ReadFromXMLElem matches by name, so this
		// order is not relied on when reading back.
		XMLTools. WriteBinaryDataInElement(this. Binary, context, "binary");
	}

	/// <summary>
	/// Writes an unnamed object, as array items need. The overload below first writes a property
	/// name, for use as a field of an enclosing object.
	/// </summary>
	public override void WriteToJSON(SerializationContext context, System.Type defaultType)
	{
		context. JsonTextWriter. WriteStartObject();
		if ((defaultType != null) && (!defaultType. Equals(GetType())))
		{
			context. JsonTextWriter. WritePropertyName("sdstype");
			context. JsonTextWriter. WriteValue(this. GetType(). Name);
		}
		this. WriteToJSONElem(context);
		context. JsonTextWriter. WriteEndObject();
	}
	
	public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context. JsonTextWriter. WritePropertyName(rootTagOverride);
		}
		else
		{
			context. JsonTextWriter. WritePropertyName("MDCObjectFullVersionInfo");
		}
		context. JsonTextWriter. WriteStartObject();
		if ((defaultType != null) && (!defaultType. Equals(GetType())))
		{
			context. JsonTextWriter. WritePropertyName("sdstype");
			context. JsonTextWriter. WriteValue(this. GetType(). Name);
		}
		
		this. WriteToJSONElem(context);
		context. JsonTextWriter. WriteEndObject();
	}
	
	protected override void WriteToJSONElem(SerializationContext context)
	{
		base. WriteToJSONElem(context);
		JSONTools. WriteBinaryDataInElement(this. Binary, context, "binary");
	}
	
		// Function which reads the current Json object until empty element
	public override void ReadFromJSON(DeserializationContext context)
	{
		// Runs until this object's closing brace, which is where the reader is left. Starting on
		// the opening brace also works, because only property-name tokens are acted on. An empty
		// object ends the loop at once.
		while (context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				// Known readers consume the property's value, and unknown ones are skipped with
				// their whole value. This way a nested object's EndObject never stops this loop
				// early.
				bool foundTag = ReadFromJSONElem(context);
				if (!foundTag)
				{
					// Unknowk tag : skip until end of tag 
					context.JsonTextReader.Skip();
				}
			}
			// Read next tag
			context.JsonTextReader.Read();
		}
	}
	
	// Function which reads a Json object element
	protected override bool ReadFromJSONElem(DeserializationContext context)
	{
		if (base.ReadFromJSONElem(context))
		{
			return true;
		}

		// Only reached while the reader is on a PropertyName token, so Value holds the property
		// name.
		switch (context.JsonTextReader.Value.ToString())
		{
			case ("binary"):
				JSONTools.ReadBinaryDataInElement(this.Binary, context);
				break;
			default:
				return false;
		}
		return true;
	}

}

#pragma warning restore 1591
}
