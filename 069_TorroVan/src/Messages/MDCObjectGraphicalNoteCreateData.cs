/*
 * Holds the data for creating a graphical note and converts it to and from XML and JSON. The data
 * is a code-typed version reference, an optional text and binary content to create. Reading walks
 * the child elements or properties of one object and dispatches each by name to a per-field
 * reader. Writing emits the three fields in a fixed order inside an element or object whose name
 * the caller may override. Unknown XML tags are recorded as warnings in the error bag, while
 * unknown JSON properties are skipped without any entry.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.Types;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
#pragma warning disable 1591

////////////////////////////////////////////////////////////////////////
// MDCObjectGraphicalNoteCreateData
////////////////////////////////////////////////////////////////////////
[ System.Serializable()]
public class MDCObjectGraphicalNoteCreateData : IMessage
{
	public MDCObjectGraphicalNoteCreateData()
	{
		this. InitializeSpecificFields();	}

	public MDCObjectGraphicalNoteCreateData(MDCObjectGraphicalNoteCreateData toCopy)
	{
		// Version and Data are rebuilt through the constructor of their runtime type that takes
		// the source object, so a subclass instance stays a subclass. Each such type needs that
		// constructor, or Activator throws MissingMethodException. A null source field stays null.
		this. Version = toCopy. Version != null ? (MCode) System.Activator. CreateInstance(toCopy. Version. GetType(), toCopy. Version) : null;
		// Strings are immutable, so sharing the reference still gives an independent copy.
		this. Text = toCopy. Text;
		this. Data = toCopy. Data != null ? (MBinaryContentCreateData) System.Activator. CreateInstance(toCopy. Data. GetType(), toCopy. Data) : null;
	}

	public virtual void Initialize()
	{
		this. InitializeSpecificFields();	}
	private void InitializeSpecificFields()
	{
		} 
	// Members
	public MCode Version;
	public string Text;
	public MBinaryContentCreateData Data;

	public virtual void ReadFromXML(DeserializationContext context)
	{
		// Child elements are expected exactly one level deeper than the element the reader starts
		// on.
		int messageDepth = context.XmlTextReader.Depth+1;

		// It the message is an empty element, we are done
		if (context. XmlTextReader. IsEmptyElement)
		{
			// Returning here keeps the reader from moving past a self-closed element into the
			// parent's content.
			return;
		}
	
		// Read sub elements until we've found the closing tag at the right depth
		while ((context. XmlTextReader. Read ()))
		{
			if ((context. XmlTextReader. Depth ==(messageDepth)) && (context. XmlTextReader. NodeType == XmlNodeType. Element))
			{
				// The tag name is pushed so that any entry recorded while reading this field shows
				// where it occurred. The pop below restores the enclosing context.
				context. ErrorBag. PushContext(context. XmlTextReader. Name);
				bool foundTag = this. ReadFromXMLElem(context);

				if (!foundTag)
				{
					context. ErrorBag. AddEntry(ErrorBag. EntryType. Warning, "Unknown tag read");
				}

				context. ErrorBag. PopContext();
			}
			else if ((context. XmlTextReader. Depth) < messageDepth)
			{
				// A depth above field level can only be reached at this element's end tag. Nodes
				// deeper than the fields are passed over by the loop.
				break;
			}
		}
	}
	
	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch (context. XmlTextReader. Name)
		{
			case ("version"):
				// The result is cast back to MCode, and the cast throws InvalidCastException if
				// the returned object is of another type.
				this. Version = (MCode) XMLTools. ReadCompatibleObject(context, typeof(MCode));
				break;
			case ("text"):
				this. Text = XMLTools. ReadOptionalStringInElement(context);
				break;
			case ("data"):
				this. Data = (MBinaryContentCreateData) XMLTools. ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
				break;
			default:
				return false;
		}
		return true;
	}

	public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context. XmlTextWriter. WriteStartElement(rootTagOverride);
		}
		else
		{
			context. XmlTextWriter. WriteStartElement("MDCObjectGraphicalNoteCreateData");
		}
		
		// sdstype is added only when a declared type is given and the runtime type differs. An
		// instance of exactly this class, written with typeof(MDCObjectGraphicalNoteCreateData),
		// gets no attribute.
		if ((defaultType != null) && (!defaultType. Equals(GetType())))
		{
			context. XmlTextWriter. WriteAttributeString("sdstype", this. GetType(). Name);
		}
		
		this. WriteToXMLElem(context);
		context. XmlTextWriter. WriteEndElement();
	}
	
	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		// Fields are written as version, text, data. ReadFromXMLElem matches by name, so
		// reordering here would not stop reading back.
		XMLTools. WriteMessageInElement(this. Version, context, "version", typeof(MCode));
		XMLTools. WriteOptionalStringInElement(this. Text, context, "text");
		XMLTools. WriteMessageInElement(this. Data, context, "data", typeof(MBinaryContentCreateData));
	}

	public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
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
	
	/// <summary>
	/// This overload writes the property name before the object, for a field nested in an enclosing
	/// object. The overload above writes a bare object.
	/// </summary>
	public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context. JsonTextWriter. WritePropertyName(rootTagOverride);
		}
		else
		{
			context. JsonTextWriter. WritePropertyName("MDCObjectGraphicalNoteCreateData");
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
	
	protected virtual void WriteToJSONElem(SerializationContext context)
	{
		JSONTools. WriteMessageInElement(this. Version, context, "version", typeof(MCode));
		JSONTools. WriteOptionalStringInElement(this. Text, context, "text");
		JSONTools. WriteMessageInElement(this. Data, context, "data", typeof(MBinaryContentCreateData));
	}
	
		// Function which reads the current Json object until empty element
	public virtual void ReadFromJSON(DeserializationContext context)
	{
		// An empty object leaves the reader on EndObject at once, so no field is set. The reader
		// ends on this object's EndObject.
		while (context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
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
	protected virtual bool ReadFromJSONElem(DeserializationContext context)
	{
		// Value is the property name here, because the loop only calls this on PropertyName
		// tokens.
		switch (context.JsonTextReader.Value.ToString())
		{
			case ("version"):
				// Moves from the property name onto the value before the object reader is called.
				// The text case below hands over the reader still on the name.
				context.JsonTextReader.Read();
				this.Version = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				break;
			case ("text"):
				this.Text = JSONTools.ReadOptionalStringInElement(context);
				break;
			case ("data"):
				context.JsonTextReader.Read();
				this.Data = (MBinaryContentCreateData)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
				break;
			default:
				return false;
		}
		return true;
	}

}

#pragma warning restore 1591
}
