/*
 * Names the source of an index field's value: Type holds one of the four-letter codes below, and
 * CustomName is an extra name that may be absent. It is the root of its hierarchy, with virtual
 * members and no base class to consult. It reads and writes only its own two members, using the
 * same XML and JSON layout as the other messages.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace TorroVan.Messages
{
	[Serializable]
	public class MIndexModelFieldMapping : IMessage 
	{
		/// <summary>
		/// Codes stored in Type; ALL_TYPE repeats all 32 in declaration order.
		/// </summary>
		public static readonly string TYPE_APPLICATION_NAME="APPN";
		public static readonly string TYPE_ATTACHMENT_COUNT="ATTC";
		public static readonly string TYPE_AUTHOR="AUTH";
		public static readonly string TYPE_BODY="BODY";
		public static readonly string TYPE_CARBONE_COPY="CACC";
		public static readonly string TYPE_CATEGORY="CATG";
		public static readonly string TYPE_CHARACTER_COUNT="CHCN";
		public static readonly string TYPE_CHARACTER_COUNT_WITH_SPACE="CHCS";
		public static readonly string TYPE_COMMENTS="COMM";
		public static readonly string TYPE_COMPANY="CMPY";
		public static readonly string TYPE_CONTENT_STATUS="CTST";
		public static readonly string TYPE_CREATION_DATE="CRDT";
		public static readonly string TYPE_EDIT_TIME="EDTM";
		public static readonly string TYPE_KEYWORDS="KWDS";
		public static readonly string TYPE_LAST_AUTHOR="LAUT";
		public static readonly string TYPE_LAST_PRINTED="LPRT";
		public static readonly string TYPE_LAST_SAVED="LTSD";
		public static readonly string TYPE_LINE_COUNT="LNCN";
		public static readonly string TYPE_MANAGER="MNGR";
		public static readonly string TYPE_PAGE_COUNT="PGCN";
		public static readonly string TYPE_PARAGRAPH_COUNT="PFCN";
		public static readonly string TYPE_PRESENTATION_FORMAT="PFRM";
		public static readonly string TYPE_RECIPIENTS="RCPT";
		public static readonly string TYPE_REVISION_NUMBER="RVNB";
		public static readonly string TYPE_SECURITY="SECU";
		public static readonly string TYPE_SLIDE_COUNT="SLCN";
		public static readonly string TYPE_SUBJECT="SUBJ";
		public static readonly string TYPE_TEMPLATE="TMPL";
		public static readonly string TYPE_TITLE="TITL";
		public static readonly string TYPE_TO="DSTN";
		public static readonly string TYPE_WORD_COUNT="WDCN";
		public static readonly string TYPE_CUSTOM="CSTM";
		public static readonly string[] ALL_TYPE= { TYPE_APPLICATION_NAME,TYPE_ATTACHMENT_COUNT,TYPE_AUTHOR,TYPE_BODY,TYPE_CARBONE_COPY,TYPE_CATEGORY,TYPE_CHARACTER_COUNT,TYPE_CHARACTER_COUNT_WITH_SPACE,TYPE_COMMENTS,TYPE_COMPANY,TYPE_CONTENT_STATUS,TYPE_CREATION_DATE,TYPE_EDIT_TIME,TYPE_KEYWORDS,TYPE_LAST_AUTHOR,TYPE_LAST_PRINTED,TYPE_LAST_SAVED,TYPE_LINE_COUNT,TYPE_MANAGER,TYPE_PAGE_COUNT,TYPE_PARAGRAPH_COUNT,TYPE_PRESENTATION_FORMAT,TYPE_RECIPIENTS,TYPE_REVISION_NUMBER,TYPE_SECURITY,TYPE_SLIDE_COUNT,TYPE_SUBJECT,TYPE_TEMPLATE,TYPE_TITLE,TYPE_TO,TYPE_WORD_COUNT,TYPE_CUSTOM };
		public String CustomName;
		/// <summary>
		/// Inside this class, Type in an expression means this field, while in a type position such
		/// as the defaultType parameter it still means System.Type.
		/// </summary>
		public String Type;
		
		
		public MIndexModelFieldMapping() 
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// MIndexModelFieldInfo's copy constructor reaches this through Activator with the mapping
		/// as the only argument, so each subclass needs a public constructor accepting that
		/// argument for the clone to succeed.
		/// </summary>
		public MIndexModelFieldMapping(MIndexModelFieldMapping toCopy) 
		{
			CustomName = toCopy.CustomName;
			Type = toCopy.Type;
		}
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
			
		}
		public virtual void ReadFromXML(DeserializationContext context) {
			int currentDepth=context.XmlTextReader.Depth+1;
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
		/// Returning false makes ReadFromXML log an unknown-tag warning; a subclass extends the set
		/// of names by calling this first.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch (context.XmlTextReader.Name) {
				// customName uses the optional reader and writer, and type the mandatory ones, on
				// both the XML and JSON sides.
				case "customName" : CustomName = XMLTools.ReadOptionalStringInElement(context); return true;
				case "type" : Type = XMLTools.ReadMandatoryStringInElement(context); return true;
				default : return false;
			}
		}
		
		/// <summary>
		/// sdstype is written only when defaultType is non-null and differs from the runtime type,
		/// using the short type name: a subclass written where MIndexModelFieldMapping is declared
		/// gets the marker, while an exact match or a null defaultType does not.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MIndexModelFieldMapping");
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteOptionalStringInElement(CustomName, context, "customName");
			XMLTools.WriteMandatoryStringInElement(Type, context, "type");
		}
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
			{	context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/// <summary>
		/// Writes a property name before the object, so the writer must already be inside an
		/// enclosing JSON object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride!=null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else  context.JsonTextWriter.WritePropertyName("MIndexModelFieldMapping");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
			{	context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteOptionalStringInElement(CustomName, context, "customName");
			JSONTools.WriteMandatoryStringInElement(Type, context, "type");
		}
		/// <summary>
		/// Loops until this object's EndObject and leaves the reader on it; a leading StartObject
		/// is not a PropertyName and is simply stepped over. Each handler must stop on the last
		/// token of its value, so that the Read at the bottom lands on the next property name.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// For an unknown name, Skip on a PropertyName token passes over its whole value,
				// nested objects included, and stops on that value's last token.
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && !ReadFromJSONElem(context)) context.JsonTextReader.Skip(); // Unknow tag
				context.JsonTextReader.Read();
			}
		}
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value holds the property's name.
			switch (context.JsonTextReader.Value.ToString())
			{	case "customName" : CustomName = JSONTools.ReadOptionalStringInElement(context); return true;
				case "type" : Type = JSONTools.ReadMandatoryStringInElement(context); return true;
				default : return false;
			}
		}
	}
}
