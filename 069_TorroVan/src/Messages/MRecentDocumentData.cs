using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Entry for one recently opened document: when it was last accessed, which object it is, and
	/// which user opened it.
	/// </summary>
	[Serializable]
	public class MRecentDocumentData : IMessage
	{
		public DateTime LastAccess;

		public MCode Object;

		public MCode User;

		/// <summary>
		/// Constructor
		/// </summary>
		public MRecentDocumentData() : base() 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Object to copy</param>
		public MRecentDocumentData(MRecentDocumentData toCopy) 
		{
			this.LastAccess = toCopy.LastAccess;
			// Codes are duplicated through the copy constructor of their runtime type, so the copy
			// keeps subclasses and shares no code instance with the original; LastAccess is a
			// value type and is copied as is.
			this.Object = toCopy.Object != null ? (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
            this.User = toCopy.User != null ? (MCode)Activator.CreateInstance(toCopy.User.GetType(), toCopy.User) : null;
		}

		/// <summary>
		/// Field default value setting
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// XML deserialization
		/// </summary>
		/// <param name="context">XML deserialization context</param>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Fields are the direct children of the current element, one level deeper than the
			// reader is now.
			int idx_element = context.XmlTextReader.Depth + 1;

			// If the current element is Empty, just goes to the next element
			if (context.XmlTextReader.IsEmptyElement)
			{
				// An empty element carries no fields, so all fields keep their current values.
				return;
			}

			while (true)
			{
				// The reader advances one node at a time; text, end tags and deeper nodes are
				// passed over until a direct child element or the parent's end is reached.
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == idx_element && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed for the duration of the field read so messages in the
					// error bag point at the right element.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
                    {
                        // An unknown tag only adds a warning and reading goes on, so unexpected
                        // elements do not make the whole message fail.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < idx_element)
				{
					// A depth below the children means the enclosing end tag was reached.
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				// Reading field LastAccess
				case "lastAccess":
				{
					// LastAccess is a non-nullable value and is read with the mandatory reader,
					// unlike the two codes, which may come back null.
					LastAccess = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				}
				
				// Reading field Object
				case "object":
				{
					Object = (MCode)XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
				
				// Reading field User
				case "user":
				{
					User = (MCode)XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MRecentDocumentData");
			}

			// The sdstype attribute is added only when the declared type differs from the actual
			// type, so it is present only for derived types.
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Writing field LastAccess
			XMLTools.WriteMandatoryDateTimeInElement(LastAccess, context, "lastAccess");

			// Writing field Object
			XMLTools.WriteMessageInElement(Object, context, "object", typeof(MCode));

			// Writing field User
			XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MRecentDocumentData");
			}
			
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			// Writing field LastAccess
			JSONTools.WriteMandatoryDateTimeInElement(LastAccess, context, "lastAccess");

			// Writing field Object
			JSONTools.WriteMessageInElement(Object, context, "object", typeof(MCode));

			// Writing field User
			JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
		}

		/// <summary>
		/// JSON deserialization
		/// </summary>
		/// <param name="context">JSON deserialization context</param>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// The loop runs until this object's closing brace; only property-name tokens are
			// handed to the field reader.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					// Skip moves past the value of an unknown property, including any nested
					// structure, before the next Read.
					context.JsonTextReader.Skip();
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				// Reading field LastAccess
				case "lastAccess":
				{
					// No Read is done here, unlike the object cases, so the date helper is
					// expected to move onto the value itself.
					LastAccess = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				}
				// Reading field Object
				case "object":
				{
					// The reader moves from the property name to the value so the object reader
					// starts on the value's first token.
					context.JsonTextReader.Read();
					Object = (MCode)JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
				// Reading field User
				case "user":
				{
					context.JsonTextReader.Read();
					User = (MCode)JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
				}
			}

			return false;
		}
	}
}
