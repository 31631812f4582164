/*
 * Carries the logged data of a newly created thesaurus concept and converts it to and from XML and
 * JSON. It uses the same read loops, dispatch by name and wrapper writing as MThesaurusConcept.
 * Here the code is a plain mandatory string, there is no note, links form a list, and notification
 * changes are one nested object rather than a list. The readers accept fields in any order. The
 * writers emit code, labels, descriptions, synonyms, micro-thesaurus, type, state, links and
 * notifications, in that order.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/**
	 * Information for the creation of a MThesaurusConcept to log
	 */
	[Serializable]
	public class MThesaurusConceptCreateLogInfo: IMessage
	{
		/// <summary>
		/// Same three State values as the concept class. No method here checks State against them.
		/// </summary>
		public static readonly string STATE_ACTIVE = "A";
		public static readonly string STATE_INACTIVE = "I";
		public static readonly string STATE_CANDIDATE = "C";
		public static readonly string[] ALL_STATE = {STATE_ACTIVE, STATE_INACTIVE, STATE_CANDIDATE};

		/// <summary>
		/// Code is a plain string here, read and written as a mandatory string, not as an MCode
		/// message.
		/// </summary>
		public string Code;
		/// <summary>
		/// The list fields start empty and are looped over directly by the writers, so setting one
		/// to null makes writing throw NullReferenceException.
		/// </summary>
		public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public IList<MThesaurusSynonym> Synonyms = new List<MThesaurusSynonym>();
		public MCode MicroThesaurus;
		public MCode Type;
		public string State;
		public IList<MThesaurusLinkLogInfo> Links = new List<MThesaurusLinkLogInfo>();
		/// <summary>
		/// Notifications is a single nested object, not a list. It may be null, and the copy
		/// constructor keeps null as null.
		/// </summary>
		public MThesaurusConceptNotificationChangeLogInfo Notifications;

		public MThesaurusConceptCreateLogInfo()
		{
			InitializeSpecificFields();
		}

		/**
		 * Copy-Constructor
		 */
		public MThesaurusConceptCreateLogInfo(MThesaurusConceptCreateLogInfo toCopy)
		{
			Code = toCopy.Code;
			// A new List is made from each source list, but the elements are shared. Editing an
			// element changes both copies, while adding or removing items does not.
			Labels = new List<MLocalizedDescription>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			Synonyms = new List<MThesaurusSynonym>(toCopy.Synonyms);
			// MCode and notification objects are rebuilt through Activator from their runtime
			// type, with the source as the only argument. This keeps subclasses, but requires a
			// public constructor of that type accepting the source, or CreateInstance throws
			// MissingMethodException.
			MicroThesaurus = (toCopy.MicroThesaurus != null) ? (MCode)Activator.CreateInstance(toCopy.MicroThesaurus.GetType(), toCopy.MicroThesaurus) : null;
			Type = (toCopy.Type != null) ? (MCode)Activator.CreateInstance(toCopy.Type.GetType(), toCopy.Type) : null;
			State = toCopy.State;
			Links = new List<MThesaurusLinkLogInfo>(toCopy.Links);
			Notifications = (toCopy.Notifications != null) ? (MThesaurusConceptNotificationChangeLogInfo)Activator.CreateInstance(toCopy.Notifications.GetType(), toCopy.Notifications) : null;
		}


		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		#region XML Serialization

		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Fields are expected one level below the current element. The loop ends when a node
			// shallower than that appears, which is the parent's closing tag.
			int currentDepth = context.XmlTextReader.Depth + 1;

			// A self-closed element has no end tag to stop on, so the method returns before
			// reading anything further.
			if (context.XmlTextReader.IsEmptyElement)
				return;

			while (true)
			{
				context.XmlTextReader.Read();
				
				// Only direct child elements are dispatched. Deeper nodes, such as those inside an
				// unknown tag, are neither dispatched nor end the loop, so they are read past
				// silently after the single warning.
				if ((context.XmlTextReader.Depth == currentDepth) && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))
				{
					// The pushed tag name is popped right after its handler, so a warning for that
					// child is recorded under its own name.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < currentDepth)
					break;
			}

		}

		/// <summary>
		/// Returns false for any unmatched name, compared case-sensitively, which makes ReadFromXML
		/// log a warning.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "labels":
					ListTools<MLocalizedDescription>.ReadListInElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "synonyms":
					ListTools<MThesaurusSynonym>.ReadListInElement(Synonyms, context, "synonym", typeof(MThesaurusSynonym));
					return true;
				case "microThesaurus":
					MicroThesaurus = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "type":
					Type = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "state":
					State = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "links":
					ListTools<MThesaurusLinkLogInfo>.ReadListInElement(Links, context, "link", typeof(MThesaurusLinkLogInfo));
					return true;
				case "notifications":
					// Notifications goes through the compatible-object reader with its own class
					// as the expected type, like the MCode fields.
					Notifications = (MThesaurusConceptNotificationChangeLogInfo)XMLTools.ReadCompatibleObject(context, typeof(MThesaurusConceptNotificationChangeLogInfo));
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Uses rootTagOverride as the element name when it is given, otherwise the class name. The
		/// sdstype attribute appears only when defaultType is non-null and is not the runtime type.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MThesaurusConceptCreateLogInfo");
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name.ToString());
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Every list is wrapped in its plural element even when it has no items, while a null
		/// message field is passed to the helper unchanged.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryStringInElement(Code, context, "code");
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedDescription item in Labels)
				item.WriteToXML(context, "label", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (MLocalizedDescription item in Descriptions)
				item.WriteToXML(context, "description", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("synonyms");
			foreach (MThesaurusSynonym item in Synonyms)
				item.WriteToXML(context, "synonym", typeof(MThesaurusSynonym));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(MicroThesaurus, context, "microThesaurus", typeof(MCode));
			XMLTools.WriteMessageInElement(Type, context, "type", typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(State, context, "state");
			context.XmlTextWriter.WriteStartElement("links");
			foreach (MThesaurusLinkLogInfo item in Links)
				item.WriteToXML(context, "link", typeof(MThesaurusLinkLogInfo));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(Notifications, context, "notifications", typeof(MThesaurusConceptNotificationChangeLogInfo));
		}

		#endregion

		#region JSON Serialization

		/// <summary>
		/// This overload writes an unnamed object, suited to an array item. The one after it writes
		/// a property name first.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name.ToString());
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptCreateLogInfo");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name.ToString());
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Matches the XML field order. Each list becomes a JSON array of unnamed item objects, so
		/// the singular item names are not written.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryStringInElement(Code, context, "code");
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedDescription item in Labels)
				item.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedDescription item in Descriptions)
				item.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("synonyms");
			context.JsonTextWriter.WriteStartArray();
			foreach (MThesaurusSynonym item in Synonyms)
				item.WriteToJSON(context, typeof(MThesaurusSynonym));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(MicroThesaurus, context, "microThesaurus", typeof(MCode));
			JSONTools.WriteMessageInElement(Type, context, "type", typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(State, context, "state");
			context.JsonTextWriter.WritePropertyName("links");
			context.JsonTextWriter.WriteStartArray();
			foreach (MThesaurusLinkLogInfo item in Links)
				item.WriteToJSON(context, typeof(MThesaurusLinkLogInfo));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(Notifications, context, "notifications", typeof(MThesaurusConceptNotificationChangeLogInfo));
		}

		/// <summary>
		/// Runs with the reader inside the object and stops on its EndObject. A property that
		/// ReadFromJSONElem rejects has its value, nested or not, passed over by Skip before the
		/// next Read.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while ((context.JsonTextReader.TokenType != JsonToken.EndObject))
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// The property name text picks the field. Only the MCode and notification fields read
		/// forward onto the value first, while the string and list helpers receive the reader still
		/// on the name. Unknown names return false so the caller skips them.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					Code = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "synonyms":
					ListTools<MThesaurusSynonym>.ReadListInJsonElement(Synonyms, context, "synonym", typeof(MThesaurusSynonym));
					return true;
				case "microThesaurus":
					context.JsonTextReader.Read();
					MicroThesaurus = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "type":
					context.JsonTextReader.Read();
					Type = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "state":
					State = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "links":
					ListTools<MThesaurusLinkLogInfo>.ReadListInJsonElement(Links, context, "link", typeof(MThesaurusLinkLogInfo));
					return true;
				case "notifications":
					context.JsonTextReader.Read();
					Notifications = (MThesaurusConceptNotificationChangeLogInfo)JSONTools.ReadCompatibleObject(context, typeof(MThesaurusConceptNotificationChangeLogInfo));
					return true;
				default:
					return false;
			}
		}

		#endregion

	}

}
