/*
 * Carries an update for one object. It holds an optional revision number, new base properties, an
 * index card with its update mode, saved query data, and security, retention and versions updates.
 * Each nested part is a message that serializes itself through the same XML and JSON helpers, and
 * a null part stays null when copied. Reading and writing use the same loops as
 * MDCObjectUnifiedSearchCriteria, with protected virtual element methods that subclasses can
 * extend. The copy constructor clones every nested message through a constructor of its runtime
 * type.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
[Serializable]
public class MDCObjectUpdateData : IMessage
{
	/// <summary>
	/// A nullable long. Unlike the other scalars, it goes through the Optional long helpers, so it
	/// can be left unset.
	/// </summary>
	public long? RevisionNumberCheck;
	public MDCObjectBaseProperties Properties;
	/// <summary>
	/// 0 means INDEXCARDUPDATEMODE_PARTIAL and 1 means INDEXCARDUPDATEMODE_FULL. The int default
	/// selects partial, and other numbers are not rejected.
	/// </summary>
	public int IndexCardUpdateMode;
	public MIndexCard IndexCard;
	/// <summary>
	/// Reuses the search criteria message as a nested part, written under the tag "savedQueryData".
	/// </summary>
	public MDCObjectUnifiedSearchCriteria SavedQueryData;
	public MDCObjectSecurityDataUpdate SecurityData;
	public MDCObjectRetentionDataUpdate RetentionData;
	public MDCObjectVersionsDataUpdate VersionsData;


		#region Non Bean fields

		#endregion


		#region CONSTANTS

	public static readonly int INDEXCARDUPDATEMODE_PARTIAL = 0;
	public static readonly int INDEXCARDUPDATEMODE_FULL = 1;
		#endregion


		#region Constructor, initializers

	//default constructor
public MDCObjectUpdateData ()
{
	InitializeSpecificFields ();
}

	//copy constructor
public MDCObjectUpdateData (MDCObjectUpdateData toCopy)
{
	this.RevisionNumberCheck = toCopy.RevisionNumberCheck;
	// For each nested part, null stays null. Otherwise Activator.CreateInstance needs a public
	// constructor of the runtime type that takes one instance, or it throws
	// MissingMethodException.
	this.Properties = toCopy.Properties != null ? (MDCObjectBaseProperties) Activator.CreateInstance (toCopy.Properties.GetType (), new Object[]{ toCopy.Properties }) : null;
	this.IndexCardUpdateMode = toCopy.IndexCardUpdateMode;
	this.IndexCard = toCopy.IndexCard != null ? (MIndexCard) Activator.CreateInstance (toCopy.IndexCard.GetType (), new Object[]{ toCopy.IndexCard }) : null;
	// When the runtime type is exactly MDCObjectUnifiedSearchCriteria, this runs its copy
	// constructor. That clones its filter but shares the items of its lists.
	this.SavedQueryData = toCopy.SavedQueryData != null ? (MDCObjectUnifiedSearchCriteria) Activator.CreateInstance (toCopy.SavedQueryData.GetType (), new Object[]{ toCopy.SavedQueryData }) : null;
	this.SecurityData = toCopy.SecurityData != null ? (MDCObjectSecurityDataUpdate) Activator.CreateInstance (toCopy.SecurityData.GetType (), new Object[]{ toCopy.SecurityData }) : null;
	this.RetentionData = toCopy.RetentionData != null ? (MDCObjectRetentionDataUpdate) Activator.CreateInstance (toCopy.RetentionData.GetType (), new Object[]{ toCopy.RetentionData }) : null;
	this.VersionsData = toCopy.VersionsData != null ? (MDCObjectVersionsDataUpdate) Activator.CreateInstance (toCopy.VersionsData.GetType (), new Object[]{ toCopy.VersionsData }) : null;
}

	#region IMessage
/// <summary>
/// There is no base class to call, unlike MDCObjectUnifiedSearchCriteria.Initialize. The empty
/// InitializeSpecificFields leaves every field unchanged.
/// </summary>
public virtual void Initialize ()
	{
		InitializeSpecificFields ();
	}

void InitializeSpecificFields ()
	{

	}
	#endregion

		#endregion



		#region XML serialization

public virtual void ReadFromXML (DeserializationContext context)
	{
		// Children are read one level below the current element. A self-closing element returns at
		// once because it has no end tag to stop at.
		int startDepth = context.XmlTextReader.Depth + 1;

		if (context.XmlTextReader.IsEmptyElement) {
			return;
		}

		while (true) {
			context.XmlTextReader.Read ();
			if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
				context.ErrorBag.PushContext (context.XmlTextReader.Name);

				bool foundTag = ReadFromXMLElem (context);
				if (!foundTag) {
					// Unknown child tags produce a warning instead of an exception, and reading
					// continues with the next child.
					context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext ();
			} else if (context.XmlTextReader.Depth < startDepth) {
				break;
			}
		}
	}

protected virtual bool ReadFromXMLElem (DeserializationContext context)
	{
		// Dispatches only on this class's own tags. The false default tells ReadFromXML to log the
		// tag as unknown.
		switch (context.XmlTextReader.Name) {
		default:
			return false;
		case "revisionNumberCheck":
			// Goes through the Optional long reader, which matches the Optional writer used for
			// the nullable field.
			RevisionNumberCheck = XMLTools.ReadOptionalLongInElement (context);
			return true;
		case "properties":
			Properties = (MDCObjectBaseProperties) XMLTools.ReadCompatibleObject (context, typeof(MDCObjectBaseProperties));
			return true;
		case "indexCardUpdateMode":
			IndexCardUpdateMode = XMLTools.ReadMandatoryIntInElement (context);
			return true;
		case "indexCard":
			IndexCard = (MIndexCard) XMLTools.ReadCompatibleObject (context, typeof(MIndexCard));
			return true;
		case "savedQueryData":
			SavedQueryData = (MDCObjectUnifiedSearchCriteria) XMLTools.ReadCompatibleObject (context, typeof(MDCObjectUnifiedSearchCriteria));
			return true;
		case "securityData":
			SecurityData = (MDCObjectSecurityDataUpdate) XMLTools.ReadCompatibleObject (context, typeof(MDCObjectSecurityDataUpdate));
			return true;
		case "retentionData":
			RetentionData = (MDCObjectRetentionDataUpdate) XMLTools.ReadCompatibleObject (context, typeof(MDCObjectRetentionDataUpdate));
			return true;
		case "versionsData":
			VersionsData = (MDCObjectVersionsDataUpdate) XMLTools.ReadCompatibleObject (context, typeof(MDCObjectVersionsDataUpdate));
			return true;
		}
	}

public virtual void WriteToXML (SerializationContext context, String rootTagOverride, Type defaultType)
	{

		if (rootTagOverride != null) {
			context.XmlTextWriter.WriteStartElement (rootTagOverride);
		} else {
			context.XmlTextWriter.WriteStartElement ("MDCObjectUpdateData");
		}

		// The "sdstype" attribute records the runtime type name only when it differs from a
		// non-null defaultType.
		if (defaultType != null && !defaultType.Equals (this.GetType ())) {
			context.XmlTextWriter.WriteAttributeString ("sdstype", this.GetType ().Name);
		}

		WriteToXMLElem (context);
		context.XmlTextWriter.WriteEndElement ();
	}

/// <summary>
/// Fields are written in a fixed order. Reading looks up each tag by name, so that order is not
/// needed to read them back.
/// </summary>
protected virtual void WriteToXMLElem (SerializationContext context)
	{
		XMLTools.WriteOptionalLongInElement (RevisionNumberCheck, context, "revisionNumberCheck");
		XMLTools.WriteMessageInElement (Properties, context, "properties", typeof(MDCObjectBaseProperties));
		XMLTools.WriteMandatoryIntInElement (IndexCardUpdateMode, context, "indexCardUpdateMode");
		XMLTools.WriteMessageInElement (IndexCard, context, "indexCard", typeof(MIndexCard));
		XMLTools.WriteMessageInElement (SavedQueryData, context, "savedQueryData", typeof(MDCObjectUnifiedSearchCriteria));
		XMLTools.WriteMessageInElement (SecurityData, context, "securityData", typeof(MDCObjectSecurityDataUpdate));
		XMLTools.WriteMessageInElement (RetentionData, context, "retentionData", typeof(MDCObjectRetentionDataUpdate));
		XMLTools.WriteMessageInElement (VersionsData, context, "versionsData", typeof(MDCObjectVersionsDataUpdate));
	}

	#endregion


		#region JSON serialization

/// <summary>
/// Writes an unnamed object for array or root use. The overload with rootTagOverride writes a named
/// property inside an object the caller has opened.
/// </summary>
public virtual void WriteToJSON (SerializationContext context, Type defaultType)
	{
		context.JsonTextWriter.WriteStartObject ();
		if (defaultType != null && !defaultType.Equals (this.GetType ())) {
			context.JsonTextWriter.WritePropertyName ("sdstype");
			context.JsonTextWriter.WriteValue (this.GetType ().Name);
		}

		WriteToJSONElem (context);
		context.JsonTextWriter.WriteEndObject ();
	}

public virtual void WriteToJSON (SerializationContext context, String rootTagOverride, Type defaultType)
	{

		if (rootTagOverride != null) {
			context.JsonTextWriter.WritePropertyName (rootTagOverride);
		} else {
			context.JsonTextWriter.WritePropertyName ("MDCObjectUpdateData");
		}

		context.JsonTextWriter.WriteStartObject ();
		if (defaultType != null && !defaultType.Equals (this.GetType ())) {
			context.JsonTextWriter.WritePropertyName ("sdstype");
			context.JsonTextWriter.WriteValue (this.GetType ().Name);
		}

		WriteToJSONElem (context);
		context.JsonTextWriter.WriteEndObject ();
	}

protected virtual void WriteToJSONElem (SerializationContext context)
	{
		JSONTools.WriteOptionalLongInElement (RevisionNumberCheck, context, "revisionNumberCheck");
		JSONTools.WriteMessageInElement (Properties, context, "properties", typeof(MDCObjectBaseProperties));
		JSONTools.WriteMandatoryIntInElement (IndexCardUpdateMode, context, "indexCardUpdateMode");
		JSONTools.WriteMessageInElement (IndexCard, context, "indexCard", typeof(MIndexCard));
		JSONTools.WriteMessageInElement (SavedQueryData, context, "savedQueryData", typeof(MDCObjectUnifiedSearchCriteria));
		JSONTools.WriteMessageInElement (SecurityData, context, "securityData", typeof(MDCObjectSecurityDataUpdate));
		JSONTools.WriteMessageInElement (RetentionData, context, "retentionData", typeof(MDCObjectRetentionDataUpdate));
		JSONTools.WriteMessageInElement (VersionsData, context, "versionsData", typeof(MDCObjectVersionsDataUpdate));
	}

/// <summary>
/// Steps through tokens until this object's closing brace. Unknown properties are skipped together
/// with their whole value.
/// </summary>
public virtual void ReadFromJSON (DeserializationContext context)
	{

		while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
				bool foundElem = ReadFromJSONElem (context);
				if (!foundElem) {
					context.JsonTextReader.Skip ();
				}
			}
			context.JsonTextReader.Read ();
		}
	}

protected virtual bool ReadFromJSONElem (DeserializationContext context)
	{

		switch (context.JsonTextReader.Value.ToString ()) {
		default:
			return false;
		// The revision number and update mode are read with the reader still on the property name.
		// Every nested message case first calls Read so ReadCompatibleObject starts on the value.
		case "revisionNumberCheck":
			RevisionNumberCheck = JSONTools.ReadOptionalLongInElement (context);
			return true;
		case "properties":
			// Moves from the property name onto the start of the nested object that
			// ReadCompatibleObject reads.
			context.JsonTextReader.Read ();
			Properties = (MDCObjectBaseProperties) JSONTools.ReadCompatibleObject (context, typeof(MDCObjectBaseProperties));
			return true;
		case "indexCardUpdateMode":
			IndexCardUpdateMode = JSONTools.ReadMandatoryIntInElement (context);
			return true;
		case "indexCard":
			context.JsonTextReader.Read ();
			IndexCard = (MIndexCard) JSONTools.ReadCompatibleObject (context, typeof(MIndexCard));
			return true;
		case "savedQueryData":
			context.JsonTextReader.Read ();
			SavedQueryData = (MDCObjectUnifiedSearchCriteria) JSONTools.ReadCompatibleObject (context, typeof(MDCObjectUnifiedSearchCriteria));
			return true;
		case "securityData":
			context.JsonTextReader.Read ();
			SecurityData = (MDCObjectSecurityDataUpdate) JSONTools.ReadCompatibleObject (context, typeof(MDCObjectSecurityDataUpdate));
			return true;
		case "retentionData":
			context.JsonTextReader.Read ();
			RetentionData = (MDCObjectRetentionDataUpdate) JSONTools.ReadCompatibleObject (context, typeof(MDCObjectRetentionDataUpdate));
			return true;
		case "versionsData":
			context.JsonTextReader.Read ();
			VersionsData = (MDCObjectVersionsDataUpdate) JSONTools.ReadCompatibleObject (context, typeof(MDCObjectVersionsDataUpdate));
			return true;
		}
	}
	#endregion

}


}
