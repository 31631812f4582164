/*
 * Holds one string, Router, and moves it to and from XML and JSON through a shared serialization
 * or deserialization context. For each format, an outer method handles the element or object frame
 * and the optional sdstype type marker, then calls a virtual per-field method that a subclass can
 * override to add its own fields. Reading walks the child elements or properties and dispatches
 * each one by name to the per-field reader.
 */
using System;
using System.Xml;
using ZalmeZa;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan
{
namespace Messages
{
[Serializable]
public class MFSMTransitionLayoutInfo :  IMessage
{
public String Router;
public MFSMTransitionLayoutInfo() :  base()
{
	InitializeSpecificFields();
}

/// <summary>
/// This copy constructor runs this() first, so a null Router in toCopy leaves the new instance's
/// Router null. Strings are immutable, so sharing the reference is enough.
/// </summary>
public MFSMTransitionLayoutInfo(MFSMTransitionLayoutInfo toCopy):  this() 
{	if (toCopy.Router != null)
		Router  =   toCopy.Router;
}

public virtual void Initialize()
{
	InitializeSpecificFields();
}

private void InitializeSpecificFields() {}

public virtual void ReadFromXML(DeserializationContext context)
{
	// Children of the current element sit one level deeper. The loop stops once the reader climbs
	// back above that level, which happens at this element's end tag. An empty element has no end
	// tag, so the method returns at once.
	int theDepth=context.XmlTextReader.Depth+1;
	if(context.XmlTextReader.IsEmptyElement )
		return;
	while(true){
		context.XmlTextReader.Read();
		if(context.XmlTextReader.Depth==theDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
		{
			context.ErrorBag.PushContext(context.XmlTextReader.Name);
			if(! ReadFromXMLElem(context))
			{ context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read"); }
			context.ErrorBag.PopContext();
		}
		else if(context.XmlTextReader.Depth<theDepth)
			break;
	}
}

protected virtual bool ReadFromXMLElem(DeserializationContext context)
{
	switch(context.XmlTextReader.Name)
	{
	case "router": { Router = XMLTools.ReadMandatoryStringInElement(context); return true;}
	default: return false;
	}
}

public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MFSMTransitionLayoutInfo");

	// The sdstype attribute is written only when the caller names an expected type and the runtime
	// type differs from it.
	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	}

	WriteToXMLElem(context);
	context.XmlTextWriter.WriteEndElement();
}

protected virtual void WriteToXMLElem(SerializationContext context)
{
 XMLTools.WriteMandatoryStringInElement(Router, context, "router");
}

public virtual void WriteToJSON(SerializationContext context, Type defaultType)
{
	context.JsonTextWriter.WriteStartObject();

	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.JsonTextWriter.WritePropertyName("sdstype");
		context.JsonTextWriter.WriteValue(this.GetType().Name);
	}

	WriteToJSONElem(context);
	context.JsonTextWriter.WriteEndObject();
}

public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.JsonTextWriter.WritePropertyName(rootTagOverride);
	else
		context.JsonTextWriter.WritePropertyName("MFSMTransitionLayoutInfo");

	context.JsonTextWriter.WriteStartObject();

	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.JsonTextWriter.WritePropertyName("sdstype");
		context.JsonTextWriter.WriteValue(this.GetType().Name);
	}

	WriteToJSONElem(context);
	context.JsonTextWriter.WriteEndObject();
}

protected virtual void WriteToJSONElem(SerializationContext context)
{
 JSONTools.WriteMandatoryStringInElement(Router, context, "router");
}

public virtual void ReadFromJSON(DeserializationContext context)
{
	while( context.JsonTextReader.TokenType != JsonToken.EndObject) {
		if(context.JsonTextReader.TokenType==JsonToken.PropertyName) {
			if(! ReadFromJSONElem(context)) {
				// The value of an unrecognised property is skipped whole, so its nested tokens are
				// not mistaken for this object's properties.
				context.JsonTextReader.Skip();
			}
		}
		context.JsonTextReader.Read();
	}
}

protected virtual bool ReadFromJSONElem(DeserializationContext context)
{
	switch((context.JsonTextReader.Value).ToString())
	{
	case "router": { 
		Router = JSONTools.ReadMandatoryStringInElement(context); return true;}
	default: return false;
	}
}

}

}
} // end of namespace TorroVan.Messages
