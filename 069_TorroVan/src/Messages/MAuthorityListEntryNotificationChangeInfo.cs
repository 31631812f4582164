/*
 * Reports changes to the notifications of authority list entries as two lists of notification log
 * records, one for created and one for deleted notifications, and reads and writes them as XML or
 * JSON. The public read and write methods handle the enclosing element or object and pass the two
 * lists to the protected *Elem methods, which subclasses can extend. Each record is written under
 * its own item tag with its declared type, so a subclass record carries an "sdstype" marker. The
 * XML wrapper and item tag names are fixed pairs that readers and writers must keep matched.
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
	///     Contains information about changes made to the notifications of authority list entries.
	/// </summary>
	[Serializable]
	public class MAuthorityListEntryNotificationChangeInfo : IMessage
	{
		#region Fields

		public IList<MAuthorityListEntryNotificationLogInfo> CreatedNotifications = new List<MAuthorityListEntryNotificationLogInfo>();
		/// <summary>
		/// This singular field name is also used as both the XML wrapper and item tag and as the
		/// JSON property name, so renaming it in the output changes the wire format.
		/// </summary>
		public IList<MAuthorityListEntryNotificationLogInfo> DeletedNotification = new List<MAuthorityListEntryNotificationLogInfo>();

		#endregion

		#region Constructors

		public MAuthorityListEntryNotificationChangeInfo()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		///     Create a copy of this message.
		/// </summary>
		/// <param name='toCopy'>
		///     A message to copy.
		/// </param>
		public MAuthorityListEntryNotificationChangeInfo(MAuthorityListEntryNotificationChangeInfo toCopy)
		{
			// Only the list membership is copied; both messages share the same notification log
			// records.
			CreatedNotifications = new List<MAuthorityListEntryNotificationLogInfo>(toCopy.CreatedNotifications);
			DeletedNotification = new List<MAuthorityListEntryNotificationLogInfo>(toCopy.DeletedNotification);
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
			// Wrapper elements are matched only at exactly this depth; their items sit one level
			// deeper.
			int integer = context.XmlTextReader.Depth + 1;

			// A self-closing message element carries no lists, so both lists keep their current
			// contents.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();
				// The depth test matters here because the "deletedNotification" wrapper and its
				// items use the same tag name: items sit one level deeper, so they never come back
				// here as if they were the wrapper.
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
				case "createdNotifications":
					// The items are read under "createNotification", which differs from the
					// "createdNotifications" wrapper; this must match the tag used by
					// WriteToXMLElem, or the items will not be read back.
					ListTools<MAuthorityListEntryNotificationLogInfo>.ReadListInElement(CreatedNotifications, context, "createNotification", typeof(MAuthorityListEntryNotificationLogInfo));
					return true;

				case "deletedNotification":
					ListTools<MAuthorityListEntryNotificationLogInfo>.ReadListInElement(DeletedNotification, context, "deletedNotification", typeof(MAuthorityListEntryNotificationLogInfo));
					return true;

			}

			// False makes ReadFromXML log an unknown-tag warning under the pushed tag name.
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
				context.XmlTextWriter.WriteStartElement("MAuthorityListEntryNotificationChangeInfo");
			}

			// Here defaultType is the declared type; a null value or a match with the runtime type
			// writes no sdstype attribute.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();

		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Both wrappers are always written, even when empty, created before deleted; the
			// reader accepts them in either order.
			context.XmlTextWriter.WriteStartElement("createdNotifications");

			foreach (MAuthorityListEntryNotificationLogInfo aux1 in CreatedNotifications)
			{
				aux1.WriteToXML(context, "createNotification", typeof(MAuthorityListEntryNotificationLogInfo));
			}

			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("deletedNotification");

			foreach (MAuthorityListEntryNotificationLogInfo aux1 in DeletedNotification)
			{
				aux1.WriteToXML(context, "deletedNotification", typeof(MAuthorityListEntryNotificationLogInfo));
			}

			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// This overload writes a bare object, used when the message is an array item; the next one
		/// writes it under a property name inside an enclosing object.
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
				context.JsonTextWriter.WritePropertyName("MAuthorityListEntryNotificationChangeInfo");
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

		/// <summary>
		/// Both arrays are always written, even when empty; JSON items carry no item tag, so
		/// "createNotification" appears only in the XML form.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			context.JsonTextWriter.WritePropertyName("createdNotifications");
			context.JsonTextWriter.WriteStartArray();

			foreach (MAuthorityListEntryNotificationLogInfo aux1 in CreatedNotifications)
			{
				aux1.WriteToJSON(context, typeof(MAuthorityListEntryNotificationLogInfo));
			}

			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("deletedNotification");
			context.JsonTextWriter.WriteStartArray();

			foreach (MAuthorityListEntryNotificationLogInfo aux1 in DeletedNotification)
			{
				aux1.WriteToJSON(context, typeof(MAuthorityListEntryNotificationLogInfo));
			}

			context.JsonTextWriter.WriteEndArray();
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Only property-name tokens are dispatched; other tokens are passed over by the
				// Read at the end of the loop.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// Skip moves past an unknown property's whole value, so the following Read
						// lands on the next property or on EndObject.
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Each list property is handed to the list helper while the reader is still on the
			// property-name token.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "createdNotifications":
					ListTools<MAuthorityListEntryNotificationLogInfo>.ReadListInJsonElement(CreatedNotifications, context, "createNotification", typeof(MAuthorityListEntryNotificationLogInfo));
					return true;

				case "deletedNotification":
					ListTools<MAuthorityListEntryNotificationLogInfo>.ReadListInJsonElement(DeletedNotification, context, "deletedNotification", typeof(MAuthorityListEntryNotificationLogInfo));
					return true;

			}

			return false;
		}

		#endregion
	}
}
