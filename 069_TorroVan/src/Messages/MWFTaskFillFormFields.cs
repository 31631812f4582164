/*
 * Adds one MWFForm field to MWFTask and writes it to XML and JSON together with whatever the base
 * class holds. Each *Elem method calls the base version first, so base fields are written before
 * workflowForm, and the base gets the first chance to claim each name before this class's switch
 * runs. The copy constructor and Initialize also hand off to the base before dealing with the
 * form.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
[System.Serializable] 
public class MWFTaskFillFormFields : MWFTask
{
	#region "Class definition"
	public MWFForm WorkflowForm; 

	public MWFTaskFillFormFields()
	{
		InitializeSpecificFields();
	}

	/// <summary>
	/// The base copy constructor copies the inherited fields. Only the form is copied here, as a
	/// new instance of its runtime type built from the original, or null.
	/// </summary>
	public MWFTaskFillFormFields(MWFTaskFillFormFields toCopy) : base (toCopy)
	{
		WorkflowForm = toCopy.WorkflowForm != null ? (MWFForm)Activator.CreateInstance(toCopy.WorkflowForm.GetType(), toCopy.WorkflowForm) : null; 
	}
	#endregion
	#region "XML serialization"
	/// <summary>
	/// Base initialization runs first. The local step has no statements, so a new instance starts
	/// with a null form.
	/// </summary>
	public override void Initialize()
	{
		base.Initialize();
		InitializeSpecificFields();
	}

	private void InitializeSpecificFields()
	{

	}

	/// <summary>
	/// Visits only the direct children of the current element and sends each element name through
	/// this class's ReadFromXMLElem. A name that neither level accepts is logged as a warning.
	/// </summary>
	public override void ReadFromXML(DeserializationContext context)
	{
		int rootDepth = context.XmlTextReader.Depth + 1;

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

	protected override bool ReadFromXMLElem(DeserializationContext context)
	{
		// Inherited tags are tried first; if the base accepts a name, this class's switch never
		// sees it.
		if (base.ReadFromXMLElem(context))
		{
			return true;
		}
		switch (context.XmlTextReader.Name)
		{
		case "workflowForm": 
		    WorkflowForm = (MWFForm)XMLTools.ReadCompatibleObject(context, typeof(MWFForm));
		    return true;

		default:
			return false;
		}
	}

	public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		}
		else
		{
			context.XmlTextWriter.WriteStartElement("MWFTaskFillFormFields");
		}

		if (defaultType != null && !defaultType.Equals(GetType()))
		{
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}

		WriteToXMLElem(context);

		context.XmlTextWriter.WriteEndElement();
	}

	protected override void WriteToXMLElem(SerializationContext context)
	{
		// Base fields come before workflowForm in the output. The readers match by name, so this
		// order does not affect reading.
		base.WriteToXMLElem(context);
		XMLTools.WriteMessageInElement(WorkflowForm, context, "workflowForm", typeof(MWFForm)); 
	}
	#endregion

	#region "JSON serialization"
	public override void WriteToJSON(SerializationContext context, Type defaultType)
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

	public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
	{
		if (rootTagOverride != null)
		{
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		}
		else
		{
			context.JsonTextWriter.WritePropertyName("MWFTaskFillFormFields");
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

	protected override void WriteToJSONElem(SerializationContext context)
	{
		base.WriteToJSONElem(context);
		JSONTools.WriteMessageInElement(WorkflowForm, context, "workflowForm", typeof(MWFForm)); 
	}

	public override void ReadFromJSON(DeserializationContext context)
	{
		while (context.JsonTextReader.TokenType != JsonToken.EndObject)
		{
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
			{
				if (!ReadFromJSONElem(context))
				{
					// Skip moves past the value of a property that no level recognises, so its
					// nested content is not taken for properties of this object.
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}

	protected override bool ReadFromJSONElem(DeserializationContext context)
	{
		if (base.ReadFromJSONElem(context))
		{
			return true;
		}
		switch (context.JsonTextReader.Value.ToString())
		{
		case "workflowForm":
			// Move from the name to the value before the form object is read.
			context.JsonTextReader.Read();
			WorkflowForm = (MWFForm)JSONTools.ReadCompatibleObject(context, typeof(MWFForm));
			return true;

		default:
			return false;
		}
	}
	#endregion
} //EndClass MWFTaskFillFormFields : MWFTask
} //EndNameSpace TorroVan.Messages
