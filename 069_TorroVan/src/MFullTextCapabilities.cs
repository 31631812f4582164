/*
 * Carries a name and nine Boolean flags describing what a full-text engine can do, and moves them
 * to and from XML and JSON. Writing goes through an outer method that opens the element or object
 * and adds an sdstype marker when the runtime type differs from the expected one. That method then
 * calls the per-field writer. Reading loops over the child elements or properties and hands each
 * one to a per-field reader that matches it by name. The per-field methods are virtual, so a
 * subclass can add fields and chain to these.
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
public class MFullTextCapabilities :  IMessage
{
public String Name;
/// <summary>
/// Boolean fields default to false, so any flag absent from the input leaves a freshly built
/// instance reporting false for that capability.
/// </summary>
public Boolean SupportsReconfiguration;
public Boolean CanSearchDocuments;
public Boolean CanSearchAllLanguagesAtOnce;
public Boolean CanSortAndGroupDocumentsOnMetadata;
public Boolean CanComputeScore;
public Boolean CanComputeHtmlKeywordsInContext;
public Boolean CanComputeHtmlHighlightedRendition;
public Boolean CanComputeHtmlSummary;
public Boolean CanComputeWeightedTheme;
public MFullTextCapabilities() :  base()
{
	InitializeSpecificFields();
}

/// <summary>
/// Copies Name only when it is non-null, and copies all nine flags by value.
/// </summary>
public MFullTextCapabilities(MFullTextCapabilities toCopy):  this() 
{	if (toCopy.Name != null)
		Name  =   toCopy.Name;
	SupportsReconfiguration  =   toCopy.SupportsReconfiguration;
	CanSearchDocuments  =   toCopy.CanSearchDocuments;
	CanSearchAllLanguagesAtOnce  =   toCopy.CanSearchAllLanguagesAtOnce;
	CanSortAndGroupDocumentsOnMetadata  =   toCopy.CanSortAndGroupDocumentsOnMetadata;
	CanComputeScore  =   toCopy.CanComputeScore;
	CanComputeHtmlKeywordsInContext  =   toCopy.CanComputeHtmlKeywordsInContext;
	CanComputeHtmlHighlightedRendition  =   toCopy.CanComputeHtmlHighlightedRendition;
	CanComputeHtmlSummary  =   toCopy.CanComputeHtmlSummary;
	CanComputeWeightedTheme  =   toCopy.CanComputeWeightedTheme;
}

public virtual void Initialize()
{
	InitializeSpecificFields();
}

private void InitializeSpecificFields() {}

/// <summary>
/// Take the input
/// &lt;MFullTextCapabilities&gt;&lt;name&gt;x&lt;/name&gt;&lt;canComputeScore&gt;true&lt;/canComputeScore&gt;&lt;/MFullTextCapabilities&gt;
/// with the reader on the outer start tag at depth 0. theDepth is 1. The name and canComputeScore
/// elements are dispatched at depth 1, and their end tags are ignored. The outer end tag at depth 0
/// ends the loop.
/// </summary>
public virtual void ReadFromXML(DeserializationContext context)
{
	int theDepth=context.XmlTextReader.Depth+1;
	if(context.XmlTextReader.IsEmptyElement )
		return;
	while(true){
		context.XmlTextReader.Read();
		if(context.XmlTextReader.Depth==theDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
		{
			// The child's name is pushed onto the error bag's context while the child is read. It
			// is popped afterwards on both the known path and the unknown-tag path, so pushes and
			// pops stay balanced.
			context.ErrorBag.PushContext(context.XmlTextReader.Name);
			// An unknown element is not skipped. The loop keeps reading, and the element's
			// descendants are deeper than theDepth, so they match neither branch until the reader
			// leaves the parent.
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
	// The switch matches element names case-sensitively. Returning false makes ReadFromXML record
	// an "Unknown tag read" warning.
	switch(context.XmlTextReader.Name)
	{
	case "name": { Name = XMLTools.ReadMandatoryStringInElement(context); return true;}
	case "supportsReconfiguration": { SupportsReconfiguration = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canSearchDocuments": { CanSearchDocuments = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canSearchAllLanguagesAtOnce": { CanSearchAllLanguagesAtOnce = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canSortAndGroupDocumentsOnMetadata": { CanSortAndGroupDocumentsOnMetadata = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeScore": { CanComputeScore = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeHtmlKeywordsInContext": { CanComputeHtmlKeywordsInContext = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeHtmlHighlightedRendition": { CanComputeHtmlHighlightedRendition = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeHtmlSummary": { CanComputeHtmlSummary = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeWeightedTheme": { CanComputeWeightedTheme = XMLTools.ReadMandatoryBoolInElement(context); return true;}
	default: return false;
	}
}

/// <summary>
/// rootTagOverride lets the caller choose the element name, as MFullTextConfiguration does with
/// "displayField". A null value falls back to the class name.
/// </summary>
public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MFullTextCapabilities");

	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	}

	WriteToXMLElem(context);
	context.XmlTextWriter.WriteEndElement();
}

/// <summary>
/// Fields are written in a fixed order: name first, then the nine flags. The reader does not depend
/// on this order, because it dispatches by tag name.
/// </summary>
protected virtual void WriteToXMLElem(SerializationContext context)
{
 XMLTools.WriteMandatoryStringInElement(Name, context, "name");
 XMLTools.WriteMandatoryBoolInElement(SupportsReconfiguration, context, "supportsReconfiguration");
 XMLTools.WriteMandatoryBoolInElement(CanSearchDocuments, context, "canSearchDocuments");
 XMLTools.WriteMandatoryBoolInElement(CanSearchAllLanguagesAtOnce, context, "canSearchAllLanguagesAtOnce");
 XMLTools.WriteMandatoryBoolInElement(CanSortAndGroupDocumentsOnMetadata, context, "canSortAndGroupDocumentsOnMetadata");
 XMLTools.WriteMandatoryBoolInElement(CanComputeScore, context, "canComputeScore");
 XMLTools.WriteMandatoryBoolInElement(CanComputeHtmlKeywordsInContext, context, "canComputeHtmlKeywordsInContext");
 XMLTools.WriteMandatoryBoolInElement(CanComputeHtmlHighlightedRendition, context, "canComputeHtmlHighlightedRendition");
 XMLTools.WriteMandatoryBoolInElement(CanComputeHtmlSummary, context, "canComputeHtmlSummary");
 XMLTools.WriteMandatoryBoolInElement(CanComputeWeightedTheme, context, "canComputeWeightedTheme");
}

/// <summary>
/// This overload writes a bare object with no property name, for callers whose writer is already
/// placed where a value belongs, such as inside an array.
/// </summary>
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

/// <summary>
/// This overload first writes a property name, either rootTagOverride or the class name. It must
/// therefore be called where a JSON property is allowed, inside an enclosing object.
/// </summary>
public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.JsonTextWriter.WritePropertyName(rootTagOverride);
	else
		context.JsonTextWriter.WritePropertyName("MFullTextCapabilities");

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
 JSONTools.WriteMandatoryStringInElement(Name, context, "name");
 JSONTools.WriteMandatoryBoolInElement(SupportsReconfiguration, context, "supportsReconfiguration");
 JSONTools.WriteMandatoryBoolInElement(CanSearchDocuments, context, "canSearchDocuments");
 JSONTools.WriteMandatoryBoolInElement(CanSearchAllLanguagesAtOnce, context, "canSearchAllLanguagesAtOnce");
 JSONTools.WriteMandatoryBoolInElement(CanSortAndGroupDocumentsOnMetadata, context, "canSortAndGroupDocumentsOnMetadata");
 JSONTools.WriteMandatoryBoolInElement(CanComputeScore, context, "canComputeScore");
 JSONTools.WriteMandatoryBoolInElement(CanComputeHtmlKeywordsInContext, context, "canComputeHtmlKeywordsInContext");
 JSONTools.WriteMandatoryBoolInElement(CanComputeHtmlHighlightedRendition, context, "canComputeHtmlHighlightedRendition");
 JSONTools.WriteMandatoryBoolInElement(CanComputeHtmlSummary, context, "canComputeHtmlSummary");
 JSONTools.WriteMandatoryBoolInElement(CanComputeWeightedTheme, context, "canComputeWeightedTheme");
}

/// <summary>
/// Expects the reader to be positioned within this object. It advances token by token until it
/// reaches EndObject, and each pass ends with Read moving to the next token.
/// </summary>
public virtual void ReadFromJSON(DeserializationContext context)
{
	while( context.JsonTextReader.TokenType != JsonToken.EndObject) {
		if(context.JsonTextReader.TokenType==JsonToken.PropertyName) {
			if(! ReadFromJSONElem(context)) {
				context.JsonTextReader.Skip();
			}
		}
		context.JsonTextReader.Read();
	}
}

/// <summary>
/// While the reader is on a PropertyName token, JsonTextReader.Value holds the name, and the switch
/// dispatches on it.
/// </summary>
protected virtual bool ReadFromJSONElem(DeserializationContext context)
{
	switch((context.JsonTextReader.Value).ToString())
	{
	case "name": { 
		Name = JSONTools.ReadMandatoryStringInElement(context); return true;}
	case "supportsReconfiguration": { 
		SupportsReconfiguration = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canSearchDocuments": { 
		CanSearchDocuments = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canSearchAllLanguagesAtOnce": { 
		CanSearchAllLanguagesAtOnce = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canSortAndGroupDocumentsOnMetadata": { 
		CanSortAndGroupDocumentsOnMetadata = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeScore": { 
		CanComputeScore = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeHtmlKeywordsInContext": { 
		CanComputeHtmlKeywordsInContext = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeHtmlHighlightedRendition": { 
		CanComputeHtmlHighlightedRendition = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeHtmlSummary": { 
		CanComputeHtmlSummary = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	case "canComputeWeightedTheme": { 
		CanComputeWeightedTheme = JSONTools.ReadMandatoryBoolInElement(context); return true;}
	default: return false;
	}
}

}

}
} // end of namespace TorroVan.Messages
