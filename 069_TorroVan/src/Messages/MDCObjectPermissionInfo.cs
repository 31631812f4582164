//------------------------------------------------------------------------------
// File generated with the TorroVan CSharp codegen (from Acceleo template)
// XMLMessageGenerator/Message.cs.mtl
// 
// Warning : do not modify this file (to modify it, you should copy it, in
// order to have a new file (containing the same class) that will be loaded 
// before the previous one)
//------------------------------------------------------------------------------

using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;

using Newtonsoft.Json;

using TorroVan;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

using Messages = System.Collections.Generic.IList<TorroVan.LowLevel.IMessage>;



namespace TorroVan.Messages
{
[Serializable]
public class MDCObjectPermissionInfo : IMessage
{

	// ------------------------------------- Constructors -------------------------------------------

	public MDCObjectPermissionInfo()
		: base()
	{
		InitializeSpecificFields();
	}

	/// <summary>
	/// Copies each field of toCopy. Object is rebuilt through its runtime type's constructor that
	/// takes an instance of that type, so a subclass stays a subclass; a null Object stays null.
	/// Rights gets a new list that holds the same MCode instances, so the entries themselves are
	/// shared with toCopy.
	/// </summary>
	public MDCObjectPermissionInfo(MDCObjectPermissionInfo toCopy)
		: base()
	{
		Object = toCopy.Object != null ? (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
		IsReadable = toCopy.IsReadable;
		IsUpdatable = toCopy.IsUpdatable;
		IsDeletable = toCopy.IsDeletable;
		Rights = new List<MCode>(toCopy.Rights);
	}

	// ---------------------------------- IMessage methods ------------------------------------------

	public virtual void Initialize()
	{
		InitializeSpecificFields();
	}

	// --------------------------- Version-specific methods -----------------------------------------
	// section allowing the developper to add code and/or override versions by simply copying the 
	// following methods in a new file (and overriding what's needed), with the number of the added 
	// minor version(s) and/or patch(es) included in the class name


	private void InitializeSpecificFields()
	{
	}

	//  Reading a message from the xml stream 
	public virtual void ReadFromXML(DeserializationContext context)
	{
		// Direct children of the current element sit one level deeper. For an element at depth 2,
		// its child tags are read at depth 3.
		int parentDepth = context.XmlTextReader.Depth + 1;
		// A self-closing element has no end tag, so reading on would walk into the nodes after it.
		// All fields then keep their current values.
		if( context.XmlTextReader.IsEmptyElement )
		{
			return;
		}

		while( true )
		{
			// Each pass advances one node. Only direct child elements are dispatched; text,
			// whitespace and deeper nodes fall through both branches.
			context.XmlTextReader.Read();
			if( context.XmlTextReader.Depth == parentDepth
		     && context.XmlTextReader.NodeType == XmlNodeType.Element )
			{
				// The tag name is pushed before dispatch so any entry added while reading this
				// child is tagged with it. It is popped afterwards whether or not the tag was
				// known.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if( ! ReadFromXMLElem(context) )
				{
					// An unrecognised tag only adds a warning and reading carries on with the next
					// node.
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			}
			else if( context.XmlTextReader.Depth < parentDepth )
			{
				// Reaching a node shallower than the children, normally this element's own end
				// tag, ends the read.
				break;
			}
		}

	}

	/// <summary>
	/// Returns true when the current tag names a field of this message and that field was read.
	/// Otherwise it returns false, and the caller records a warning.
	/// </summary>
	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch(context.XmlTextReader.Name)
		{
		case "object":
			Object = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "isReadable":
			IsReadable = XMLTools.ReadMandatoryBoolInElement(context);
			return true;
		case "isUpdatable":
			IsUpdatable = XMLTools.ReadMandatoryBoolInElement(context);
			return true;
		case "isDeletable":
			IsDeletable = XMLTools.ReadMandatoryBoolInElement(context);
			return true;
		case "rights":
			// Each entry under rights is read as an MCode from its right tags.
			ListTools<MCode>.ReadListInElement(Rights, context, "right", typeof(MCode));
			return true;
		default:
			return false;
		}

	}

	//  Writing a message to the xml stream 
	public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
	{		
		if( rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		} 
		else 
		{
			context.XmlTextWriter.WriteStartElement("MDCObjectPermissionInfo");
		}
		// The type name is written only when the caller expects a different declared type. That
		// lets a reader rebuild a subclass; with a null defaultType nothing is written.
		if( defaultType != null && ! defaultType.Equals(GetType()) ) 
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}

	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		XMLTools.WriteMessageInElement(Object, context, "object", typeof(MCode));

		XMLTools.WriteMandatoryBoolInElement(IsReadable, context, "isReadable");

		XMLTools.WriteMandatoryBoolInElement(IsUpdatable, context, "isUpdatable");

		XMLTools.WriteMandatoryBoolInElement(IsDeletable, context, "isDeletable");

		// The rights container is written even when the list is empty, and each entry goes out
		// under the tag right.
		context.XmlTextWriter.WriteStartElement("rights");
		foreach( MCode toWrite in Rights )
		{
			toWrite.WriteToXML(context, "right", typeof(MCode));
		}
		context.XmlTextWriter.WriteEndElement();
	}

	//  Writing a message (without the attribute names) to the json stream 
	public virtual void WriteToJSON(SerializationContext context, Type defaultType)
	{
		// This overload writes an unnamed object, as needed for an array item. The next overload
		// writes a property name first.
		context.JsonTextWriter.WriteStartObject();
		if( defaultType != null && ! defaultType.Equals(GetType()) ) 
		{
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}
		WriteToJSONElem(context);
		context.JsonTextWriter.WriteEndObject();
	}

	//  Writing a message (with the attribute names) to the json stream 
	public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if( rootTagOverride != null )
		{
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		}
		else
		{
			context.JsonTextWriter.WritePropertyName("MDCObjectPermissionInfo");
		}
		context.JsonTextWriter.WriteStartObject();
		if( defaultType != null && ! defaultType.Equals(GetType()) ) 
		{
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}
		WriteToJSONElem(context);
		context.JsonTextWriter.WriteEndObject();
	}

	protected virtual void WriteToJSONElem(SerializationContext context)
	{
		JSONTools.WriteMessageInElement(Object, context, "object", typeof(MCode));

		JSONTools.WriteMandatoryBoolInElement(IsReadable, context, "isReadable");

		JSONTools.WriteMandatoryBoolInElement(IsUpdatable, context, "isUpdatable");

		JSONTools.WriteMandatoryBoolInElement(IsDeletable, context, "isDeletable");

		context.JsonTextWriter.WritePropertyName("rights");
		context.JsonTextWriter.WriteStartArray();
		foreach( MCode toWrite in Rights )
		{
			// Entries are written as unnamed objects because they sit inside a JSON array.
			toWrite.WriteToJSON(context, typeof(MCode));
		}
		context.JsonTextWriter.WriteEndArray();
	}

	//  Reading a message from the json stream 
	public virtual void ReadFromJSON(DeserializationContext context)
	{
		// Loops token by token until the closing brace of this object. Each property name is
		// either read into a field or, if unknown, skipped together with its value.
		while( context.JsonTextReader.TokenType != JsonToken.EndObject )
		{
			if( context.JsonTextReader.TokenType == JsonToken.PropertyName )
			{
				if( ! ReadFromJSONElem(context) )
				{
					context.JsonTextReader.Skip();
				}
			}
			// Advances past the token just handled, so the loop never sees the same property name
			// twice.
			context.JsonTextReader.Read();
		}
	}

	protected virtual bool ReadFromJSONElem(DeserializationContext context)
	{
		// The current token must be a property name, since its value is used as the key.
		switch(context.JsonTextReader.Value.ToString())
		{
		case "object":
			// Only the object case steps from the property name onto its value before reading. The
			// other cases leave the reader on the name for their helper.
			context.JsonTextReader.Read();
			Object = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "isReadable":
			IsReadable = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "isUpdatable":
			IsUpdatable = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "isDeletable":
			IsDeletable = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "rights":
			ListTools<MCode>.ReadListInJsonElement(Rights, context, "right", typeof(MCode));
			return true;
		default:
			return false;
		}
	}

	// ------------------------- Methods for each field 
	public MCode Object;
	/// <summary>
	/// A flag absent from the input stays false, the default for bool.
	/// </summary>
	public bool IsReadable;
	public bool IsUpdatable;
	public bool IsDeletable;
	/// <summary>
	/// The list starts empty rather than null, so writing, copying and reading into it work on a
	/// new instance.
	/// </summary>
	public IList<MCode> Rights = new List<MCode>();

}

}
