/*
 * Describes one field of a form as a serializable message and moves it between objects, XML and
 * JSON. The public fields hold the field's identity, localized labels and descriptions, type and
 * size, lookup sources and filters, cardinality, default value, validation limits, and display and
 * match flags. A copy constructor builds fresh instances of the nested messages. The read methods
 * walk a reader element by element or property by property and hand each name to a protected
 * switch that fills the matching field. The write methods emit the same names in one fixed order,
 * and subclasses can extend both directions by overriding the protected per-element methods and
 * falling back to these.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages{

/// <summary>
/// Field values are public and set directly. Apart from GetRequired, which derives a flag from
/// MinimumCardinality, the methods only copy, read or write the fields.
/// </summary>
[Serializable]
public class MFormFieldInfo: IMessage{
	/// <summary>
	/// Codes for DefaultValueType, gathered in ALL_DEFAULTVALUETYPE. Nothing in this class compares
	/// DefaultValueType against them, so the read methods store whatever string arrives.
	/// </summary>
	public static readonly string DEFAULTVALUETYPE_STANDARD = "STD";
	public static readonly string DEFAULTVALUETYPE_EXPRESSION = "EXP";
	public static readonly string DEFAULTVALUETYPE_EXTFIELD = "EXT";
	public static readonly string[] ALL_DEFAULTVALUETYPE = new string[] {DEFAULTVALUETYPE_STANDARD, DEFAULTVALUETYPE_EXPRESSION, DEFAULTVALUETYPE_EXTFIELD};
	/// <summary>
	/// Codes for MatchMode, gathered in ALL_MATCHMODE. As with the default-value codes, reading
	/// stores the incoming string without checking it against this list.
	/// </summary>
	public static readonly string MATCHMODE_START = "S";
	public static readonly string MATCHMODE_CONTENT = "C";
	public static readonly string MATCHMODE_CONTENT_WORDS = "W";
	public static readonly string[] ALL_MATCHMODE = new string[] {MATCHMODE_START, MATCHMODE_CONTENT, MATCHMODE_CONTENT_WORDS};
	/// <summary>
	/// For every message-typed field, null means absent. The copy constructor keeps such a null as
	/// null instead of cloning it, and the write helpers receive it as is.
	/// </summary>
	public MCode Code = null;
	/// <summary>
	/// The three lists start empty, never null, so the write loops and the copy constructor can
	/// enumerate them directly. The read methods pass these existing instances to the list readers
	/// rather than replacing them.
	/// </summary>
	public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
	public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
	public string Type;
	/// <summary>
	/// The nullable numbers and Password use null to mean unset and go through the optional read
	/// and write helpers. The plain ints and bools always hold a value and use the mandatory ones.
	/// </summary>
	public int? Size = null;
	public MCode AuthorityList = null;
	public MCode ExternalTableList = null;
	public MCode FilterField = null;
	public string FilterCondition = null;
	public MCode Thesaurus = null;
	public MCode ThesaurusConceptTypeFilter = null;
	public MCode ThesaurusMicrothesaurusFilter = null;
	public MCode UserGroupFilter = null;
	public MDCObjectSearchFilterGroup UserCardFilter = null;
	public MCode ObjectTypeFilter = null;
	/// <summary>
	/// Stays 0 when never read, which makes GetRequired return false.
	/// </summary>
	public int MinimumCardinality;
	public int MaximumCardinality;
	public bool Hidden;
	public bool TriggerUpdateFormDefinition;
	public string DefaultValue = null;
	public string DefaultValueType;
	public string UserInterfaceControl = null;
	public long? Min = null;
	public long? Max = null;
	public string Regexp = null;
	public IList<string> AllowedValues = new List<string>();
	public bool DisplayCode;
	public bool DisplayLabel;
	public bool DisplayDescription;
	public bool MatchCode;
	public bool MatchLabel;
	public bool MatchDescription;
	public string MatchMode;
	public bool? Password = null;
	public int? Precision = null;
	public int? Scale = null;
	public MCode ValueColumn = null;




	/// <summary>
	/// Leaves every field at its declared initializer, then runs the same hook as Initialize.
	/// </summary>
	public MFormFieldInfo () {
		InitializeSpecificFields();
	}



	/// <summary>
	/// toCopy must not be null, since its fields are read without a check. Each non-null MCode is
	/// recreated through Activator.CreateInstance on its runtime type with the original as the
	/// single argument, so a subclass stays a subclass. That type needs a public constructor
	/// accepting one such object, or the call throws. The lists are new List instances holding the
	/// same element references: editing a label object is seen by both copies, while adding or
	/// removing entries is not. Strings, value types and nullables are assigned directly.
	/// </summary>
	public MFormFieldInfo (MFormFieldInfo toCopy) {
		Code = (toCopy.Code == null) ? null : (MCode) Activator.CreateInstance(toCopy.Code.GetType(), new object[] {toCopy.Code});
		Labels = new List<MLocalizedLabel> (toCopy.Labels);
		Descriptions = new List<MLocalizedDescription> (toCopy.Descriptions);
		Type = toCopy.Type;
		Size = toCopy.Size;
		AuthorityList = (toCopy.AuthorityList == null) ? null : (MCode) Activator.CreateInstance(toCopy.AuthorityList.GetType(), new object[] {toCopy.AuthorityList});
		ExternalTableList = (toCopy.ExternalTableList == null) ? null : (MCode) Activator.CreateInstance(toCopy.ExternalTableList.GetType(), new object[] {toCopy.ExternalTableList});
		FilterField = (toCopy.FilterField == null) ? null : (MCode) Activator.CreateInstance(toCopy.FilterField.GetType(), new object[] {toCopy.FilterField});
		FilterCondition = toCopy.FilterCondition;
		Thesaurus = (toCopy.Thesaurus == null) ? null : (MCode) Activator.CreateInstance(toCopy.Thesaurus.GetType(), new object[] {toCopy.Thesaurus});
		ThesaurusConceptTypeFilter = (toCopy.ThesaurusConceptTypeFilter == null) ? null : (MCode) Activator.CreateInstance(toCopy.ThesaurusConceptTypeFilter.GetType(), new object[] {toCopy.ThesaurusConceptTypeFilter});
		ThesaurusMicrothesaurusFilter = (toCopy.ThesaurusMicrothesaurusFilter == null) ? null : (MCode) Activator.CreateInstance(toCopy.ThesaurusMicrothesaurusFilter.GetType(), new object[] {toCopy.ThesaurusMicrothesaurusFilter});
		UserGroupFilter = (toCopy.UserGroupFilter == null) ? null : (MCode) Activator.CreateInstance(toCopy.UserGroupFilter.GetType(), new object[] {toCopy.UserGroupFilter});
		// UserCardFilter is the one nested message cast to MDCObjectSearchFilterGroup, so its
		// runtime type needs a constructor taking that group.
		UserCardFilter = (toCopy.UserCardFilter == null) ? null : (MDCObjectSearchFilterGroup) Activator.CreateInstance(toCopy.UserCardFilter.GetType(), new object[] {toCopy.UserCardFilter});
		ObjectTypeFilter = (toCopy.ObjectTypeFilter == null) ? null : (MCode) Activator.CreateInstance(toCopy.ObjectTypeFilter.GetType(), new object[] {toCopy.ObjectTypeFilter});
		MinimumCardinality = toCopy.MinimumCardinality;
		MaximumCardinality = toCopy.MaximumCardinality;
		Hidden = toCopy.Hidden;
		TriggerUpdateFormDefinition = toCopy.TriggerUpdateFormDefinition;
		DefaultValue = toCopy.DefaultValue;
		DefaultValueType = toCopy.DefaultValueType;
		UserInterfaceControl = toCopy.UserInterfaceControl;
		Min = toCopy.Min;
		Max = toCopy.Max;
		Regexp = toCopy.Regexp;
		AllowedValues = new List<string> (toCopy.AllowedValues);
		DisplayCode = toCopy.DisplayCode;
		DisplayLabel = toCopy.DisplayLabel;
		DisplayDescription = toCopy.DisplayDescription;
		MatchCode = toCopy.MatchCode;
		MatchLabel = toCopy.MatchLabel;
		MatchDescription = toCopy.MatchDescription;
		MatchMode = toCopy.MatchMode;
		Password = toCopy.Password;
		Precision = toCopy.Precision;
		Scale = toCopy.Scale;
		ValueColumn = (toCopy.ValueColumn == null) ? null : (MCode) Activator.CreateInstance(toCopy.ValueColumn.GetType(), new object[] {toCopy.ValueColumn});
	}



	/// <summary>
	/// Virtual so subclasses can add their own setup; here it runs the same private hook as the
	/// default constructor.
	/// </summary>
	public virtual void Initialize () {
		InitializeSpecificFields();
	}



	private void InitializeSpecificFields () {
	}



	/// <summary>
	/// Expects the reader on this object's start element and leaves it on the matching end element.
	/// parentDepth is the depth of direct children: for a start element at depth 2 it is 3, and the
	/// loop stops at the first node at depth 2 or less.
	/// </summary>
	public virtual void ReadFromXML (DeserializationContext context) {
		int parentDepth = context.XmlTextReader.Depth + 1;
		// An empty element has no end tag. Returning before any Read keeps the reader on it, so
		// the next sibling is not consumed.
		if (context.XmlTextReader.IsEmptyElement) {
			return;
		}
		while (true) {
			context.XmlTextReader.Read();
			// Only child elements are dispatched. Text, whitespace, end tags and every node inside
			// an unknown child are passed over by further Reads, because their depth is not
			// parentDepth or their type is not Element.
			if ((context.XmlTextReader.Depth == parentDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
				// The tag name is pushed onto the error bag's context before dispatch and popped
				// after it, bracketing whatever the handler reports.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!ReadFromXMLElem(context)) {
					// An unrecognized tag only adds a warning; reading continues with the next
					// node.
					context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			} else if (context.XmlTextReader.Depth < parentDepth) {
				// The reader has reached this element's end tag, so the object is complete.
				break;
			}
		}
	}



	/// <summary>
	/// Called with the reader on a child start element. Returns true when the name matched a field
	/// below, and false otherwise so the caller can warn. A subclass override can handle its own
	/// names and defer to this for the rest. These tag names must match those written by
	/// WriteToXMLElem for a round trip to restore every field.
	/// </summary>
	protected virtual bool ReadFromXMLElem (DeserializationContext context) {
		switch (context.XmlTextReader.Name) {
			case "code":
				// Message-typed fields go through ReadCompatibleObject with the declared type. The
				// result is cast back, so it must be an MCode or null.
				Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "labels":
				// Entries are read from label child elements into the existing Labels list.
				ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
				return true;
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "type":
				Type = XMLTools.ReadMandatoryStringInElement(context);
				return true;
			case "size":
				Size = XMLTools.ReadOptionalIntInElement(context);
				return true;
			case "authorityList":
				AuthorityList = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "externalTableList":
				ExternalTableList = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "filterField":
				FilterField = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "filterCondition":
				FilterCondition = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "thesaurus":
				Thesaurus = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "thesaurusConceptTypeFilter":
				ThesaurusConceptTypeFilter = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "thesaurusMicrothesaurusFilter":
				ThesaurusMicrothesaurusFilter = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "userGroupFilter":
				UserGroupFilter = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "userCardFilter":
				// userCardFilter is the one message field read against MDCObjectSearchFilterGroup
				// instead of MCode.
				UserCardFilter = (MDCObjectSearchFilterGroup) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectSearchFilterGroup));
				return true;
			case "objectTypeFilter":
				ObjectTypeFilter = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "minimumCardinality":
				MinimumCardinality = XMLTools.ReadMandatoryIntInElement(context);
				return true;
			case "maximumCardinality":
				MaximumCardinality = XMLTools.ReadMandatoryIntInElement(context);
				return true;
			case "hidden":
				Hidden = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "triggerUpdateFormDefinition":
				TriggerUpdateFormDefinition = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "defaultValue":
				DefaultValue = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "defaultValueType":
				DefaultValueType = XMLTools.ReadMandatoryStringInElement(context);
				return true;
			case "userInterfaceControl":
				UserInterfaceControl = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "min":
				Min = XMLTools.ReadOptionalLongInElement(context);
				return true;
			case "max":
				Max = XMLTools.ReadOptionalLongInElement(context);
				return true;
			case "regexp":
				Regexp = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "allowedValues":
				// The existing AllowedValues instance is filled from allowedValue children.
				XMLTools.ReadStringListInElement(AllowedValues, context, "allowedValue");
				return true;
			case "displayCode":
				DisplayCode = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "displayLabel":
				DisplayLabel = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "displayDescription":
				DisplayDescription = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchCode":
				MatchCode = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchLabel":
				MatchLabel = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchDescription":
				MatchDescription = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchMode":
				MatchMode = XMLTools.ReadMandatoryStringInElement(context);
				return true;
			case "password":
				Password = XMLTools.ReadOptionalBoolInElement(context);
				return true;
			case "precision":
				Precision = XMLTools.ReadOptionalIntInElement(context);
				return true;
			case "scale":
				Scale = XMLTools.ReadOptionalIntInElement(context);
				return true;
			case "valueColumn":
				ValueColumn = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			default:
				return false;
		}
	}



	/// <summary>
	/// Opens an element named rootTagOverride, or MFormFieldInfo when that is null, writes the
	/// fields inside and closes it. The sdstype attribute carries the runtime class name only when
	/// defaultType is given and differs from it. Writing an MFormFieldInfo with defaultType
	/// typeof(MFormFieldInfo) emits no attribute, while a subclass instance written under that
	/// default gets its own class name. A null defaultType suppresses the attribute entirely.
	/// </summary>
	public virtual void WriteToXML (SerializationContext context, string rootTagOverride, Type defaultType) {
		if (rootTagOverride != null) {
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		} else {
			context.XmlTextWriter.WriteStartElement("MFormFieldInfo");
		}
		if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
			context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
		}
		WriteToXMLElem(context);
		context.XmlTextWriter.WriteEndElement();
	}



	/// <summary>
	/// Writes every field as a child element in a fixed order. The labels, descriptions and
	/// allowedValues wrappers are emitted even when their lists are empty. Each label or
	/// description writes itself under the tag label or description, with its own type as the
	/// default.
	/// </summary>
	protected virtual void WriteToXMLElem (SerializationContext context) {
		XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		context.XmlTextWriter.WriteStartElement("labels");
		foreach (MLocalizedLabel item in Labels) { item.WriteToXML(context, "label", typeof(MLocalizedLabel)); };
		context.XmlTextWriter.WriteEndElement();
		context.XmlTextWriter.WriteStartElement("descriptions");
		foreach (MLocalizedDescription item in Descriptions) { item.WriteToXML(context, "description", typeof(MLocalizedDescription)); };
		context.XmlTextWriter.WriteEndElement();
		XMLTools.WriteMandatoryStringInElement(Type, context, "type");
		XMLTools.WriteOptionalIntInElement(Size, context, "size");
		XMLTools.WriteMessageInElement(AuthorityList, context, "authorityList", typeof(MCode));
		XMLTools.WriteMessageInElement(ExternalTableList, context, "externalTableList", typeof(MCode));
		XMLTools.WriteMessageInElement(FilterField, context, "filterField", typeof(MCode));
		XMLTools.WriteOptionalStringInElement(FilterCondition, context, "filterCondition");
		XMLTools.WriteMessageInElement(Thesaurus, context, "thesaurus", typeof(MCode));
		XMLTools.WriteMessageInElement(ThesaurusConceptTypeFilter, context, "thesaurusConceptTypeFilter", typeof(MCode));
		XMLTools.WriteMessageInElement(ThesaurusMicrothesaurusFilter, context, "thesaurusMicrothesaurusFilter", typeof(MCode));
		XMLTools.WriteMessageInElement(UserGroupFilter, context, "userGroupFilter", typeof(MCode));
		XMLTools.WriteMessageInElement(UserCardFilter, context, "userCardFilter", typeof(MDCObjectSearchFilterGroup));
		XMLTools.WriteMessageInElement(ObjectTypeFilter, context, "objectTypeFilter", typeof(MCode));
		XMLTools.WriteMandatoryIntInElement(MinimumCardinality, context, "minimumCardinality");
		XMLTools.WriteMandatoryIntInElement(MaximumCardinality, context, "maximumCardinality");
		XMLTools.WriteMandatoryBoolInElement(Hidden, context, "hidden");
		XMLTools.WriteMandatoryBoolInElement(TriggerUpdateFormDefinition, context, "triggerUpdateFormDefinition");
		XMLTools.WriteOptionalStringInElement(DefaultValue, context, "defaultValue");
		XMLTools.WriteMandatoryStringInElement(DefaultValueType, context, "defaultValueType");
		XMLTools.WriteOptionalStringInElement(UserInterfaceControl, context, "userInterfaceControl");
		XMLTools.WriteOptionalLongInElement(Min, context, "min");
		XMLTools.WriteOptionalLongInElement(Max, context, "max");
		XMLTools.WriteOptionalStringInElement(Regexp, context, "regexp");
		context.XmlTextWriter.WriteStartElement("allowedValues");
		// Each value becomes one allowedValue element through the mandatory helper, with no null
		// filter, unlike the JSON writer.
		foreach (string item in AllowedValues) { XMLTools.WriteMandatoryStringInElement(item, context, "allowedValue"); };
		context.XmlTextWriter.WriteEndElement();
		XMLTools.WriteMandatoryBoolInElement(DisplayCode, context, "displayCode");
		XMLTools.WriteMandatoryBoolInElement(DisplayLabel, context, "displayLabel");
		XMLTools.WriteMandatoryBoolInElement(DisplayDescription, context, "displayDescription");
		XMLTools.WriteMandatoryBoolInElement(MatchCode, context, "matchCode");
		XMLTools.WriteMandatoryBoolInElement(MatchLabel, context, "matchLabel");
		XMLTools.WriteMandatoryBoolInElement(MatchDescription, context, "matchDescription");
		XMLTools.WriteMandatoryStringInElement(MatchMode, context, "matchMode");
		XMLTools.WriteOptionalBoolInElement(Password, context, "password");
		XMLTools.WriteOptionalIntInElement(Precision, context, "precision");
		XMLTools.WriteOptionalIntInElement(Scale, context, "scale");
		XMLTools.WriteMessageInElement(ValueColumn, context, "valueColumn", typeof(MCode));
	}



	/// <summary>
	/// Writes this object as an unnamed JSON object, the form needed inside arrays, as with the
	/// label and description entries in WriteToJSONElem. The sdstype property follows the same rule
	/// as the XML attribute and, when present, is always the first property.
	/// </summary>
	public virtual void WriteToJSON (SerializationContext context, Type defaultType) {
		context.JsonTextWriter.WriteStartObject();
		if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}
		WriteToJSONElem(context);
		context.JsonTextWriter.WriteEndObject();
	}



	/// <summary>
	/// Writes a property name, rootTagOverride or MFormFieldInfo, followed by the object. It must
	/// therefore be called while the writer is inside an enclosing object; otherwise it matches the
	/// unnamed overload.
	/// </summary>
	public virtual void WriteToJSON (SerializationContext context, string rootTagOverride, Type defaultType) {
		if (rootTagOverride != null) {
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		} else {
			context.JsonTextWriter.WritePropertyName("MFormFieldInfo");
		}
		context.JsonTextWriter.WriteStartObject();
		if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(GetType().Name);
		}
		WriteToJSONElem(context);
		context.JsonTextWriter.WriteEndObject();
	}



	/// <summary>
	/// Emits the same names in the same order as WriteToXMLElem. labels, descriptions and
	/// allowedValues are JSON arrays that are present even when empty.
	/// </summary>
	protected virtual void WriteToJSONElem (SerializationContext context) {
		JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		context.JsonTextWriter.WritePropertyName("labels");
		context.JsonTextWriter.WriteStartArray();
		foreach (MLocalizedLabel item in Labels) { item.WriteToJSON(context, typeof(MLocalizedLabel)); };
		context.JsonTextWriter.WriteEndArray();
		context.JsonTextWriter.WritePropertyName("descriptions");
		context.JsonTextWriter.WriteStartArray();
		foreach (MLocalizedDescription item in Descriptions) { item.WriteToJSON(context, typeof(MLocalizedDescription)); };
		context.JsonTextWriter.WriteEndArray();
		JSONTools.WriteMandatoryStringInElement(Type, context, "type");
		JSONTools.WriteOptionalIntInElement(Size, context, "size");
		JSONTools.WriteMessageInElement(AuthorityList, context, "authorityList", typeof(MCode));
		JSONTools.WriteMessageInElement(ExternalTableList, context, "externalTableList", typeof(MCode));
		JSONTools.WriteMessageInElement(FilterField, context, "filterField", typeof(MCode));
		JSONTools.WriteOptionalStringInElement(FilterCondition, context, "filterCondition");
		JSONTools.WriteMessageInElement(Thesaurus, context, "thesaurus", typeof(MCode));
		JSONTools.WriteMessageInElement(ThesaurusConceptTypeFilter, context, "thesaurusConceptTypeFilter", typeof(MCode));
		JSONTools.WriteMessageInElement(ThesaurusMicrothesaurusFilter, context, "thesaurusMicrothesaurusFilter", typeof(MCode));
		JSONTools.WriteMessageInElement(UserGroupFilter, context, "userGroupFilter", typeof(MCode));
		JSONTools.WriteMessageInElement(UserCardFilter, context, "userCardFilter", typeof(MDCObjectSearchFilterGroup));
		JSONTools.WriteMessageInElement(ObjectTypeFilter, context, "objectTypeFilter", typeof(MCode));
		JSONTools.WriteMandatoryIntInElement(MinimumCardinality, context, "minimumCardinality");
		JSONTools.WriteMandatoryIntInElement(MaximumCardinality, context, "maximumCardinality");
		JSONTools.WriteMandatoryBoolInElement(Hidden, context, "hidden");
		JSONTools.WriteMandatoryBoolInElement(TriggerUpdateFormDefinition, context, "triggerUpdateFormDefinition");
		JSONTools.WriteOptionalStringInElement(DefaultValue, context, "defaultValue");
		JSONTools.WriteMandatoryStringInElement(DefaultValueType, context, "defaultValueType");
		JSONTools.WriteOptionalStringInElement(UserInterfaceControl, context, "userInterfaceControl");
		JSONTools.WriteOptionalLongInElement(Min, context, "min");
		JSONTools.WriteOptionalLongInElement(Max, context, "max");
		JSONTools.WriteOptionalStringInElement(Regexp, context, "regexp");
		context.JsonTextWriter.WritePropertyName("allowedValues");
		context.JsonTextWriter.WriteStartArray();
		// Null entries are dropped here, so the array can be shorter than the list: a list of a,
		// null, b writes ["a","b"].
		foreach (string item in AllowedValues) { if (item != null) {context.JsonTextWriter.WriteValue(item); } };
		context.JsonTextWriter.WriteEndArray();
		JSONTools.WriteMandatoryBoolInElement(DisplayCode, context, "displayCode");
		JSONTools.WriteMandatoryBoolInElement(DisplayLabel, context, "displayLabel");
		JSONTools.WriteMandatoryBoolInElement(DisplayDescription, context, "displayDescription");
		JSONTools.WriteMandatoryBoolInElement(MatchCode, context, "matchCode");
		JSONTools.WriteMandatoryBoolInElement(MatchLabel, context, "matchLabel");
		JSONTools.WriteMandatoryBoolInElement(MatchDescription, context, "matchDescription");
		JSONTools.WriteMandatoryStringInElement(MatchMode, context, "matchMode");
		JSONTools.WriteOptionalBoolInElement(Password, context, "password");
		JSONTools.WriteOptionalIntInElement(Precision, context, "precision");
		JSONTools.WriteOptionalIntInElement(Scale, context, "scale");
		JSONTools.WriteMessageInElement(ValueColumn, context, "valueColumn", typeof(MCode));
	}



	/// <summary>
	/// Loops until the reader stands on an EndObject and leaves it there. Only PropertyName tokens
	/// are dispatched; any other token, such as an opening StartObject, is stepped over by the Read
	/// at the bottom.
	/// </summary>
	public virtual void ReadFromJSON (DeserializationContext context) {
		while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
				if (!ReadFromJSONElem(context)) {
					// Skip moves past the unknown property's whole value, so a nested object or
					// array is not mistaken for properties of this object. Known handlers must
					// likewise end on the last token of their value so that the following Read
					// reaches the next property.
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}



	/// <summary>
	/// Called with the reader on a property name, whose Value is the name. Returns false for
	/// unknown names so ReadFromJSON can skip them. Message-typed properties first Read onto the
	/// value token before ReadCompatibleObject, whereas the scalar and list helpers are handed the
	/// reader still on the name.
	/// </summary>
	protected virtual bool ReadFromJSONElem (DeserializationContext context) {
		switch (context.JsonTextReader.Value.ToString()) {
			case "code":
				context.JsonTextReader.Read();
				Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "labels":
				// The list helper receives the reader on the property name and fills the existing
				// Labels list.
				ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
				return true;
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "type":
				Type = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			case "size":
				Size = JSONTools.ReadOptionalIntInElement(context);
				return true;
			case "authorityList":
				context.JsonTextReader.Read();
				AuthorityList = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "externalTableList":
				context.JsonTextReader.Read();
				ExternalTableList = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "filterField":
				context.JsonTextReader.Read();
				FilterField = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "filterCondition":
				FilterCondition = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "thesaurus":
				context.JsonTextReader.Read();
				Thesaurus = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "thesaurusConceptTypeFilter":
				context.JsonTextReader.Read();
				ThesaurusConceptTypeFilter = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "thesaurusMicrothesaurusFilter":
				context.JsonTextReader.Read();
				ThesaurusMicrothesaurusFilter = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "userGroupFilter":
				context.JsonTextReader.Read();
				UserGroupFilter = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "userCardFilter":
				context.JsonTextReader.Read();
				UserCardFilter = (MDCObjectSearchFilterGroup) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectSearchFilterGroup));
				return true;
			case "objectTypeFilter":
				context.JsonTextReader.Read();
				ObjectTypeFilter = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "minimumCardinality":
				MinimumCardinality = JSONTools.ReadMandatoryIntInElement(context);
				return true;
			case "maximumCardinality":
				MaximumCardinality = JSONTools.ReadMandatoryIntInElement(context);
				return true;
			case "hidden":
				Hidden = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "triggerUpdateFormDefinition":
				TriggerUpdateFormDefinition = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "defaultValue":
				DefaultValue = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "defaultValueType":
				DefaultValueType = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			case "userInterfaceControl":
				UserInterfaceControl = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "min":
				Min = JSONTools.ReadOptionalLongInElement(context);
				return true;
			case "max":
				Max = JSONTools.ReadOptionalLongInElement(context);
				return true;
			case "regexp":
				Regexp = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "allowedValues":
				JSONTools.ReadStringListInElement(AllowedValues, context, "allowedValue");
				return true;
			case "displayCode":
				DisplayCode = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "displayLabel":
				DisplayLabel = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "displayDescription":
				DisplayDescription = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchCode":
				MatchCode = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchLabel":
				MatchLabel = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchDescription":
				MatchDescription = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "matchMode":
				MatchMode = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			case "password":
				Password = JSONTools.ReadOptionalBoolInElement(context);
				return true;
			case "precision":
				Precision = JSONTools.ReadOptionalIntInElement(context);
				return true;
			case "scale":
				Scale = JSONTools.ReadOptionalIntInElement(context);
				return true;
			case "valueColumn":
				context.JsonTextReader.Read();
				ValueColumn = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			default:
				return false;
		}
	}



	/// <summary>
	/// A field counts as required when at least one value is demanded: MinimumCardinality 1 gives
	/// true, while 0 or any negative value gives false. MaximumCardinality plays no part.
	/// </summary>
	public bool GetRequired () {
		return MinimumCardinality > 0;
	}



} // end of class



} // end of namespace
