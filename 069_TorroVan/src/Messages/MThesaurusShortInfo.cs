/*
 * Adds no fields of its own to those inherited from MInstanceShortInfo. Its XML and JSON methods
 * supply only the wrapper: the MThesaurusShortInfo default tag or property name and the sdstype
 * marker. They leave every field to the base ...Elem methods. The read loops hand each child
 * element or property to the base class. Anything the base does not claim draws an "Unknown tag
 * read" warning in XML and is skipped in JSON.
 */
using ZalmeZa.Tools;
using System;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
[Serializable]
public class MThesaurusShortInfo: MInstanceShortInfo
{

	// constructors
	public MThesaurusShortInfo()
	{
		InitializeSpecificFields();
	}
	/// <summary>
	/// Only the base copy constructor runs, since there are no fields of this class to copy.
	/// </summary>
	public MThesaurusShortInfo(MThesaurusShortInfo toCopy) 
		: base (toCopy)
	{
	}
	public override void Initialize()
	{
		base.Initialize();
		InitializeSpecificFields();
	}

	private void InitializeSpecificFields()
	{
	}

	public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
		// Direct children are at Depth+1. The loop leaves once the reader climbs back above that
		// level, as it does at the element's own end tag.
		int myDepth = context.XmlTextReader.Depth+1;

		// A self-closing element has no children and no end tag, so it is finished as soon as it
		// is seen.
		if (context.XmlTextReader.IsEmptyElement)
			return;

		while(true) {
			context.XmlTextReader.Read();

			if (context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (false == ReadFromXMLElem(context)) {
					context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			} else if (context.XmlTextReader.Depth < myDepth)
				break;
		}
	}

	protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
		// With no fields of its own, the result is the base's: true when the base consumed the
		// element, false otherwise, which leads to the warning in ReadFromXML.
		if (base.ReadFromXMLElem(context))
			return true;


		switch(context.XmlTextReader.Name) {
		}

		return false;
	}

	public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType){
		if (rootTagOverride != null)
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		else
			context.XmlTextWriter.WriteStartElement("MThesaurusShortInfo");

		// The type name is added only when defaultType is non-null and differs from the runtime
		// type, for example when defaultType is the base class MInstanceShortInfo.
		if (defaultType != null && false == defaultType.Equals(this.GetType()))
			context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

		WriteToXMLElem(context);

		context.XmlTextWriter.WriteEndElement();
	}

	protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context){
		base.WriteToXMLElem(context);

	}
	

	/// <summary>
	/// Bare-object form for value positions such as array entries; the overload taking
	/// rootTagOverride writes a property name before the object.
	/// </summary>
	public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType) {
		context.JsonTextWriter.WriteStartObject();

		if (defaultType != null && false == defaultType.Equals(this.GetType())) {
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(this.GetType().Name);
		}
			
		WriteToJSONElem(context);

		context.JsonTextWriter.WriteEndObject();
	}

	public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType) {
		if (rootTagOverride != null)
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		else
			context.JsonTextWriter.WritePropertyName("MThesaurusShortInfo");

		context.JsonTextWriter.WriteStartObject();

		if (defaultType != null && false == defaultType.Equals(this.GetType())) {
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(this.GetType().Name);
		}

		WriteToJSONElem(context);

		context.JsonTextWriter.WriteEndObject();
	}

	protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context){
		base.WriteToJSONElem(context);

	}

	public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
		while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
				// Properties the base does not recognize are skipped together with their value,
				// without any warning.
				if (!ReadFromJSONElem(context)) {
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}

	protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
		if (base.ReadFromJSONElem(context))
			return true;

		switch(context.JsonTextReader.Value.ToString()) {
		}

		return false;
	}


}
}
