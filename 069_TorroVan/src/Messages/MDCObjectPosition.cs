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
public class MDCObjectPosition : IMessage
{

	// ------------------------------------- Constructors -------------------------------------------

	public MDCObjectPosition()
		: base()
	{
		InitializeSpecificFields();
	}

	public MDCObjectPosition(MDCObjectPosition toCopy)
		: base()
	{
		// Reference is deep-copied by its runtime type's constructor; Position is copied as an
		// immutable string and Order as a nullable value.
		Reference = toCopy.Reference != null ? (MCode)Activator.CreateInstance(toCopy.Reference.GetType(), toCopy.Reference) : null;
		Position = toCopy.Position;
		Order = toCopy.Order;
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
		int parentDepth = context.XmlTextReader.Depth + 1;
		if( context.XmlTextReader.IsEmptyElement )
		{
			return;
		}

		while( true )
		{
			context.XmlTextReader.Read();
			if( context.XmlTextReader.Depth == parentDepth
		     && context.XmlTextReader.NodeType == XmlNodeType.Element )
			{
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if( ! ReadFromXMLElem(context) )
				{
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			}
			else if( context.XmlTextReader.Depth < parentDepth )
			{
				break;
			}
		}

	}

	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch(context.XmlTextReader.Name)
		{
		case "reference":
			Reference = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "position":
			// The value is not checked against ALL_POSITION, so any string read here is accepted.
			Position = XMLTools.ReadMandatoryStringInElement(context);
			return true;
		case "order":
			// Order is nullable, so leaving out the element means no order and not zero.
			Order = XMLTools.ReadOptionalIntInElement(context);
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
			context.XmlTextWriter.WriteStartElement("MDCObjectPosition");
		}
		if( defaultType != null && ! defaultType.Equals(GetType()) ) 
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}

	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		XMLTools.WriteMessageInElement(Reference, context, "reference", typeof(MCode));

		XMLTools.WriteMandatoryStringInElement(Position, context, "position");

		// When Order is null, the optional writer decides whether the element is left out.
		XMLTools.WriteOptionalIntInElement(Order, context, "order");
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
			context.JsonTextWriter.WritePropertyName("MDCObjectPosition");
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
		JSONTools.WriteMessageInElement(Reference, context, "reference", typeof(MCode));

		JSONTools.WriteMandatoryStringInElement(Position, context, "position");

		JSONTools.WriteOptionalIntInElement(Order, context, "order");
	}

	//  Reading a message from the json stream 
	public virtual void ReadFromJSON(DeserializationContext context)
	{
		while( context.JsonTextReader.TokenType != JsonToken.EndObject )
		{
			if( context.JsonTextReader.TokenType == JsonToken.PropertyName )
			{
				if( ! ReadFromJSONElem(context) )
				{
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
		case "reference":
			context.JsonTextReader.Read();
			Reference = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "position":
			Position = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "order":
			Order = JSONTools.ReadOptionalIntInElement(context);
			return true;
		default:
			return false;
		}
	}

	/// <summary>
	/// These are the codes allowed in Position; Reference gives the sibling or parent the code
	/// refers to.
	/// </summary>
	public static readonly string POSITION_FIRST_CHILD_OF = "FC";
	public static readonly string POSITION_LAST_CHILD_OF = "LC";
	public static readonly string POSITION_BEFORE_SIBLING = "BS";
	public static readonly string POSITION_AFTER_SIBLING = "AS";
	public static readonly string POSITION_LABEL_SORTED_CHILD_OF = "LS";
	public static readonly string POSITION_INTERNAL_ORDER = "IO";
	/// <summary>
	/// Keep this array in step with the constants above when a code is added.
	/// </summary>
	public static readonly string[] ALL_POSITION = {POSITION_FIRST_CHILD_OF, POSITION_LAST_CHILD_OF, POSITION_BEFORE_SIBLING, POSITION_AFTER_SIBLING, POSITION_LABEL_SORTED_CHILD_OF, POSITION_INTERNAL_ORDER};

	// ------------------------- Methods for each field 
	public MCode Reference;
	public string Position;
	public int? Order;

}

}
