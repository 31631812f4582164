/*
 * Describes a version's kind, language and two optional flags, and serialises them to and from XML
 * and JSON. It is the base of MDCObjectVersionInfo in this document, whose element readers and
 * writers call these first. Because of that, the four names here take precedence over any the
 * subclass handles. Reads loop over the children of one element or object and hand each name to
 * ReadFromXMLElem or ReadFromJSONElem. Writes wrap WriteToXMLElem or WriteToJSONElem in a start
 * and end element or object.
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
// MDCObjectVersionData
////////////////////////////////////////////////////////////////////////
[ System.Serializable()]
public class MDCObjectVersionData : IMessage
{
	public MDCObjectVersionData()
	{
		this. InitializeSpecificFields();	}

	public MDCObjectVersionData(MDCObjectVersionData toCopy)
	{
		// All four fields are strings or nullable bools, so plain assignment gives an independent
		// copy.
		this. VersionType = toCopy. VersionType;
		this. Language = toCopy. Language;
		this. Vo = toCopy. Vo;
		this. WorkInProgress = toCopy. WorkInProgress;
	}

	public virtual void Initialize()
	{
		// MDCObjectVersionInfo calls this through base.Initialize() before running its own hook.
		this. InitializeSpecificFields();	}
	private void InitializeSpecificFields()
	{
		} 
	// Attributes
	public static readonly string VERSIONTYPE_ROOT  = "R";
	public static readonly string VERSIONTYPE_MAJOR  = "A";
	public static readonly string VERSIONTYPE_MINOR  = "I";
	public static readonly string VERSIONTYPE_BRANCH  = "B";
	public static readonly string VERSIONTYPE_TRANSLATION  = "T";
	/// <summary>
	/// Lists the five codes in declaration order: root, major, minor, branch, translation.
	/// </summary>
	public static readonly string[] ALL_VERSIONTYPE  = { VERSIONTYPE_ROOT, VERSIONTYPE_MAJOR, VERSIONTYPE_MINOR, VERSIONTYPE_BRANCH, VERSIONTYPE_TRANSLATION };
	// Members
	public string VersionType;
	public string Language;
	/// <summary>
	/// bool? gives three states: true, false, or null when the flag was not read or set.
	/// </summary>
	public bool? Vo;
	public bool? WorkInProgress;

	public virtual void ReadFromXML(DeserializationContext context)
	{
		// The fields of this message are children of the current element, one level deeper.
		int messageDepth = context.XmlTextReader.Depth+1;

		// It the message is an empty element, we are done
		if (context. XmlTextReader. IsEmptyElement)
		{
			// A self-closed element has nothing to read, and calling Read would move into the
			// parent's content.
			return;
		}
	
		// Read sub elements until we've found the closing tag at the right depth
		while ((context. XmlTextReader. Read ()))
		{
			if ((context. XmlTextReader. Depth ==(messageDepth)) && (context. XmlTextReader. NodeType == XmlNodeType. Element))
			{
				// Pushing the tag name gives any error entry made while reading this field its
				// location. PopContext undoes it whether or not the tag was known.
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
				// Falling below field depth marks this element's end tag, so reading stops with
				// the reader on it.
				break;
			}
		}
	}
	
	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch (context. XmlTextReader. Name)
		{
			case ("versionType"):
				// versionType uses the mandatory-string reader, while the other three fields use
				// optional readers.
				this. VersionType = XMLTools. ReadMandatoryStringInElement(context);
				break;
			case ("language"):
				this. Language = XMLTools. ReadOptionalStringInElement(context);
				break;
			case ("vo"):
				this. Vo = XMLTools. ReadOptionalBoolInElement(context);
				break;
			case ("workInProgress"):
				this. WorkInProgress = XMLTools. ReadOptionalBoolInElement(context);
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
			context. XmlTextWriter. WriteStartElement("MDCObjectVersionData");
		}
		
		// For example, an MDCObjectVersionInfo written where MDCObjectVersionData is declared
		// carries sdstype="MDCObjectVersionInfo". With a null declared type, no attribute is
		// written.
		if ((defaultType != null) && (!defaultType. Equals(GetType())))
		{
			context. XmlTextWriter. WriteAttributeString("sdstype", this. GetType(). Name);
		}
		
		this. WriteToXMLElem(context);
		context. XmlTextWriter. WriteEndElement();
	}
	
	/// <summary>
	/// Subclass writers call this first, so these four elements come before the subclass's own.
	/// </summary>
	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		XMLTools. WriteMandatoryStringInElement(this. VersionType, context, "versionType");
		XMLTools. WriteOptionalStringInElement(this. Language, context, "language");
		XMLTools. WriteOptionalBoolInElement(this. Vo, context, "vo");
		XMLTools. WriteOptionalBoolInElement(this. WorkInProgress, context, "workInProgress");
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
	/// Writes the property name, then the object. It suits a field inside another object, while the
	/// overload above suits array items.
	/// </summary>
	public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context. JsonTextWriter. WritePropertyName(rootTagOverride);
		}
		else
		{
			context. JsonTextWriter. WritePropertyName("MDCObjectVersionData");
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
		JSONTools. WriteMandatoryStringInElement(this. VersionType, context, "versionType");
		JSONTools. WriteOptionalStringInElement(this. Language, context, "language");
		JSONTools. WriteOptionalBoolInElement(this. Vo, context, "vo");
		JSONTools. WriteOptionalBoolInElement(this. WorkInProgress, context, "workInProgress");
	}
	
		// Function which reads the current Json object until empty element
	public virtual void ReadFromJSON(DeserializationContext context)
	{
		// Continues until the EndObject of this object and leaves the reader there. Nested objects
		// are consumed by the field readers or by Skip, so their EndObject is not seen here.
		while (context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				// Skip on a PropertyName token passes over the property's whole value, including
				// nested objects or arrays.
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
		// Only called on PropertyName tokens, so Value is the property name.
		switch (context.JsonTextReader.Value.ToString())
		{
			case ("versionType"):
				this.VersionType = JSONTools.ReadMandatoryStringInElement(context);
				break;
			case ("language"):
				this.Language = JSONTools.ReadOptionalStringInElement(context);
				break;
			case ("vo"):
				this.Vo = JSONTools.ReadOptionalBoolInElement(context);
				break;
			case ("workInProgress"):
				this.WorkInProgress = JSONTools.ReadOptionalBoolInElement(context);
				break;
			default:
				return false;
		}
		return true;
	}

}

#pragma warning restore 1591
}
