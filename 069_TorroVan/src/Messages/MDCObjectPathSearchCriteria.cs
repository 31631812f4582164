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
public class MDCObjectPathSearchCriteria : IMessage
{

	// ------------------------------------- Constructors -------------------------------------------

	public MDCObjectPathSearchCriteria()
		: base()
	{
		InitializeSpecificFields();
	}

	public MDCObjectPathSearchCriteria(MDCObjectPathSearchCriteria toCopy)
		: base()
	{
		// The copy is deep for Child: a new instance is built by the runtime type's copy
		// constructor, so a subclass stays that subclass. Every subclass needs a public
		// constructor taking its own type.
		Child = toCopy.Child != null ? (MCode)Activator.CreateInstance(toCopy.Child.GetType(), toCopy.Child) : null;
		// LockOptions is copied in the same way, and a null value stays null.
		LockOptions = toCopy.LockOptions != null ? (MDCObjectLockOptions)Activator.CreateInstance(toCopy.LockOptions.GetType(), toCopy.LockOptions) : null;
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
		case "child":
			// The reader may return a subclass of MCode, chosen through the type attribute written
			// at serialization.
			Child = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "lockOptions":
			LockOptions = (MDCObjectLockOptions)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectLockOptions));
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
			context.XmlTextWriter.WriteStartElement("MDCObjectPathSearchCriteria");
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
		// Null handling for fields that are absent is left to WriteMessageInElement.
		XMLTools.WriteMessageInElement(Child, context, "child", typeof(MCode));

		XMLTools.WriteMessageInElement(LockOptions, context, "lockOptions", typeof(MDCObjectLockOptions));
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
			context.JsonTextWriter.WritePropertyName("MDCObjectPathSearchCriteria");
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
		JSONTools.WriteMessageInElement(Child, context, "child", typeof(MCode));

		JSONTools.WriteMessageInElement(LockOptions, context, "lockOptions", typeof(MDCObjectLockOptions));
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
		case "child":
			// The reader is moved off the property name onto its value before the object is read;
			// the list and scalar helpers take care of this step themselves.
			context.JsonTextReader.Read();
			Child = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "lockOptions":
			context.JsonTextReader.Read();
			LockOptions = (MDCObjectLockOptions)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectLockOptions));
			return true;
		default:
			return false;
		}
	}

	// ------------------------- Methods for each field 
	public MCode Child;
	public MDCObjectLockOptions LockOptions;

}

}
