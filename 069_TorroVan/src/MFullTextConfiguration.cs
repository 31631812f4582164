/*
 * Describes a full-text configuration: an engine name chosen from listed string constants, plus a
 * list of MCode display fields, with a subclass that adds two tablespace names. Both classes move
 * their data to and from XML and JSON the same way. An outer method handles the element or object
 * frame and the sdstype marker, while virtual per-field methods write or recognise individual
 * fields. The subclass overrides the per-field methods and calls the base first, so one pass
 * covers inherited and added fields. Each MCode writes itself, and ListTools reads the list back.
 */
using System;
using System.Collections;
using System.Collections.Generic;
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
public class MFullTextConfiguration :  IMessage
{
public String Engine;
	/// <summary>
	/// Known values for Engine; ALL_ENGINE gathers all eight in declaration order.
	/// </summary>
	public static readonly String ENGINE_ENGINE_NONE = "none";
	public static readonly String ENGINE_ENGINE_DB2 = "db2";
	public static readonly String ENGINE_ENGINE_LUCENE = "lucene";
	public static readonly String ENGINE_ENGINE_MSINDEX = "msindex";
	public static readonly String ENGINE_ENGINE_MYSQL = "mysql";
	public static readonly String ENGINE_ENGINE_ORACLETEXT = "oracletext";
	public static readonly String ENGINE_ENGINE_ORACLETEXTALT = "oracletextalt";
	public static readonly String ENGINE_ENGINE_POSTGRES = "postgres";
	public static readonly String[] ALL_ENGINE =
		{
		ENGINE_ENGINE_NONE,
		ENGINE_ENGINE_DB2,
		ENGINE_ENGINE_LUCENE,
		ENGINE_ENGINE_MSINDEX,
		ENGINE_ENGINE_MYSQL,
		ENGINE_ENGINE_ORACLETEXT,
		ENGINE_ENGINE_ORACLETEXTALT,
		ENGINE_ENGINE_POSTGRES
		};
/// <summary>
/// Starts as an empty list, so the writers can iterate it without a null check, and the list
/// readers receive an existing list to fill.
/// </summary>
public IList<MCode> DisplayFields  = new List<MCode>();
public MFullTextConfiguration() :  base()
{
	InitializeSpecificFields();
}

/// <summary>
/// The new list holds the same MCode instances as toCopy, so changing an element through one object
/// shows through the other. List's constructor throws if toCopy.DisplayFields is null.
/// </summary>
public MFullTextConfiguration(MFullTextConfiguration toCopy):  this() 
{	if (toCopy.Engine != null)
		Engine  =   toCopy.Engine;
	DisplayFields  =   new List<MCode>( (IEnumerable<MCode>)toCopy.DisplayFields);
}

public virtual void Initialize()
{
	InitializeSpecificFields();
}

private void InitializeSpecificFields() {}

public virtual void ReadFromXML(DeserializationContext context)
{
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
	case "engine": { Engine = XMLTools.ReadMandatoryStringInElement(context); return true;}
	// displayFields is a wrapper element. ListTools reads its displayField children as MCode
	// items.
	case "displayFields": { ListTools<MCode>.ReadListInElement(DisplayFields, context, "displayField", typeof(MCode)); return true;}
	default: return false;
	}
}

public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MFullTextConfiguration");

	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	}

	WriteToXMLElem(context);
	context.XmlTextWriter.WriteEndElement();
}

protected virtual void WriteToXMLElem(SerializationContext context)
{
 XMLTools.WriteMandatoryStringInElement(Engine, context, "engine");
// The displayFields wrapper is always written, even when the list is empty. Each item becomes a
// displayField element with MCode as the default type, so an item whose runtime type differs gets
// an sdstype attribute.
context.XmlTextWriter.WriteStartElement("displayFields");
foreach(MCode _displayField  in    DisplayFields)
	{
		_displayField.WriteToXML(context, "displayField", typeof(MCode));
	}
	context.XmlTextWriter.WriteEndElement();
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
		context.JsonTextWriter.WritePropertyName("MFullTextConfiguration");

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
 JSONTools.WriteMandatoryStringInElement(Engine, context, "engine");
// In JSON the list becomes an array of bare objects, written through the overload that takes no
// property name.
context.JsonTextWriter.WritePropertyName("displayFields");
context.JsonTextWriter.WriteStartArray();
foreach(MCode _displayField  in    DisplayFields)
	{
		_displayField.WriteToJSON(context, typeof(MCode));
	}
	context.JsonTextWriter.WriteEndArray();
}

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

protected virtual bool ReadFromJSONElem(DeserializationContext context)
{
	switch((context.JsonTextReader.Value).ToString())
	{
	case "engine": { 
		Engine = JSONTools.ReadMandatoryStringInElement(context); return true;}
	case "displayFields": { 
		ListTools<MCode>.ReadListInJsonElement(DisplayFields, context, "displayField", typeof(MCode)); return true;}
	default: return false;
	}
}

}

/// <summary>
/// Adds two tablespace names to the base configuration. Every read and write path calls the base
/// per-field method first, so the inherited handling of engine and displayFields is reused.
/// </summary>
[Serializable]
public class MFullTextDB2Configuration : MFullTextConfiguration
{
public String TableTableSpace;
public String IndexTableSpace;
public MFullTextDB2Configuration() :  base()
{
	InitializeSpecificFields();
}

/// <summary>
/// The base copy constructor copies Engine and the display list first. The two tablespace strings
/// are then copied when they are non-null.
/// </summary>
public MFullTextDB2Configuration(MFullTextDB2Configuration toCopy) :  base((MFullTextConfiguration)toCopy ) 
{	if (toCopy.TableTableSpace != null)
		TableTableSpace  =   toCopy.TableTableSpace;
	if (toCopy.IndexTableSpace != null)
		IndexTableSpace  =   toCopy.IndexTableSpace;
}

/// <summary>
/// Runs the base setup before this class's own. Each class has its own private
/// InitializeSpecificFields, so neither one replaces the other.
/// </summary>
public override void Initialize()
{
	base.Initialize();
	InitializeSpecificFields();
}

private void InitializeSpecificFields() {}

/// <summary>
/// Uses the same depth walk as the base, but dispatch goes through the overridden ReadFromXMLElem,
/// so both base tags and DB2 tags are recognised.
/// </summary>
public override void ReadFromXML(DeserializationContext context)
{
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

protected override bool ReadFromXMLElem(DeserializationContext context)
{
	// Base tags take priority. A tag the base recognises never reaches this switch, so a case here
	// that reused a base name would never run.
	if(base.ReadFromXMLElem(context))
		return true;
	switch(context.XmlTextReader.Name)
	{
	// The tablespaces are read with the Optional helpers, unlike the Mandatory ones used for
	// engine.
	case "tableTableSpace": { TableTableSpace = XMLTools.ReadOptionalStringInElement(context); return true;}
	case "indexTableSpace": { IndexTableSpace = XMLTools.ReadOptionalStringInElement(context); return true;}
	default: return false;
	}
}

/// <summary>
/// Written with defaultType typeof(MFullTextConfiguration), a DB2 instance produces
/// &lt;MFullTextDB2Configuration sdstype="MFullTextDB2Configuration"&gt;. With defaultType null or
/// typeof(MFullTextDB2Configuration), no attribute is written.
/// </summary>
public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MFullTextDB2Configuration");

	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	}

	WriteToXMLElem(context);
	context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context)
{
	// Base fields go first, so the output order is engine, displayFields, tableTableSpace,
	// indexTableSpace.
	base.WriteToXMLElem(context);
 XMLTools.WriteOptionalStringInElement(TableTableSpace, context, "tableTableSpace");
 XMLTools.WriteOptionalStringInElement(IndexTableSpace, context, "indexTableSpace");
}

public override void WriteToJSON(SerializationContext context, Type defaultType)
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

public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
{
	if(rootTagOverride != null)
		context.JsonTextWriter.WritePropertyName(rootTagOverride);
	else
		context.JsonTextWriter.WritePropertyName("MFullTextDB2Configuration");

	context.JsonTextWriter.WriteStartObject();

	if(defaultType != null && !defaultType.Equals(this.GetType()))
	{
		context.JsonTextWriter.WritePropertyName("sdstype");
		context.JsonTextWriter.WriteValue(this.GetType().Name);
	}

	WriteToJSONElem(context);
	context.JsonTextWriter.WriteEndObject();
}

protected override void WriteToJSONElem(SerializationContext context)
{
	base.WriteToJSONElem(context);
 JSONTools.WriteOptionalStringInElement(TableTableSpace, context, "tableTableSpace");
 JSONTools.WriteOptionalStringInElement(IndexTableSpace, context, "indexTableSpace");
}

/// <summary>
/// Uses the same loop as the base and reaches the DB2 fields through the virtual ReadFromJSONElem.
/// </summary>
public override void ReadFromJSON(DeserializationContext context)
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

protected override bool ReadFromJSONElem(DeserializationContext context)
{
	// A true result from the base means the property was handled. If both the base and this switch
	// return false, ReadFromJSON skips the value.
	if(base.ReadFromJSONElem(context))
		return true;
	switch((context.JsonTextReader.Value).ToString())
	{
	case "tableTableSpace": { 
		TableTableSpace = JSONTools.ReadOptionalStringInElement(context); return true;}
	case "indexTableSpace": { 
		IndexTableSpace = JSONTools.ReadOptionalStringInElement(context); return true;}
	default: return false;
	}
}

}

}
} // end of namespace TorroVan.Messages
