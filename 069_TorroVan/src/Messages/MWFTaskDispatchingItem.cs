/*
 * Holds two MCode references and converts them to and from XML and JSON using the XMLTools and
 * JSONTools helpers. Writers open an element or object, may tag it with the runtime class name,
 * and emit the fields through overridable *Elem methods. Readers loop over the children and pass
 * each name to an *Elem switch that returns false for names it does not know, so subclasses can
 * call it first and then handle their own names.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
[System.Serializable] 
public class MWFTaskDispatchingItem : TorroVan.LowLevel.IMessage
{
	#region "Class definition"
	public MCode ObjectCode; 
	public MCode UserCode; 

	public MWFTaskDispatchingItem()
	{
		InitializeSpecificFields();
	}

	public MWFTaskDispatchingItem(MWFTaskDispatchingItem toCopy) 
	{
		// Activator calls the constructor of the field's runtime type that takes the original
		// object, so an MCode subclass is still that subclass in the copy. A null field stays
		// null. If the runtime type has no such constructor, this line throws.
		ObjectCode = toCopy.ObjectCode != null ? (MCode)Activator.CreateInstance(toCopy.ObjectCode.GetType(), toCopy.ObjectCode) : null; 
		UserCode = toCopy.UserCode != null ? (MCode)Activator.CreateInstance(toCopy.UserCode.GetType(), toCopy.UserCode) : null; 
	}
	#endregion
	#region "XML serialization"

	public virtual void Initialize()
	{
		InitializeSpecificFields();
	}

	private void InitializeSpecificFields()
	{

	}

	public virtual void ReadFromXML(DeserializationContext context)
	{
		// Child elements of this element are one level deeper. For example, if the reader is on
		// the root at depth 2, the fields are the elements at depth 3. Nodes at depth 4 are passed
		// over, and the first node back at depth 2, the end tag, stops the loop.
		int rootDepth = context.XmlTextReader.Depth + 1;

		// A self-closing element has no end tag, so without this return the loop would read on
		// into the nodes that follow.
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
						// An unrecognised child element is logged as a warning under the pushed
						// element name and is otherwise ignored.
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

	protected virtual bool ReadFromXMLElem(DeserializationContext context)
	{
		switch (context.XmlTextReader.Name)
		{
		case "objectCode": 
		    ObjectCode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
		    return true;
		case "userCode": 
		    UserCode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
		    return true;

		default:
			return false;
		}
	}

	public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			context.XmlTextWriter.WriteStartElement("MWFTaskDispatchingItem");
		}

		// The runtime class name is written only when a default type is given and differs from the
		// runtime type, for example when a subclass is stored where the base class is expected.
		if (defaultType != null && !defaultType.Equals(GetType()))
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}

		WriteToXMLElem(context);

		context.XmlTextWriter.WriteEndElement();
	}

	protected virtual void WriteToXMLElem(SerializationContext context)
	{
		XMLTools.WriteMessageInElement(ObjectCode, context, "objectCode", typeof(MCode)); 
		XMLTools.WriteMessageInElement(UserCode, context, "userCode", typeof(MCode)); 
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

	public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		}
		else
		{
			context.JsonTextWriter.WritePropertyName("MWFTaskDispatchingItem");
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
		JSONTools.WriteMessageInElement(ObjectCode, context, "objectCode", typeof(MCode)); 
		JSONTools.WriteMessageInElement(UserCode, context, "userCode", typeof(MCode)); 
	}

	public virtual void ReadFromJSON(DeserializationContext context)
	{
		while (context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				if (!ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}

	protected virtual bool ReadFromJSONElem(DeserializationContext context)
	{
		switch (context.JsonTextReader.Value.ToString())
		{
		case "objectCode":
			// Move from the property name to its value before the nested object is read.
			context.JsonTextReader.Read();
			ObjectCode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
			return true;
		case "userCode":
			context.JsonTextReader.Read();
			UserCode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
			return true;

		default:
			return false;
		}
	}
	#endregion
} //EndClass MWFTaskDispatchingItem
} //EndNameSpace TorroVan.Messages
