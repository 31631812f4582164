/*
 * Holds a full-text search request as six string lists: words and expressions that are required,
 * excluded or optional. The class copies itself list by list and converts to and from XML and JSON
 * through paired outer and Elem methods. The outer writer opens the element or object and adds an
 * sdstype marker when the runtime type differs from the expected one. The Elem methods handle the
 * six list fields. The readers walk the current element's children or the current object's
 * properties and dispatch each name to ReadFromXMLElem or ReadFromJSONElem, which are virtual so a
 * subclass can claim further names.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
	[ Serializable ]
	public class MFullTextQuery : IMessage
	{
		/// <summary>
		/// Each list is initialized inline, so a newly built query holds six empty lists rather
		/// than null; the foreach loops in both writers would throw on a null list.
		/// </summary>
		public IList<string> RequiredWords = new List<string>();

		public IList<string> ExcludedWords = new List<string>();

		public IList<string> OptionalWords = new List<string>();

		public IList<string> RequiredExpressions = new List<string>();

		public IList<string> ExcludedExpressions = new List<string>();

		public IList<string> OptionalExpressions = new List<string>();

		// Constructors
		public MFullTextQuery()
			{
			InitializeSpecificFields();
			}

		public MFullTextQuery(MFullTextQuery toCopy)
			{
			// Each list is copied into a new List, so adding to or removing from the copy's lists
			// leaves toCopy unchanged while the strings themselves are shared. A null list in
			// toCopy makes the List constructor throw ArgumentNullException.
			RequiredWords = new List<string>(toCopy.RequiredWords);
			ExcludedWords = new List<string>(toCopy.ExcludedWords);
			OptionalWords = new List<string>(toCopy.OptionalWords);
			RequiredExpressions = new List<string>(toCopy.RequiredExpressions);
			ExcludedExpressions = new List<string>(toCopy.ExcludedExpressions);
			OptionalExpressions = new List<string>(toCopy.OptionalExpressions);
			}

		public virtual void Initialize()
			{
			InitializeSpecificFields();
			}

		private void InitializeSpecificFields()
			{
			}


		// XML Serialization


		public virtual void ReadFromXML(DeserializationContext context)
			{
			// The reader is on this element's start tag, so direct children sit one level deeper;
			// reaching a shallower depth means this element's end tag has been read.
			int iMyDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, so the loop would otherwise
			// run on into the parent's nodes.
			if(context.XmlTextReader.IsEmptyElement) {return;}
			while (true)
				{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == iMyDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unknown child tag only adds a warning. The loop then reads through that
					// tag's content, which lies deeper than iMyDepth, and through its end tag,
					// which is not an Element node, so both are ignored.
					if (!ReadFromXMLElem(context))
						{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}
					context.ErrorBag.PopContext();
					}
				else if (context.XmlTextReader.Depth < iMyDepth) { break; }
				}
			}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
			{
			switch (context.XmlTextReader.Name)
				{
					case "requiredWords":
						// The field's existing list is handed to the helper along with the
						// singular item tag. These item tags must stay in step with the ones
						// WriteToXMLElem writes for each entry.
						XMLTools.ReadStringListInElement(RequiredWords, context, "requiredWord");
						return true;
					case "excludedWords":
						XMLTools.ReadStringListInElement(ExcludedWords, context, "excludedWord");
						return true;
					case "optionalWords":
						XMLTools.ReadStringListInElement(OptionalWords, context, "optionalWord");
						return true;
					case "requiredExpressions":
						XMLTools.ReadStringListInElement(RequiredExpressions, context, "requiredExpression");
						return true;
					case "excludedExpressions":
						XMLTools.ReadStringListInElement(ExcludedExpressions, context, "excludedExpression");
						return true;
					case "optionalExpressions":
						XMLTools.ReadStringListInElement(OptionalExpressions, context, "optionalExpression");
						return true;
					default:
						break;
				}
			return false;
			}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
			{
			if (rootTagOverride != null)
				{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
				}
			else
				{
				context.XmlTextWriter.WriteStartElement("MFullTextQuery");
				}
			// The sdstype attribute appears only when defaultType is given and differs from the
			// runtime type, and it carries the simple class name so a reader expecting defaultType
			// can tell which class was written.
			if (defaultType != null && !defaultType.Equals(GetType()))
				{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
			}


		protected virtual void WriteToXMLElem(SerializationContext context)
			{
			// All six wrapper elements are always written, even for an empty list; an empty
			// RequiredWords still yields an empty requiredWords element. Each entry becomes its
			// own child element, in list order.
			context.XmlTextWriter.WriteStartElement("requiredWords");
			foreach (string vRequiredWord0 in RequiredWords)
				{
			XMLTools.WriteMandatoryStringInElement(vRequiredWord0, context, "requiredWord");
				}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("excludedWords");
			foreach (string vExcludedWord1 in ExcludedWords)
				{
			XMLTools.WriteMandatoryStringInElement(vExcludedWord1, context, "excludedWord");
				}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("optionalWords");
			foreach (string vOptionalWord2 in OptionalWords)
				{
			XMLTools.WriteMandatoryStringInElement(vOptionalWord2, context, "optionalWord");
				}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("requiredExpressions");
			foreach (string vRequiredExpression3 in RequiredExpressions)
				{
			XMLTools.WriteMandatoryStringInElement(vRequiredExpression3, context, "requiredExpression");
				}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("excludedExpressions");
			foreach (string vExcludedExpression4 in ExcludedExpressions)
				{
			XMLTools.WriteMandatoryStringInElement(vExcludedExpression4, context, "excludedExpression");
				}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("optionalExpressions");
			foreach (string vOptionalExpression5 in OptionalExpressions)
				{
			XMLTools.WriteMandatoryStringInElement(vOptionalExpression5, context, "optionalExpression");
				}
			context.XmlTextWriter.WriteEndElement();
			}



		//JSON Serialisation

		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
			{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
				{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
				}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
			}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
			{
			// This overload writes a property name before the object, so it needs the writer to be
			// inside an open JSON object; the overload without rootTagOverride writes a bare
			// object for array entries or top-level values.
			if (rootTagOverride != null)
				{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
				}
			else
				{
				context.JsonTextWriter.WritePropertyName("MFullTextQuery");
				}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
				{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
				}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
			}

		protected virtual void WriteToJSONElem(SerializationContext context)
			{
			// Each list becomes a property whose value is a JSON array, written even when the list
			// is empty.
			context.JsonTextWriter.WritePropertyName("requiredWords");
			context.JsonTextWriter.WriteStartArray();
			foreach (string vRequiredWord0 in RequiredWords)
				{
					// Null entries are left out of the array, so a list holding "a", null, "b" is
					// written as ["a","b"].
					if (vRequiredWord0 != null) {context.JsonTextWriter.WriteValue(vRequiredWord0);}
				}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("excludedWords");
			context.JsonTextWriter.WriteStartArray();
			foreach (string vExcludedWord1 in ExcludedWords)
				{
					if (vExcludedWord1 != null) {context.JsonTextWriter.WriteValue(vExcludedWord1);}
				}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("optionalWords");
			context.JsonTextWriter.WriteStartArray();
			foreach (string vOptionalWord2 in OptionalWords)
				{
					if (vOptionalWord2 != null) {context.JsonTextWriter.WriteValue(vOptionalWord2);}
				}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("requiredExpressions");
			context.JsonTextWriter.WriteStartArray();
			foreach (string vRequiredExpression3 in RequiredExpressions)
				{
					if (vRequiredExpression3 != null) {context.JsonTextWriter.WriteValue(vRequiredExpression3);}
				}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("excludedExpressions");
			context.JsonTextWriter.WriteStartArray();
			foreach (string vExcludedExpression4 in ExcludedExpressions)
				{
					if (vExcludedExpression4 != null) {context.JsonTextWriter.WriteValue(vExcludedExpression4);}
				}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("optionalExpressions");
			context.JsonTextWriter.WriteStartArray();
			foreach (string vOptionalExpression5 in OptionalExpressions)
				{
					if (vOptionalExpression5 != null) {context.JsonTextWriter.WriteValue(vOptionalExpression5);}
				}
			context.JsonTextWriter.WriteEndArray();
			}

		public virtual void ReadFromJSON(DeserializationContext context)
			{
			// Stops at an EndObject token. Properties this class does not recognise are skipped
			// with their whole value, so a nested object inside them cannot be taken for this
			// object's end.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
				{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					{
					// Skip on a property name moves past that property's entire value, leaving the
					// reader on the value's last token before the Read below advances it.
					if(!ReadFromJSONElem(context)) {context.JsonTextReader.Skip();}
					}
				context.JsonTextReader.Read();
				}
			}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
			{
			// Value holds the property name here because ReadFromJSON calls this method only when
			// the reader is on a PropertyName token.
			switch (context.JsonTextReader.Value.ToString())
				{
					case "requiredWords":
						// The singular item name is passed as in the XML reader, so both formats
						// name list entries the same way.
						JSONTools.ReadStringListInElement(RequiredWords, context, "requiredWord");
						return true;
					case "excludedWords":
						JSONTools.ReadStringListInElement(ExcludedWords, context, "excludedWord");
						return true;
					case "optionalWords":
						JSONTools.ReadStringListInElement(OptionalWords, context, "optionalWord");
						return true;
					case "requiredExpressions":
						JSONTools.ReadStringListInElement(RequiredExpressions, context, "requiredExpression");
						return true;
					case "excludedExpressions":
						JSONTools.ReadStringListInElement(ExcludedExpressions, context, "excludedExpression");
						return true;
					case "optionalExpressions":
						JSONTools.ReadStringListInElement(OptionalExpressions, context, "optionalExpression");
						return true;
					default:
						break;
				}
			return false;
			}

		}
}
