/*
 * Holds one authority list entry (a code, a state, localized labels and descriptions, and the
 * users and user groups to notify) and converts it to and from XML and JSON. The public
 * ReadFromXML, WriteToXML, WriteToJSON and ReadFromJSON methods handle the enclosing element or
 * object and pass each child to the protected *Elem methods, which a subclass can override to add
 * fields. When the runtime type differs from the declared default type, the writers add an
 * "sdstype" marker. The copy constructor rebuilds Code and State by their runtime type and gives
 * the copy its own lists that hold the same items.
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
	///     This is the data of an authority list entry to get from or fill into the.
	///  Authority List Management Service.
	/// </summary>
	[Serializable]
	public class MAuthorityListEntryData : IMessage
	{
		#region Fields

		/// <summary>
		/// Code and State start as null, and the copy constructor keeps a null value as null.
		/// </summary>
		public MCode Code;
		public MState State;
		/// <summary>
		/// The readers fill these list instances in place rather than assigning new ones, and the
		/// writers loop over them with foreach, so they must not be null.
		/// </summary>
		public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public IList<MCode> UsersToNotify = new List<MCode>();
		public IList<MCode> UsergroupsToNotify = new List<MCode>();

		#endregion

		#region Constructors

		public MAuthorityListEntryData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		///     Create a copy of this message.
		/// </summary>
		/// <param name='toCopy'>
		///     A message to copy.
		/// </param>
		public MAuthorityListEntryData(MAuthorityListEntryData toCopy)
		{
			// Activator builds an object of the source's runtime type, so a subclass of MCode is
			// copied as that subclass; that type needs a constructor that takes one argument
			// matching the source object.
			Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			State = (toCopy.State != null) ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
			// The new list copies only references, so the copy shares its MLocalizedDescription
			// items with the original, but adding or removing items on one list leaves the other
			// unchanged.
			Labels = new List<MLocalizedDescription>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			UsersToNotify = new List<MCode>(toCopy.UsersToNotify);
			UsergroupsToNotify = new List<MCode>(toCopy.UsergroupsToNotify);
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
			// Direct children sit one level below the message element: if the message element is
			// at depth 2, its field elements are at depth 3, and the loop ignores anything nested
			// deeper.
			int integer = context.XmlTextReader.Depth + 1;

			// A self-closing element has no content and no end tag, so reading on would run past
			// it; returning here leaves every field as it was.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();
				// Only element nodes at the child depth are handled; text, whitespace, end tags
				// and the contents of a field all fall through to the depth check.
				if ((context.XmlTextReader.Depth == integer) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// The tag name is pushed so that warnings raised while reading this child are
					// filed under it, and it is popped whether or not the tag was known.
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
					// A depth below the child depth means the reader has reached the message's own
					// end tag, and it stays positioned there for the caller.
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
			// Dispatch goes by element name, so the order of children does not matter; a repeated
			// "code" or "state" overwrites the earlier value, and a repeated list tag passes the
			// same list to the helper again.
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;

				case "state":
					State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
					return true;

				case "labels":
					ListTools<MLocalizedDescription>.ReadListInElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;

				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;

				case "usersToNotify":
					ListTools<MCode>.ReadListInElement(UsersToNotify, context, "userToNotify", typeof(MCode));
					return true;

				case "usergroupsToNotify":
					ListTools<MCode>.ReadListInElement(UsergroupsToNotify, context, "usergroupToNotify", typeof(MCode));
					return true;

			}

			// False makes ReadFromXML log a warning; the unknown element's inner nodes are then
			// passed over by its depth check.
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
				context.XmlTextWriter.WriteStartElement("MAuthorityListEntryData");
			}

			// For example, a subclass instance written with defaultType MAuthorityListEntryData
			// gets sdstype set to the subclass name; with a null defaultType no attribute is
			// written.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();

		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Fields are written in a fixed order, and an empty list still gives an empty wrapper
			// element; each item goes out under its item tag with its declared type, so subclass
			// items carry their own sdstype.
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
			context.XmlTextWriter.WriteStartElement("labels");

			foreach (MLocalizedDescription aux1 in Labels)
			{
				aux1.WriteToXML(context, "label", typeof(MLocalizedDescription));
			}

			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");

			foreach (MLocalizedDescription aux1 in Descriptions)
			{
				aux1.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}

			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("usersToNotify");

			foreach (MCode aux1 in UsersToNotify)
			{
				aux1.WriteToXML(context, "userToNotify", typeof(MCode));
			}

			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("usergroupsToNotify");

			foreach (MCode aux1 in UsergroupsToNotify)
			{
				aux1.WriteToXML(context, "usergroupToNotify", typeof(MCode));
			}

			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// This overload writes a bare object with no property name, the form the list writers here
		/// use for each array item.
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

		/// <summary>
		/// This overload writes a property name first, so it must be called while the writer is
		/// inside an enclosing JSON object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthorityListEntryData");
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
		/// This mirrors the XML layout, with arrays in place of wrapper elements; item tag names
		/// are not written, because array items are bare objects.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();

			foreach (MLocalizedDescription aux1 in Labels)
			{
				aux1.WriteToJSON(context, typeof(MLocalizedDescription));
			}

			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();

			foreach (MLocalizedDescription aux1 in Descriptions)
			{
				aux1.WriteToJSON(context, typeof(MLocalizedDescription));
			}

			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("usersToNotify");
			context.JsonTextWriter.WriteStartArray();

			foreach (MCode aux1 in UsersToNotify)
			{
				aux1.WriteToJSON(context, typeof(MCode));
			}

			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("usergroupsToNotify");
			context.JsonTextWriter.WriteStartArray();

			foreach (MCode aux1 in UsergroupsToNotify)
			{
				aux1.WriteToJSON(context, typeof(MCode));
			}

			context.JsonTextWriter.WriteEndArray();
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// The current token is checked before the first Read, so the loop can start on
			// StartObject or on a property; it stops on EndObject and leaves the reader there.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// Skip on a property name moves past that property's whole value,
						// including a nested object or array, so the Read below lands on the next
						// property or on the EndObject.
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// At this point Value holds the property name, because ReadFromJSON calls this method
			// only on PropertyName tokens.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					// Code and State move from the property name to the value before reading the
					// object, while the list cases hand over the reader still on the property
					// name.
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));

					return true;

				case "state":
					context.JsonTextReader.Read();
					State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));

					return true;

				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;

				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;

				case "usersToNotify":
					ListTools<MCode>.ReadListInJsonElement(UsersToNotify, context, "userToNotify", typeof(MCode));
					return true;

				case "usergroupsToNotify":
					ListTools<MCode>.ReadListInJsonElement(UsergroupsToNotify, context, "usergroupToNotify", typeof(MCode));
					return true;

			}

			return false;
		}

		#endregion
	}
}
