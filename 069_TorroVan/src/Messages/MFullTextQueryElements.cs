/*
 * Holds four optional strings, ContainingAllWords, ContainingExactExpression,
 * ContainingAtLeastOneWord and NotContainingAnyWord, each carried under its own tag in both XML
 * and JSON. The class copies itself field by field and serializes through outer methods that open
 * the element or object and optionally add an sdstype marker. Virtual Elem methods then write or
 * claim the four tags. The readers walk the children of the current element or the properties of
 * the current object and hand each name to the matching Elem reader; unknown names produce an XML
 * warning or a JSON skip.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
	[ Serializable ]
	public class MFullTextQueryElements : IMessage
	{
		public string ContainingAllWords;
		public string ContainingExactExpression;
		public string ContainingAtLeastOneWord;
		public string NotContainingAnyWord;

		// Constructors
		public MFullTextQueryElements()
			{
			InitializeSpecificFields();
			}

		/// <summary>
		/// All four fields are strings, so copying the references gives an independent copy.
		/// </summary>
		public MFullTextQueryElements(MFullTextQueryElements toCopy)
			{
			ContainingAllWords = toCopy.ContainingAllWords;
			ContainingExactExpression = toCopy.ContainingExactExpression;
			ContainingAtLeastOneWord = toCopy.ContainingAtLeastOneWord;
			NotContainingAnyWord = toCopy.NotContainingAnyWord;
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
			// Children of this element sit one level below the start tag the reader is on; a
			// shallower node marks the end of this element.
			int iMyDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, so the reader must not
			// advance past it here.
			if(context.XmlTextReader.IsEmptyElement) {return;}
			while (true)
				{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == iMyDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unknown tag adds a warning under its own name; its inner content lies
					// deeper than iMyDepth and is ignored as the loop reads on.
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
			// No base class is consulted here. A derived class can override this method and try it
			// first, the pattern MFullTextPostgresConfiguration follows with its own base.
			switch (context.XmlTextReader.Name)
				{
					case "containingAllWords":
						ContainingAllWords = XMLTools.ReadOptionalStringInElement(context);
						return true;
					case "containingExactExpression":
						ContainingExactExpression = XMLTools.ReadOptionalStringInElement(context);
						return true;
					case "containingAtLeastOneWord":
						ContainingAtLeastOneWord = XMLTools.ReadOptionalStringInElement(context);
						return true;
					case "notContainingAnyWord":
						NotContainingAnyWord = XMLTools.ReadOptionalStringInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MFullTextQueryElements");
				}
			// Marks the runtime type with sdstype only when the caller expects another type, so a
			// reader that knows only defaultType can tell which class was written.
			if (defaultType != null && !defaultType.Equals(GetType()))
				{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
			}


		protected virtual void WriteToXMLElem(SerializationContext context)
			{
			// The fixed order of these four tags is not required by ReadFromXMLElem, which matches
			// children by tag name in any order.
			XMLTools.WriteOptionalStringInElement(ContainingAllWords, context, "containingAllWords");
			XMLTools.WriteOptionalStringInElement(ContainingExactExpression, context, "containingExactExpression");
			XMLTools.WriteOptionalStringInElement(ContainingAtLeastOneWord, context, "containingAtLeastOneWord");
			XMLTools.WriteOptionalStringInElement(NotContainingAnyWord, context, "notContainingAnyWord");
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
			// Writing the property name first means this overload must run while the writer is
			// inside an open JSON object.
			if (rootTagOverride != null)
				{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
				}
			else
				{
				context.JsonTextWriter.WritePropertyName("MFullTextQueryElements");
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
			JSONTools.WriteOptionalStringInElement(ContainingAllWords, context, "containingAllWords");
			JSONTools.WriteOptionalStringInElement(ContainingExactExpression, context, "containingExactExpression");
			JSONTools.WriteOptionalStringInElement(ContainingAtLeastOneWord, context, "containingAtLeastOneWord");
			JSONTools.WriteOptionalStringInElement(NotContainingAnyWord, context, "notContainingAnyWord");
			}

		public virtual void ReadFromJSON(DeserializationContext context)
			{
			// Loops until an EndObject token; unknown properties are skipped whole so nested
			// values inside them do not end the loop early.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
				{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					{
					if(!ReadFromJSONElem(context)) {context.JsonTextReader.Skip();}
					}
				context.JsonTextReader.Read();
				}
			}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
			{
			// Value holds the property name because ReadFromJSON calls this only on a PropertyName
			// token.
			switch (context.JsonTextReader.Value.ToString())
				{
					case "containingAllWords":
						ContainingAllWords = JSONTools.ReadOptionalStringInElement(context);
						return true;
					case "containingExactExpression":
						ContainingExactExpression = JSONTools.ReadOptionalStringInElement(context);
						return true;
					case "containingAtLeastOneWord":
						ContainingAtLeastOneWord = JSONTools.ReadOptionalStringInElement(context);
						return true;
					case "notContainingAnyWord":
						NotContainingAnyWord = JSONTools.ReadOptionalStringInElement(context);
						return true;
					default:
						break;
				}
			return false;
			}

		}
}
