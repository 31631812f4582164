/*
 * Describes one field of an index model and carries it through XML and JSON. The field holds a
 * column name, query, sort and index flags, edit and comparison modes kept as short string codes,
 * a notification flag and an optional mapping. Each writer opens the element or object and adds an
 * sdstype marker when the runtime type differs from the expected one. It then calls the Elem
 * method, which lets the base class write its members before this class writes its own. Each
 * reader walks the child elements or properties and hands every name to the Elem method, which
 * again asks the base class first. Unknown XML tags raise a warning in the ErrorBag, while unknown
 * JSON properties are skipped.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace TorroVan.Messages
{
	[Serializable]
	public class MIndexModelFieldInfo : MFormFieldInfo 
	{
		public static readonly string EDITMODE_COMPUTED="C";
		public static readonly string EDITMODE_UNMODIFIABLE="U";
		public static readonly string EDITMODE_CREATION_ONLY="O";
		public static readonly string EDITMODE_FREE="F";
		public static readonly string[] ALL_EDITMODE= { EDITMODE_COMPUTED,EDITMODE_UNMODIFIABLE,EDITMODE_CREATION_ONLY,EDITMODE_FREE };
		public static readonly string COMPARISONMODE_DB_DEFAULT="DB";
		public static readonly string COMPARISONMODE_CASE_INSENSITIVE="CI";
		public static readonly string COMPARISONMODE_ACCENT_INSENSITIVE="AI";
		public static readonly string[] ALL_COMPARISONMODE= { COMPARISONMODE_DB_DEFAULT,COMPARISONMODE_CASE_INSENSITIVE,COMPARISONMODE_ACCENT_INSENSITIVE };
		/// <summary>
		/// Codes stored in PickerComparisonMode: each pairs a case part (CI or CS) with an accent
		/// part (AI or AS), and the four constants cover every pairing.
		/// </summary>
		public static readonly string PICKERCOMPARISONMODE_CI_AI="CI_AI";
		public static readonly string PICKERCOMPARISONMODE_CI_AS="CI_AS";
		public static readonly string PICKERCOMPARISONMODE_CS_AI="CS_AI";
		public static readonly string PICKERCOMPARISONMODE_CS_AS="CS_AS";
		public static readonly string[] ALL_PICKERCOMPARISONMODE= { PICKERCOMPARISONMODE_CI_AI,PICKERCOMPARISONMODE_CI_AS,PICKERCOMPARISONMODE_CS_AI,PICKERCOMPARISONMODE_CS_AS };
		/// <summary>
		/// Every field below is written and read under a camel-case tag, such as columnName, in
		/// both XML and JSON, so a tag renamed on the write side must be renamed on the read side
		/// too.
		/// </summary>
		public String ColumnName;
		public bool CanBeQueried;
		public bool Fulltext;
		public bool Sortable;
		public bool Indexed;
		public bool Unique;
		public String EditMode;
		public String ComparisonMode;
		public String PickerComparisonMode;
		public bool TriggerNotification;
		/// <summary>
		/// May be null, or may hold a subclass of MIndexModelFieldMapping, which the copy
		/// constructor and the sdstype marker keep intact.
		/// </summary>
		public MIndexModelFieldMapping Mapping;
		
		
		/// <summary>
		/// The base constructor runs first, and InitializeSpecificFields has an empty body, so a
		/// new instance keeps null strings, false flags and a null Mapping.
		/// </summary>
		public MIndexModelFieldInfo() 
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// base(toCopy) copies the inherited members first; strings and bools are assigned
		/// directly, and only Mapping, a mutable object, gets its own clone.
		/// </summary>
		public MIndexModelFieldInfo(MIndexModelFieldInfo toCopy): base(toCopy) 
		{
			ColumnName = toCopy.ColumnName;
			CanBeQueried = toCopy.CanBeQueried;
			Fulltext = toCopy.Fulltext;
			Sortable = toCopy.Sortable;
			Indexed = toCopy.Indexed;
			Unique = toCopy.Unique;
			EditMode = toCopy.EditMode;
			ComparisonMode = toCopy.ComparisonMode;
			PickerComparisonMode = toCopy.PickerComparisonMode;
			TriggerNotification = toCopy.TriggerNotification;
			// Activator.CreateInstance calls the public constructor of Mapping's runtime type that
			// accepts the mapping itself, so a subclass is cloned as that subclass instead of
			// being cut down to the base type; a runtime type without such a constructor makes
			// this throw.
			Mapping = (toCopy.Mapping == null ? null : (MIndexModelFieldMapping)Activator.CreateInstance(toCopy.Mapping.GetType(), new Object[1] { toCopy.Mapping }));
		}
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
			
		}
		/// <summary>
		/// Expects the reader on this object's start tag; children sit one level deeper, so for a
		/// start tag at depth 2 currentDepth is 3, elements at depth 3 are dispatched, and the
		/// first node at depth 2 or less, normally the end tag, ends the loop with the reader left
		/// on it.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context) {
			int currentDepth=context.XmlTextReader.Depth+1;
			// An empty element has no end tag, so without this return the first Read would land on
			// the next sibling and consume it before its lower depth stopped the loop.
			if (context.XmlTextReader.IsEmptyElement)  return;
			do {
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth==currentDepth)&&(context.XmlTextReader.NodeType==XmlNodeType.Element))	{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth<currentDepth) 
					 break;
			} while (true);
		}
		/// <summary>
		/// Inherited tag names are checked first and take precedence over the names below; false
		/// tells ReadFromXML to log an unknown tag.
		/// </summary>
		protected override  bool ReadFromXMLElem(DeserializationContext context) {
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name) {
				case "columnName" : ColumnName = XMLTools.ReadMandatoryStringInElement(context); return true;
				case "canBeQueried" : CanBeQueried = XMLTools.ReadMandatoryBoolInElement(context); return true;
				case "fulltext" : Fulltext = XMLTools.ReadMandatoryBoolInElement(context); return true;
				case "sortable" : Sortable = XMLTools.ReadMandatoryBoolInElement(context); return true;
				case "indexed" : Indexed = XMLTools.ReadMandatoryBoolInElement(context); return true;
				case "unique" : Unique = XMLTools.ReadMandatoryBoolInElement(context); return true;
				case "editMode" : EditMode = XMLTools.ReadMandatoryStringInElement(context); return true;
				case "comparisonMode" : ComparisonMode = XMLTools.ReadMandatoryStringInElement(context); return true;
				case "pickerComparisonMode" : PickerComparisonMode = XMLTools.ReadMandatoryStringInElement(context); return true;
				case "triggerNotification" : TriggerNotification = XMLTools.ReadMandatoryBoolInElement(context); return true;
				// Passes the same declared type that WriteToXMLElem uses, so both sides agree on
				// the expected mapping type.
				case "mapping" : Mapping = (MIndexModelFieldMapping)XMLTools.ReadCompatibleObject(context, typeof(MIndexModelFieldMapping)); return true;
				default : return false;
			}
		}
		
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MIndexModelFieldInfo");
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// Inherited members are written before this class's own; the switch in ReadFromXMLElem
		/// matches by name, so this order is not needed to read them back.
		/// </summary>
		protected override  void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(ColumnName, context, "columnName");
			XMLTools.WriteMandatoryBoolInElement(CanBeQueried, context, "canBeQueried");
			XMLTools.WriteMandatoryBoolInElement(Fulltext, context, "fulltext");
			XMLTools.WriteMandatoryBoolInElement(Sortable, context, "sortable");
			XMLTools.WriteMandatoryBoolInElement(Indexed, context, "indexed");
			XMLTools.WriteMandatoryBoolInElement(Unique, context, "unique");
			XMLTools.WriteMandatoryStringInElement(EditMode, context, "editMode");
			XMLTools.WriteMandatoryStringInElement(ComparisonMode, context, "comparisonMode");
			XMLTools.WriteMandatoryStringInElement(PickerComparisonMode, context, "pickerComparisonMode");
			XMLTools.WriteMandatoryBoolInElement(TriggerNotification, context, "triggerNotification");
			XMLTools.WriteMessageInElement(Mapping, context, "mapping", typeof(MIndexModelFieldMapping));
		}
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
			{	context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride!=null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else  context.JsonTextWriter.WritePropertyName("MIndexModelFieldInfo");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
			{	context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected override  void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(ColumnName, context, "columnName");
			JSONTools.WriteMandatoryBoolInElement(CanBeQueried, context, "canBeQueried");
			JSONTools.WriteMandatoryBoolInElement(Fulltext, context, "fulltext");
			JSONTools.WriteMandatoryBoolInElement(Sortable, context, "sortable");
			JSONTools.WriteMandatoryBoolInElement(Indexed, context, "indexed");
			JSONTools.WriteMandatoryBoolInElement(Unique, context, "unique");
			JSONTools.WriteMandatoryStringInElement(EditMode, context, "editMode");
			JSONTools.WriteMandatoryStringInElement(ComparisonMode, context, "comparisonMode");
			JSONTools.WriteMandatoryStringInElement(PickerComparisonMode, context, "pickerComparisonMode");
			JSONTools.WriteMandatoryBoolInElement(TriggerNotification, context, "triggerNotification");
			JSONTools.WriteMessageInElement(Mapping, context, "mapping", typeof(MIndexModelFieldMapping));
		}
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && !ReadFromJSONElem(context)) context.JsonTextReader.Skip(); // Unknow tag
				context.JsonTextReader.Read();
			}
		}
		protected override  bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{	case "columnName" : ColumnName = JSONTools.ReadMandatoryStringInElement(context); return true;
				case "canBeQueried" : CanBeQueried = JSONTools.ReadMandatoryBoolInElement(context); return true;
				case "fulltext" : Fulltext = JSONTools.ReadMandatoryBoolInElement(context); return true;
				case "sortable" : Sortable = JSONTools.ReadMandatoryBoolInElement(context); return true;
				case "indexed" : Indexed = JSONTools.ReadMandatoryBoolInElement(context); return true;
				case "unique" : Unique = JSONTools.ReadMandatoryBoolInElement(context); return true;
				case "editMode" : EditMode = JSONTools.ReadMandatoryStringInElement(context); return true;
				case "comparisonMode" : ComparisonMode = JSONTools.ReadMandatoryStringInElement(context); return true;
				case "pickerComparisonMode" : PickerComparisonMode = JSONTools.ReadMandatoryStringInElement(context); return true;
				case "triggerNotification" : TriggerNotification = JSONTools.ReadMandatoryBoolInElement(context); return true;
				case "mapping" :
					// Steps from the property name onto the mapping's value before calling
					// ReadCompatibleObject; the scalar cases call their readers while still on the
					// property name.
					context.JsonTextReader.Read();
					Mapping = (MIndexModelFieldMapping)JSONTools.ReadCompatibleObject(context, typeof(MIndexModelFieldMapping));
					return true;
				default : return false;
			}
		}
	}
}
