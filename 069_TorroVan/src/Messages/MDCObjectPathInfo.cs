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
public class MDCObjectPathInfo : IMessage
{

	// ------------------------------------- Constructors -------------------------------------------

	public MDCObjectPathInfo()
		: base()
	{
		InitializeSpecificFields();
	}

	public MDCObjectPathInfo(MDCObjectPathInfo toCopy)
		: base()
	{
		// The copy is shallow: a new list holds the same MDCObjectShortInfo instances, so changing
		// one ancestor through the copy also changes it in the original.
		Ancestors = new List<MDCObjectShortInfo>(toCopy.Ancestors);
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
		// Child elements sit one level below the element the reader is on now, so only elements at
		// exactly this depth are treated as fields.
		int parentDepth = context.XmlTextReader.Depth + 1;
		// A self-closing element has no children and no end tag, so reading on would consume the
		// siblings that follow it.
		if( context.XmlTextReader.IsEmptyElement )
		{
			return;
		}

		while( true )
		{
			context.XmlTextReader.Read();
			// Elements nested deeper belong to a field already handled by ReadFromXMLElem and are
			// passed over here.
			if( context.XmlTextReader.Depth == parentDepth
		     && context.XmlTextReader.NodeType == XmlNodeType.Element )
			{
				// The tag name is pushed so that any warning raised while reading this field is
				// reported under it, and it is popped again whatever the outcome.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if( ! ReadFromXMLElem(context) )
				{
					// An unknown tag is recorded as a warning rather than an error, so messages
					// from a newer peer still load.
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			}
			else if( context.XmlTextReader.Depth < parentDepth )
			{
				// Falling back above the children's depth means the reader has reached this
				// element's end tag, which ends the message.
				break;
			}
		}

	}

	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch(context.XmlTextReader.Name)
		{
		case "ancestors":
			// Items are appended to the existing list and not swapped in, so reading into a
			// message that already holds ancestors keeps the old ones as well.
			ListTools<MDCObjectShortInfo>.ReadListInElement(Ancestors, context, "ancestor", typeof(MDCObjectShortInfo));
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
			context.XmlTextWriter.WriteStartElement("MDCObjectPathInfo");
		}
		// The type attribute is written only when the runtime type differs from the declared one,
		// so a reader knows which subclass to build.
		if( defaultType != null && ! defaultType.Equals(GetType()) ) 
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}

	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		// The ancestors wrapper is always written, even for an empty list, so an empty path gives
		// an empty element and not a missing one.
		context.XmlTextWriter.WriteStartElement("ancestors");
		foreach( MDCObjectShortInfo toWrite in Ancestors )
		{
			toWrite.WriteToXML(context, "ancestor", typeof(MDCObjectShortInfo));
		}
		context.XmlTextWriter.WriteEndElement();
	}

	//  Writing a message (without the attribute names) to the json stream 
	public virtual void WriteToJSON(SerializationContext context, Type defaultType)
	{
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
			context.JsonTextWriter.WritePropertyName("MDCObjectPathInfo");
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
		context.JsonTextWriter.WritePropertyName("ancestors");
		context.JsonTextWriter.WriteStartArray();
		foreach( MDCObjectShortInfo toWrite in Ancestors )
		{
			toWrite.WriteToJSON(context, typeof(MDCObjectShortInfo));
		}
		context.JsonTextWriter.WriteEndArray();
	}

	//  Reading a message from the json stream 
	public virtual void ReadFromJSON(DeserializationContext context)
	{
		// The loop expects the reader to be inside the object already and stops on its closing
		// brace; it does not move past that brace.
		while( context.JsonTextReader.TokenType != JsonToken.EndObject )
		{
			if( context.JsonTextReader.TokenType == JsonToken.PropertyName )
			{
				if( ! ReadFromJSONElem(context) )
				{
					// For an unknown property, Skip moves past its whole value, nested objects
					// included, so their contents are not read as fields of this message.
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}

	protected virtual bool ReadFromJSONElem(DeserializationContext context)
	{
		switch(context.JsonTextReader.Value.ToString())
		{
		case "ancestors":
			ListTools<MDCObjectShortInfo>.ReadListInJsonElement(Ancestors, context, "ancestor", typeof(MDCObjectShortInfo));
			return true;
		default:
			return false;
		}
	}

	// ------------------------- Methods for each field 
	public IList<MDCObjectShortInfo> Ancestors = new List<MDCObjectShortInfo>();

}

}
