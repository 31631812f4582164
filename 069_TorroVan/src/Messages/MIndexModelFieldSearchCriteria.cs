/*
 * Holds the filters for searching index model fields: an IndexModel code, substrings to look for
 * in code, label and description, a model category and a three-state FilterMultiple. It extends
 * MSearchCriteria and uses the same write and read layout, with the base class handling its
 * members before these. Each string and the flag go through the optional helpers, while IndexModel
 * goes through the message helpers.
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
	public class MIndexModelFieldSearchCriteria : MSearchCriteria 
	{
		public MCode IndexModel;
		public String CodeContaining;
		public String LabelContaining;
		public String DescriptionContaining;
		public String ModelCategory;
		/// <summary>
		/// Nullable, so an unset criterion (null) is a separate state from false.
		/// </summary>
		public Nullable<bool> FilterMultiple;
		
		
		/// <summary>
		/// InitializeSpecificFields has an empty body, so every criterion starts out null,
		/// FilterMultiple included.
		/// </summary>
		public MIndexModelFieldSearchCriteria() 
		{
			InitializeSpecificFields();
		}
		public MIndexModelFieldSearchCriteria(MIndexModelFieldSearchCriteria toCopy): base(toCopy) 
		{
			// Clones IndexModel through its runtime type's one-argument constructor, so an MCode
			// subclass stays that subclass; the strings and the nullable bool are assigned
			// directly.
			IndexModel = (toCopy.IndexModel == null ? null : (MCode)Activator.CreateInstance(toCopy.IndexModel.GetType(), new Object[1] { toCopy.IndexModel }));
			CodeContaining = toCopy.CodeContaining;
			LabelContaining = toCopy.LabelContaining;
			DescriptionContaining = toCopy.DescriptionContaining;
			ModelCategory = toCopy.ModelCategory;
			FilterMultiple = toCopy.FilterMultiple;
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
		/// For a nested child such as indexModel, its inner nodes lie deeper than currentDepth and
		/// match neither branch, so the loop passes over any of them the handler leaves unread and
		/// carries on at the next sibling.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context) {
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
		protected override  bool ReadFromXMLElem(DeserializationContext context) {
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name) {
				// Uses typeof(MCode), the same declared type that WriteToXMLElem passes, so the
				// writer and the reader agree on when sdstype applies.
				case "indexModel" : IndexModel = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				case "codeContaining" : CodeContaining = XMLTools.ReadOptionalStringInElement(context); return true;
				case "labelContaining" : LabelContaining = XMLTools.ReadOptionalStringInElement(context); return true;
				case "descriptionContaining" : DescriptionContaining = XMLTools.ReadOptionalStringInElement(context); return true;
				case "modelCategory" : ModelCategory = XMLTools.ReadOptionalStringInElement(context); return true;
				case "filterMultiple" : FilterMultiple = XMLTools.ReadOptionalBoolInElement(context); return true;
				default : return false;
			}
		}
		
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MIndexModelFieldSearchCriteria");
			if ((defaultType!=null)&&(!defaultType.Equals(GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// The inherited criteria come first, then these six in a fixed order; reading matches them
		/// by name.
		/// </summary>
		protected override  void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
			XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
			XMLTools.WriteOptionalStringInElement(ModelCategory, context, "modelCategory");
			XMLTools.WriteOptionalBoolInElement(FilterMultiple, context, "filterMultiple");
		}
		/// <summary>
		/// Writes a bare object with no property name in front, for callers that have already
		/// written the name or need none.
		/// </summary>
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
			else  context.JsonTextWriter.WritePropertyName("MIndexModelFieldSearchCriteria");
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
			JSONTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
			JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
			JSONTools.WriteOptionalStringInElement(ModelCategory, context, "modelCategory");
			JSONTools.WriteOptionalBoolInElement(FilterMultiple, context, "filterMultiple");
		}
		/// <summary>
		/// Returns with the reader on this object's EndObject, so the caller's next Read moves past
		/// the whole criteria object.
		/// </summary>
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
			{	case "indexModel" :
					context.JsonTextReader.Read();
					IndexModel = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "codeContaining" : CodeContaining = JSONTools.ReadOptionalStringInElement(context); return true;
				case "labelContaining" : LabelContaining = JSONTools.ReadOptionalStringInElement(context); return true;
				case "descriptionContaining" : DescriptionContaining = JSONTools.ReadOptionalStringInElement(context); return true;
				case "modelCategory" : ModelCategory = JSONTools.ReadOptionalStringInElement(context); return true;
				// The optional bool reader fills a Nullable, so FilterMultiple can come back null
				// as well as true or false.
				case "filterMultiple" : FilterMultiple = JSONTools.ReadOptionalBoolInElement(context); return true;
				default : return false;
			}
		}
	}
}
