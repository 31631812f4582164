/*
 * Builds on the inherited version data and serialises all of it to XML and JSON. It adds identity,
 * a version number, creation details, binary content information and two child lists: renditions
 * and nested versions. The Versions list holds objects of this same class, so reading and writing
 * recurse through the whole version tree. Each element reader asks the base class first and
 * handles its own names only when the base returns false. Each element writer emits the base
 * fields, then its own scalar fields, then the two lists wrapped in "renditions" and "versions".
 * MDCObjectFullVersionInfo in this document extends this class the same way.
 */
using System;
using System.Collections.Generic;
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
// MDCObjectVersionInfo
////////////////////////////////////////////////////////////////////////
[ System.Serializable()]
public class MDCObjectVersionInfo : MDCObjectVersionData
{
	public MDCObjectVersionInfo()
	{
		this. InitializeSpecificFields();	}

	public MDCObjectVersionInfo(MDCObjectVersionInfo toCopy) :
		base((MDCObjectVersionData) toCopy)
	{
		// Code, Creator and BinaryInfo are rebuilt through the constructor of their runtime type
		// that takes the source, keeping subclass types. Activator throws MissingMethodException
		// if that constructor is absent. Null stays null.
		this. Code = toCopy. Code != null ? (MCode) System.Activator. CreateInstance(toCopy. Code. GetType(), toCopy. Code) : null;
		this. VersionNumber = toCopy. VersionNumber;
		// DateTime is a value type, so the copy is independent.
		this. CreationDate = toCopy. CreationDate;
		this. Creator = toCopy. Creator != null ? (MCode) System.Activator. CreateInstance(toCopy. Creator. GetType(), toCopy. Creator) : null;
		this. BinaryInfo = toCopy. BinaryInfo != null ? (MBinaryContentInfo) System.Activator. CreateInstance(toCopy. BinaryInfo. GetType(), toCopy. BinaryInfo) : null;
		// A new list is built from the source's items, so adding or removing items in one list
		// does not change the other.
		this. Renditions = new List<MDCObjectRenditionInfo>(toCopy. Renditions);
		// The nested versions are the same MDCObjectVersionInfo objects as in the source, so
		// editing one of them is seen through both lists.
		this. Versions = new List<MDCObjectVersionInfo>(toCopy. Versions);;
	}

	public override void Initialize()
	{
		// The base reset runs first, then this class's hook.
		base. Initialize();
		this. InitializeSpecificFields();	}
	private void InitializeSpecificFields()
	{
		} 
	// Members
	public MCode Code;
	public string VersionNumber;
	/// <summary>
	/// Not nullable. If no creationDate is read it keeps default(DateTime), which is
	/// DateTime.MinValue, and that value is what gets written out.
	/// </summary>
	public System.DateTime CreationDate;
	public MCode Creator;
	public MBinaryContentInfo BinaryInfo;
	/// <summary>
	/// Both lists start empty so the writers can loop over them without a null check. The readers
	/// pass these instances to ListTools rather than assigning new lists.
	/// </summary>
	public IList<MDCObjectRenditionInfo> Renditions = new List<MDCObjectRenditionInfo>();
	public IList<MDCObjectVersionInfo> Versions = new List<MDCObjectVersionInfo>();

	public override void ReadFromXML(DeserializationContext context)
	{
		// Fields are read one level below the element the reader is positioned on.
		int messageDepth = context.XmlTextReader.Depth+1;

		// It the message is an empty element, we are done
		if (context. XmlTextReader. IsEmptyElement)
		{
			// An empty element has no children and no end tag to stop on, so the method returns
			// before any Read.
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
					context. ErrorBag. AddEntry(ErrorBag. EntryType. Warning, "Unknown tag read");
				}

				context. ErrorBag. PopContext();
			}
			else if ((context. XmlTextReader. Depth) < messageDepth)
			{
				// The reader has reached this element's end tag, one level above the fields, and
				// is left there.
				break;
			}
		}
	}
	
	protected override bool ReadFromXMLElem(DeserializationContext context)
	{
		// versionType, language, vo and workInProgress are matched by the base. Every other name
		// falls through to the switch below.
		if (base. ReadFromXMLElem(context))
		{
			return true;
		}

		switch (context. XmlTextReader. Name)
		{
			case ("code"):
				this. Code = (MCode) XMLTools. ReadCompatibleObject(context, typeof(MCode));
				break;
			case ("versionNumber"):
				this. VersionNumber = XMLTools. ReadMandatoryStringInElement(context);
				break;
			case ("creationDate"):
				this. CreationDate = XMLTools. ReadMandatoryDateTimeInElement(context);
				break;
			case ("creator"):
				this. Creator = (MCode) XMLTools. ReadCompatibleObject(context, typeof(MCode));
				break;
			case ("binaryInfo"):
				this. BinaryInfo = (MBinaryContentInfo) XMLTools. ReadCompatibleObject(context, typeof(MBinaryContentInfo));
				break;
			case ("renditions"):
				// Items are expected under "rendition" tags, matching what WriteToXMLElem emits
				// inside "renditions".
				ListTools<MDCObjectRenditionInfo>. ReadListInElement(this. Renditions, context, "rendition", typeof(MDCObjectRenditionInfo));
				break;
			case ("versions"):
				// Each "version" item is read as MDCObjectVersionInfo, so reading recurses through
				// this same class for every level of the tree.
				ListTools<MDCObjectVersionInfo>. ReadListInElement(this. Versions, context, "version", typeof(MDCObjectVersionInfo));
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
			context. XmlTextWriter. WriteStartElement("MDCObjectVersionInfo");
		}
		
		if ((defaultType != null) && (!defaultType. Equals(GetType())))
		{
			// For example, an MDCObjectFullVersionInfo placed in Versions is written with declared
			// type MDCObjectVersionInfo and gets sdstype="MDCObjectFullVersionInfo".
			context. XmlTextWriter. WriteAttributeString("sdstype", this. GetType(). Name);
		}
		
		this. WriteToXMLElem(context);
		context. XmlTextWriter. WriteEndElement();
	}
	
	protected override void WriteToXMLElem(SerializationContext context)
	{
		base. WriteToXMLElem(context);
		// Base fields are written first by the call above, then these. Reading matches by name, so
		// the order is not needed for reading back.
		XMLTools. WriteMessageInElement(this. Code, context, "code", typeof(MCode));
		XMLTools. WriteMandatoryStringInElement(this. VersionNumber, context, "versionNumber");
		XMLTools. WriteMandatoryDateTimeInElement(this. CreationDate, context, "creationDate");
		XMLTools. WriteMessageInElement(this. Creator, context, "creator", typeof(MCode));
		XMLTools. WriteMessageInElement(this. BinaryInfo, context, "binaryInfo", typeof(MBinaryContentInfo));
		// The wrapper element is written even for an empty list, giving an empty "renditions"
		// element rather than none.
		context. XmlTextWriter. WriteStartElement("renditions");
		foreach (var i in this. Renditions)
		{
			i. WriteToXML(context, "rendition", typeof(MDCObjectRenditionInfo));
		}
		context. XmlTextWriter. WriteEndElement();
		context. XmlTextWriter. WriteStartElement("versions");
		foreach (var i in this. Versions)
		{
			// A plain nested version matches the declared type and gets no sdstype attribute,
			// while a subclass instance does.
			i. WriteToXML(context, "version", typeof(MDCObjectVersionInfo));
		}
		context. XmlTextWriter. WriteEndElement();
	}

	/// <summary>
	/// Writes a bare object, which is what the rendition and version array loops below need.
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
			context. JsonTextWriter. WritePropertyName("MDCObjectVersionInfo");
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
		JSONTools. WriteMessageInElement(this. Code, context, "code", typeof(MCode));
		JSONTools. WriteMandatoryStringInElement(this. VersionNumber, context, "versionNumber");
		JSONTools. WriteMandatoryDateTimeInElement(this. CreationDate, context, "creationDate");
		JSONTools. WriteMessageInElement(this. Creator, context, "creator", typeof(MCode));
		JSONTools. WriteMessageInElement(this. BinaryInfo, context, "binaryInfo", typeof(MBinaryContentInfo));
		context. JsonTextWriter. WritePropertyName("renditions");
		context. JsonTextWriter. WriteStartArray();
		// An empty list produces an empty JSON array, not a missing property.
		foreach (MDCObjectRenditionInfo i in this. Renditions)
		{
			i. WriteToJSON(context,typeof(MDCObjectRenditionInfo));
		}
		context. JsonTextWriter. WriteEndArray();
		context. JsonTextWriter. WritePropertyName("versions");
		context. JsonTextWriter. WriteStartArray();
		foreach (MDCObjectVersionInfo i in this. Versions)
		{
			// Uses the unnamed-object overload, since array items carry no property name.
			i. WriteToJSON(context,typeof(MDCObjectVersionInfo));
		}
		context. JsonTextWriter. WriteEndArray();
	}
	
		// Function which reads the current Json object until empty element
	public override void ReadFromJSON(DeserializationContext context)
	{
		// Loops until this object's EndObject, handing each property name to ReadFromJSONElem and
		// skipping those it does not claim.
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
	protected override bool ReadFromJSONElem(DeserializationContext context)
	{
		// Base fields are matched first. A name the base handles is not looked at below.
		if (base.ReadFromJSONElem(context))
		{
			return true;
		}

		switch (context.JsonTextReader.Value.ToString())
		{
			case ("code"):
				// Moves from the property name onto the value before the object reader is called,
				// as for creator and binaryInfo.
				context.JsonTextReader.Read();
				this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				break;
			case ("versionNumber"):
				// The string and date cases hand over the reader still on the property name,
				// unlike the object-valued fields.
				this.VersionNumber = JSONTools.ReadMandatoryStringInElement(context);
				break;
			case ("creationDate"):
				this.CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
				break;
			case ("creator"):
				context.JsonTextReader.Read();
				this.Creator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				break;
			case ("binaryInfo"):
				context.JsonTextReader.Read();
				this.BinaryInfo = (MBinaryContentInfo)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentInfo));
				break;
			case ("renditions"):
				// The list reader is given the reader still on the property name, with no Read
				// beforehand.
				ListTools<MDCObjectRenditionInfo>.ReadListInJsonElement(this.Renditions, context, "rendition", typeof(MDCObjectRenditionInfo));
				break;
			case ("versions"):
				// Each item is read as MDCObjectVersionInfo, so the JSON tree is read recursively
				// through this class.
				ListTools<MDCObjectVersionInfo>.ReadListInJsonElement(this.Versions, context, "version", typeof(MDCObjectVersionInfo));
				break;
			default:
				return false;
		}
		return true;
	}

}

#pragma warning restore 1591
}
