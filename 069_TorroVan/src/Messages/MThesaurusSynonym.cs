/*
 * Adds a list of synonym strings to the localized item inherited from MLocalizedItem and
 * serializes it to and from XML and JSON. The public WriteToXML and WriteToJSON methods open the
 * element or object and add an sdstype marker when the runtime type differs from defaultType. They
 * then call the protected ...Elem methods, which write the base fields before the synonyms. The
 * readers dispatch each child to the ...Elem methods, base first. In XML the list is a synonyms
 * element with one synonym child per entry, and in JSON it is a synonyms array of plain strings.
 */
using ZalmeZa.Tools;
using System;
using System.Collections;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
[Serializable]
public class MThesaurusSynonym: MLocalizedItem
{
	/// <summary>
	/// Starts as an empty list, so a freshly constructed instance has a list to write out and to
	/// read into.
	/// </summary>
	public IList <string> Synonyms = new List <string> ();

	// constructors
	public MThesaurusSynonym()
	{
		InitializeSpecificFields();
	}
	public MThesaurusSynonym(MThesaurusSynonym toCopy) 
		: base (toCopy)
	{
		// A new List is built from the source entries, so adding to or removing from the copy
		// leaves toCopy.Synonyms unchanged.
		Synonyms = new List <string> (toCopy.Synonyms);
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
		// Children of this element are at Depth+1; deeper nodes are passed over and a shallower
		// one ends the loop.
		int myDepth = context.XmlTextReader.Depth+1;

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
		if (base.ReadFromXMLElem(context))
			return true;

		string  name = context.XmlTextReader.Name;
		switch(name) {
			case "synonyms":
				// The helper receives the existing list instance instead of returning a new one,
				// with synonym as the tag of each entry inside the synonyms element.
				XMLTools.ReadStringListInElement(this.Synonyms, context, "synonym");
				return true;

		}

		return false;
	}

	public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType){
		if (rootTagOverride != null)
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		else
			context.XmlTextWriter.WriteStartElement("MThesaurusSynonym");

		if (defaultType != null && false == defaultType.Equals(this.GetType()))
			context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

		WriteToXMLElem(context);

		context.XmlTextWriter.WriteEndElement();
	}

	protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context){
		base.WriteToXMLElem(context);

		// The wrapper is written even when the list is empty; with no content, XmlWriter closes it
		// as a self-closing synonyms element.
		context.XmlTextWriter.WriteStartElement("synonyms");
		foreach (var item in this.Synonyms) {
			XMLTools.WriteMandatoryStringInElement(item, context, "synonym");
		}
		context.XmlTextWriter.WriteEndElement();

	}
	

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
			context.JsonTextWriter.WritePropertyName("MThesaurusSynonym");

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

		context.JsonTextWriter.WritePropertyName("synonyms");
		context.JsonTextWriter.WriteStartArray();

		foreach (var item in this.Synonyms) {
			// Null entries are dropped from the JSON array, so the list "a", null, "b" is written
			// as ["a","b"]; the XML writer above passes every entry, null included, to its helper.
			if (item != null)
				context.JsonTextWriter.WriteValue(item);
		}
		context.JsonTextWriter.WriteEndArray();
	}

	public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
		// Unrecognized properties are skipped along with their values; reading stops at this
		// object's EndObject.
		while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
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
			case "synonyms":
				// Fills the existing Synonyms list in place, passing the same synonym item name
				// that the XML reader uses.
				JSONTools.ReadStringListInElement(this.Synonyms, context, "synonym");
				return true;

		}

		return false;
	}
}
}
