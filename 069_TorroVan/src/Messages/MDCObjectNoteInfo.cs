/*
 * Describes one note: its identifying codes, a type string, its creator, creation and update
 * times, optional text and a descriptor of binary content, with round-tripping to XML and JSON.
 * Writers emit the fields in a fixed order through XMLTools or JSONTools. Readers loop over child
 * elements or properties and dispatch each name to ReadFromXMLElem or ReadFromJSONElem. Those
 * protected methods are the extension points: subclasses call them first and then handle their own
 * names, while the public methods only frame the object and tag it with its runtime type when
 * needed.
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
public class MDCObjectNoteInfo : IMessage
{
	/// <summary>
	/// These are the codes a note's Type can take, and ALL_TYPE gathers the three. Type is stored
	/// as read, and nothing in this class compares it against ALL_TYPE.
	/// </summary>
	public static readonly string TYPE_TEXT = "N";
	public static readonly string TYPE_FILE = "I";
	public static readonly string TYPE_GRAPHICAL = "A";
	public static readonly string[] ALL_TYPE = { TYPE_TEXT, TYPE_FILE, TYPE_GRAPHICAL };
	public MCode Code;
	public MCode Version;
	public string Type;
	public MCode Creator;
	public DateTime CreationDate;
	public DateTime LastUpdateDate;
	public string Text;
	public MBinaryContentInfo BinaryInfo;
	public MDCObjectNoteInfo()
	{
		this.InitializeSpecificFields();
	}

	public MDCObjectNoteInfo(MDCObjectNoteInfo typeToCopy)
	{
		// Each code is rebuilt through the constructor of its runtime type that takes the source
		// object, so a derived MCode stays derived in the copy. That type needs such a
		// constructor, or Activator throws MissingMethodException. A null stays null, and strings
		// and dates are assigned as they are because they are immutable.
		Code = typeToCopy.Code == null ? null : (MCode)Activator.CreateInstance(typeToCopy.Code.GetType(), typeToCopy.Code);
		Version = typeToCopy.Version == null ? null : (MCode)Activator.CreateInstance(typeToCopy.Version.GetType(), typeToCopy.Version);
		Type = typeToCopy.Type;
		Creator = typeToCopy.Creator == null ? null : (MCode)Activator.CreateInstance(typeToCopy.Creator.GetType(), typeToCopy.Creator);
		CreationDate = typeToCopy.CreationDate;
		LastUpdateDate = typeToCopy.LastUpdateDate;
		Text = typeToCopy.Text;
		BinaryInfo = typeToCopy.BinaryInfo == null ? null : (MBinaryContentInfo)Activator.CreateInstance(typeToCopy.BinaryInfo.GetType(), typeToCopy.BinaryInfo);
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
		// Unknown elements only produce a warning; they are not skipped explicitly. Their contents
		// lie deeper than enclosingDepth, so the loop reads through them without dispatching.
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
		// The element name decides the field. Every matched case returns true at once, and an
		// unmatched name returns false, so the caller logs a warning and a subclass can try its
		// own names.
		switch (context.XmlTextReader.Name)
		{
			case "code":
				Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
			case "version":
				Version = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
			case "type":
				Type = XMLTools.ReadMandatoryStringInElement(context); return true;
			case "creator":
				Creator = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
			case "creationDate":
				CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context); return true;
			case "lastUpdateDate":
				LastUpdateDate = XMLTools.ReadMandatoryDateTimeInElement(context); return true;
			case "text":
				Text = XMLTools.ReadOptionalStringInElement(context); return true;
			case "binaryInfo":
				BinaryInfo = (MBinaryContentInfo) XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentInfo)); return true;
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
			context.XmlTextWriter.WriteStartElement("MDCObjectNoteInfo");
		}
		// The sdstype attribute holds the runtime class name only when the caller expected a
		// different type. For example, writing an MDCObjectNoteFullInfo where defaultType is
		// MDCObjectNoteInfo adds sdstype="MDCObjectNoteFullInfo"; a null defaultType or an exact
		// match writes no attribute.
		if (defaultType != null && !defaultType.Equals(this.GetType()))
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		this.WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}

	/// <summary>
	/// Fields are written in this fixed order. Subclasses append theirs after calling this, so
	/// their elements follow binaryInfo.
	/// </summary>
	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		XMLTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
		XMLTools.WriteMandatoryStringInElement(Type, context, "type");
		XMLTools.WriteMessageInElement(Creator, context, "creator", typeof(MCode));
		XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
		XMLTools.WriteMandatoryDateTimeInElement(LastUpdateDate, context, "lastUpdateDate");
		XMLTools.WriteOptionalStringInElement(Text, context, "text");
		XMLTools.WriteMessageInElement(BinaryInfo, context, "binaryInfo", typeof(MBinaryContentInfo));
	}

	/// <summary>
	/// Writes a bare object, for places where the property name is already written or the value
	/// sits in an array. The other overload writes the property name itself, defaulting to the
	/// class name.
	/// </summary>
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
			context.JsonTextWriter.WritePropertyName("MDCObjectNoteInfo");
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
		JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		JSONTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
		JSONTools.WriteMandatoryStringInElement(Type, context, "type");
		JSONTools.WriteMessageInElement(Creator, context, "creator", typeof(MCode));
		JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
		JSONTools.WriteMandatoryDateTimeInElement(LastUpdateDate, context, "lastUpdateDate");
		JSONTools.WriteOptionalStringInElement(Text, context, "text");
		JSONTools.WriteMessageInElement(BinaryInfo, context, "binaryInfo", typeof(MBinaryContentInfo));
	}

	public virtual void ReadFromJSON(DeserializationContext context)
	{
		// Runs until the object's closing token. For an unknown property name, Skip passes over
		// its value, so a nested object or array under that name is skipped whole before Read
		// moves on.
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
		// On entry the reader sits on a property name, and its text picks the field.
		switch (context.JsonTextReader.Value.ToString())
		{
			case "code":
			{
				// Message-valued properties move the reader from the name onto the value before
				// calling ReadCompatibleObject. The string and date cases below hand over while
				// the reader is still on the name.
				context.JsonTextReader.Read();
				Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			case "version":
			{
				context.JsonTextReader.Read();
				Version = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			case "type":
			{
				Type = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			}
			case "creator":
			{
				context.JsonTextReader.Read();
				Creator = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
			case "creationDate":
			{
				CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
				return true;
			}
			case "lastUpdateDate":
			{
				LastUpdateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
				return true;
			}
			case "text":
			{
				Text = JSONTools.ReadOptionalStringInElement(context);
				return true;
			}
			case "binaryInfo":
			{
				context.JsonTextReader.Read();
				BinaryInfo = (MBinaryContentInfo) JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentInfo));
				return true;
			}
		}
		return false;
	}
}
}
