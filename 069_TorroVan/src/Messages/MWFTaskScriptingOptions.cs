/*
 * Holds a relative script path and ten flags, a before and an after switch for each of create,
 * reserve, unreserve, reassign and finish, and converts them to and from XML and JSON. Writers
 * emit every field on each call, in a fixed order, through the mandatory string and bool helpers.
 * Readers walk the child elements or properties and match each one by name in a switch, so input
 * order does not matter. A name no case handles becomes an XML warning or is skipped in JSON. A
 * new instance has a null path and all flags false.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
[System.Serializable] 
public class MWFTaskScriptingOptions : TorroVan.LowLevel.IMessage
{
	#region "Class definition"
	public string RelativeScriptPath; 
	/// <summary>
	/// The flags come in before/after pairs per event and are independent of each other. Any mix,
	/// including all true or all false, is stored and written as is.
	/// </summary>
	public bool BeforeCreate; 
	public bool AfterCreate; 
	public bool BeforeReserve; 
	public bool AfterReserve; 
	public bool BeforeUnreserve; 
	public bool AfterUnreserve; 
	public bool BeforeReassign; 
	public bool AfterReassign; 
	public bool BeforeFinish; 
	public bool AfterFinish; 

	public MWFTaskScriptingOptions()
	{
		InitializeSpecificFields();
	}

	/// <summary>
	/// Every field is a string or a bool, so plain assignment copies everything. Strings are
	/// immutable, so sharing the path reference cannot let one instance change the other's value.
	/// </summary>
	public MWFTaskScriptingOptions(MWFTaskScriptingOptions toCopy) 
	{
		RelativeScriptPath = toCopy.RelativeScriptPath;
		BeforeCreate = toCopy.BeforeCreate;
		AfterCreate = toCopy.AfterCreate;
		BeforeReserve = toCopy.BeforeReserve;
		AfterReserve = toCopy.AfterReserve;
		BeforeUnreserve = toCopy.BeforeUnreserve;
		AfterUnreserve = toCopy.AfterUnreserve;
		BeforeReassign = toCopy.BeforeReassign;
		AfterReassign = toCopy.AfterReassign;
		BeforeFinish = toCopy.BeforeFinish;
		AfterFinish = toCopy.AfterFinish;
	}
	#endregion
	#region "XML serialization"

	/// <summary>
	/// Nothing is reset here, because InitializeSpecificFields has no statements; the fields keep
	/// their current values.
	/// </summary>
	public virtual void Initialize()
	{
		InitializeSpecificFields();
	}

	private void InitializeSpecificFields()
	{

	}

	/// <summary>
	/// Only elements exactly one level below the current node are dispatched. With the root at
	/// depth 1, the fields are at depth 2, and the loop stops when it reads a node at depth 1,
	/// which is the root's end tag.
	/// </summary>
	public virtual void ReadFromXML(DeserializationContext context)
	{
		int rootDepth = context.XmlTextReader.Depth + 1;

		// Returning early on a self-closing root avoids waiting for an end tag that never comes.
		if (context.XmlTextReader.IsEmptyElement)
		{
			return;
		}

		while (true)
		{
			context.XmlTextReader.Read();
			if (context.XmlTextReader.Depth == rootDepth)
			{
				if (context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					};
					context.ErrorBag.PopContext();
				}
			}
			else if (context.XmlTextReader.Depth < rootDepth)
			{
				break;
			}
		}
	}

	/// <summary>
	/// Each case reads the element's content and returns true. A repeated tag overwrites the
	/// earlier value, so the last one wins.
	/// </summary>
	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch (context.XmlTextReader.Name)
		{
		case "relativeScriptPath": 
		    RelativeScriptPath = XMLTools.ReadMandatoryStringInElement(context);
		    return true;
		case "beforeCreate": 
		    BeforeCreate = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "afterCreate": 
		    AfterCreate = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "beforeReserve": 
		    BeforeReserve = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "afterReserve": 
		    AfterReserve = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "beforeUnreserve": 
		    BeforeUnreserve = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "afterUnreserve": 
		    AfterUnreserve = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "beforeReassign": 
		    BeforeReassign = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "afterReassign": 
		    AfterReassign = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "beforeFinish": 
		    BeforeFinish = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;
		case "afterFinish": 
		    AfterFinish = XMLTools.ReadMandatoryBoolInElement(context);
		    return true;

		default:
			return false;
		}
	}

	/// <summary>
	/// Opens the root element with the override name if one is given, else the class name. The
	/// sdstype attribute is added only when the runtime class differs from a non-null default type.
	/// </summary>
	public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			context.XmlTextWriter.WriteStartElement("MWFTaskScriptingOptions");
		}

		if (defaultType != null && !defaultType.Equals(GetType()))
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}

		WriteToXMLElem(context);

		context.XmlTextWriter.WriteEndElement();
	}

	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		// The path is written first, then the flags event by event, each before flag ahead of its
		// after flag. Changing this order changes the output but not what the readers accept.
		XMLTools.WriteMandatoryStringInElement(RelativeScriptPath, context, "relativeScriptPath"); 
		XMLTools.WriteMandatoryBoolInElement(BeforeCreate, context, "beforeCreate"); 
		XMLTools.WriteMandatoryBoolInElement(AfterCreate, context, "afterCreate"); 
		XMLTools.WriteMandatoryBoolInElement(BeforeReserve, context, "beforeReserve"); 
		XMLTools.WriteMandatoryBoolInElement(AfterReserve, context, "afterReserve"); 
		XMLTools.WriteMandatoryBoolInElement(BeforeUnreserve, context, "beforeUnreserve"); 
		XMLTools.WriteMandatoryBoolInElement(AfterUnreserve, context, "afterUnreserve"); 
		XMLTools.WriteMandatoryBoolInElement(BeforeReassign, context, "beforeReassign"); 
		XMLTools.WriteMandatoryBoolInElement(AfterReassign, context, "afterReassign"); 
		XMLTools.WriteMandatoryBoolInElement(BeforeFinish, context, "beforeFinish"); 
		XMLTools.WriteMandatoryBoolInElement(AfterFinish, context, "afterFinish"); 
	}
	#endregion

	#region "JSON serialization"
	public virtual void WriteToJSON(SerializationContext context, Type defaultType)
	{
		context.JsonTextWriter.WriteStartObject();
		if (defaultType != null && !defaultType.Equals(GetType()))
		{
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}

		WriteToJSONElem(context);

		context.JsonTextWriter.WriteEndObject();
	}

	/// <summary>
	/// Unlike the overload above, this one writes a property name first, so it must be called where
	/// the JSON writer expects a name, inside an open object.
	/// </summary>
	public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		}
		else
		{
			context.JsonTextWriter.WritePropertyName("MWFTaskScriptingOptions");
		}
		context.JsonTextWriter.WriteStartObject();

		if (defaultType != null && !defaultType.Equals(GetType()))
		{
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}

		WriteToJSONElem(context);

		context.JsonTextWriter.WriteEndObject();
	}

	protected virtual void WriteToJSONElem(SerializationContext context)
	{
		JSONTools.WriteMandatoryStringInElement(RelativeScriptPath, context, "relativeScriptPath"); 
		JSONTools.WriteMandatoryBoolInElement(BeforeCreate, context, "beforeCreate"); 
		JSONTools.WriteMandatoryBoolInElement(AfterCreate, context, "afterCreate"); 
		JSONTools.WriteMandatoryBoolInElement(BeforeReserve, context, "beforeReserve"); 
		JSONTools.WriteMandatoryBoolInElement(AfterReserve, context, "afterReserve"); 
		JSONTools.WriteMandatoryBoolInElement(BeforeUnreserve, context, "beforeUnreserve"); 
		JSONTools.WriteMandatoryBoolInElement(AfterUnreserve, context, "afterUnreserve"); 
		JSONTools.WriteMandatoryBoolInElement(BeforeReassign, context, "beforeReassign"); 
		JSONTools.WriteMandatoryBoolInElement(AfterReassign, context, "afterReassign"); 
		JSONTools.WriteMandatoryBoolInElement(BeforeFinish, context, "beforeFinish"); 
		JSONTools.WriteMandatoryBoolInElement(AfterFinish, context, "afterFinish"); 
	}

	public virtual void ReadFromJSON(DeserializationContext context)
	{
		// Loops until the closing brace of this object. The reader must already be on or inside
		// the object, and it is left on that EndObject token.
		while (context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				if (!ReadFromJSONElem(context))
				{
					// Skip consumes the unknown property's value, nested objects included, so the
					// Read that follows lands on the next property or on the end.
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}

	protected virtual bool ReadFromJSONElem(DeserializationContext context)
	{
		// Value holds the property name here, and the helpers are called with the reader still on
		// that name.
		switch (context.JsonTextReader.Value.ToString())
		{
		case "relativeScriptPath":
			RelativeScriptPath = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "beforeCreate":
			BeforeCreate = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "afterCreate":
			AfterCreate = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "beforeReserve":
			BeforeReserve = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "afterReserve":
			AfterReserve = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "beforeUnreserve":
			BeforeUnreserve = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "afterUnreserve":
			AfterUnreserve = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "beforeReassign":
			BeforeReassign = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "afterReassign":
			AfterReassign = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "beforeFinish":
			BeforeFinish = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "afterFinish":
			AfterFinish = JSONTools.ReadMandatoryBoolInElement(context);
			return true;

		default:
			return false;
		}
	}
	#endregion
} //EndClass MWFTaskScriptingOptions
} //EndNameSpace TorroVan.Messages
