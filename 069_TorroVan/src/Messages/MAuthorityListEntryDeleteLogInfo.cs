/*
 * Records a deleted authority list entry as its code string and its localized labels, and reads
 * and writes that record as XML or JSON. The public read and write methods handle the enclosing
 * element or object and pass each field to the protected *Elem methods. The code goes through the
 * helpers for mandatory strings, and the labels are written as a wrapper element or an array of
 * items. An "sdstype" marker is written only when the runtime type differs from a given default
 * type.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	///     Information about deleted authority list entries.
	/// </summary>
	[Serializable]
	public class MAuthorityListEntryDeleteLogInfo : IMessage
	{
		#region Fields

		public string Code;
		public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();

		#endregion

		#region Constructors

		public MAuthorityListEntryDeleteLogInfo()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		///     Create a copy of this message.
		/// </summary>
		/// <param name='toCopy'>
		///     A message to copy.
		/// </param>
		public MAuthorityListEntryDeleteLogInfo(MAuthorityListEntryDeleteLogInfo toCopy)
		{
			// Code is a string, and strings are immutable, so sharing the reference is enough.
			Code = toCopy.Code;
			// The new list has its own membership but holds the same label objects as the source.
			Labels = new List<MLocalizedDescription>(toCopy.Labels);
		}
		#endregion

		#region Virtual Methods

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Only elements exactly one level below the message element are treated as fields.
			int integer = context.XmlTextReader.Depth + 1;

			// An empty element such as a self-closing tag has no children to read, so the fields
			// keep their values.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == integer) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						/* unknown tag read */
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}

					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < integer)
					{
						// The reader has reached the message's end tag, and it is left there for
						// the caller.
						break;
						/* end of element containing message */
					}
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "code":
					// The code uses the mandatory-string helpers for reading and writing, unlike
					// the optional object fields in the entry data message.
					Code = XMLTools.ReadMandatoryStringInElement(context);
					return true;

				case "labels":
					ListTools<MLocalizedDescription>.ReadListInElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;

			}

			// An unknown tag makes the caller log a warning, and its contents are stepped over by
			// the caller's depth check.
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
				context.XmlTextWriter.WriteStartElement("MAuthorityListEntryDeleteLogInfo");
			}

			// The type name is recorded only when a default type is given and differs from the
			// runtime type.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();

		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Code is written before the labels wrapper; an empty label list still writes an empty
			// "labels" element.
			XMLTools.WriteMandatoryStringInElement(Code, context, "code");
			context.XmlTextWriter.WriteStartElement("labels");

			foreach (MLocalizedDescription aux1 in Labels)
			{
				aux1.WriteToXML(context, "label", typeof(MLocalizedDescription));
			}

			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// This overload writes a bare object for use as an array item; the next one writes it as a
		/// named property.
		/// </summary>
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
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthorityListEntryDeleteLogInfo");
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
			JSONTools.WriteMandatoryStringInElement(Code, context, "code");
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();

			foreach (MLocalizedDescription aux1 in Labels)
			{
				aux1.WriteToJSON(context, typeof(MLocalizedDescription));
			}

			context.JsonTextWriter.WriteEndArray();
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// The loop ends on the object's EndObject token, and the reader is left positioned
			// there.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// An unknown property's value is skipped whole, so nested content is never
						// mistaken for fields of this message.
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value is the property name here; the "code" case calls the string helper without
			// first advancing the reader itself.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					Code = JSONTools.ReadMandatoryStringInElement(context);
					return true;

				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;

			}

			return false;
		}

		#endregion
	}
}
