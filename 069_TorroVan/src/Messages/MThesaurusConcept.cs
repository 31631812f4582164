/*
 * Holds one thesaurus concept and converts it to and from XML and JSON. ReadFromXML and
 * ReadFromJSON walk the child elements or properties and pass each one by name to ReadFromXMLElem
 * or ReadFromJSONElem. WriteToXML and WriteToJSON open the wrapper, may tag the runtime type, and
 * leave the fields to WriteToXMLElem or WriteToJSONElem. Those four Elem methods are protected
 * virtual, so a subclass can handle extra names and then fall back to them.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/**
	 * Noeud de Thesaurus
	 */
	[Serializable]
	public class MThesaurusConcept: IMessage
	{
		/// <summary>
		/// These are the allowed State values, but nothing in this class checks State against
		/// ALL_STATE when reading or writing.
		/// </summary>
		public static readonly string STATE_ACTIVE = "A";
		public static readonly string STATE_INACTIVE = "I";
		public static readonly string STATE_CANDIDATE = "C";
		public static readonly string[] ALL_STATE = {STATE_ACTIVE, STATE_INACTIVE, STATE_CANDIDATE};

		/// <summary>
		/// Code, MicroThesaurus and Type may be null, and the copy constructor keeps a null as
		/// null.
		/// </summary>
		public MCode Code;
		/// <summary>
		/// The list fields start empty, and both writers loop over them directly, so setting any of
		/// them to null makes writing throw NullReferenceException.
		/// </summary>
		public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public string State;
		public MCode MicroThesaurus;
		public MCode Type;
		public string Note;
		public IList<MThesaurusSynonym> Synonyms = new List<MThesaurusSynonym>();
		public IList<MThesaurusConceptNotification> Notifications = new List<MThesaurusConceptNotification>();

		public MThesaurusConcept()
		{
			InitializeSpecificFields();
		}

		/**
		 * Copy-Constructor
		 */
		public MThesaurusConcept(MThesaurusConcept toCopy)
		{
			// Each MCode is rebuilt through Activator from its runtime type, with the source as
			// the only argument, so a subclass stays a subclass. That type needs a public
			// constructor that accepts it, or CreateInstance throws MissingMethodException.
			Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			State = toCopy.State;
			MicroThesaurus = (toCopy.MicroThesaurus != null) ? (MCode)Activator.CreateInstance(toCopy.MicroThesaurus.GetType(), toCopy.MicroThesaurus) : null;
			Type = (toCopy.Type != null) ? (MCode)Activator.CreateInstance(toCopy.Type.GetType(), toCopy.Type) : null;
			// Each list is a new List holding the same element references. Adding or removing
			// items leaves the source alone, but changing an element shows in both copies.
			Labels = new List<MLocalizedDescription>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			Note = toCopy.Note;
			Synonyms = new List<MThesaurusSynonym>(toCopy.Synonyms);
			Notifications = new List<MThesaurusConceptNotification>(toCopy.Notifications);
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
			// Fields sit one level below the current element. With the reader on the concept
			// element at depth 0, the fields are read at depth 1, and the loop ends when the
			// closing tag brings it back to depth 0.
			int currentDepth = context.XmlTextReader.Depth + 1;

			// A self-closed element has no children and no end tag, so the method returns with the
			// reader still on it instead of reading the node that follows.
			if (context.XmlTextReader.IsEmptyElement)
				return;

			while (true)
			{
				context.XmlTextReader.Read();
				
				// Only elements exactly one level down are handed to ReadFromXMLElem. Text, end
				// tags and anything nested inside a child match neither branch, so the loop steps
				// over them, which is how an unknown tag's content gets passed over after its
				// warning.
				if ((context.XmlTextReader.Depth == currentDepth) && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))
				{
					// Around each child, the tag name is pushed onto the ErrorBag context and
					// popped afterwards, so entries raised while reading that child are filed
					// under it.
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
		/// Returns true once a known tag has been read into its field. Any other name gives false,
		/// so the caller can warn. Names are compared case-sensitively.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "labels":
					ListTools<MLocalizedDescription>.ReadListInElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "state":
					State = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "microThesaurus":
					MicroThesaurus = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "type":
					Type = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "note":
					Note = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "synonyms":
					ListTools<MThesaurusSynonym>.ReadListInElement(Synonyms, context, "synonym", typeof(MThesaurusSynonym));
					return true;
				case "notifications":
					ListTools<MThesaurusConceptNotification>.ReadListInElement(Notifications, context, "notification", typeof(MThesaurusConceptNotification));
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// The element is named rootTagOverride, or the class name when that is null. The sdstype
		/// attribute carrying the runtime class name is added only when defaultType is non-null and
		/// differs from the runtime type, for example a subclass written where the base type is
		/// expected.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MThesaurusConcept");
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name.ToString());
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Each list gets a wrapper element even when it is empty. The readers match by name,
			// so this write order does not affect reading back.
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(State, context, "state");
			XMLTools.WriteMessageInElement(MicroThesaurus, context, "microThesaurus", typeof(MCode));
			XMLTools.WriteMessageInElement(Type, context, "type", typeof(MCode));
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedDescription item in Labels)
				item.WriteToXML(context, "label", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (MLocalizedDescription item in Descriptions)
				item.WriteToXML(context, "description", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteOptionalStringInElement(Note, context, "note");
			context.XmlTextWriter.WriteStartElement("synonyms");
			foreach (MThesaurusSynonym item in Synonyms)
				item.WriteToXML(context, "synonym", typeof(MThesaurusSynonym));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("notifications");
			foreach (MThesaurusConceptNotification item in Notifications)
				item.WriteToXML(context, "notification", typeof(MThesaurusConceptNotification));
			context.XmlTextWriter.WriteEndElement();
		}

		#endregion

		#region JSON Serialization

		/// <summary>
		/// Writes an unnamed object, such as an array item. The next overload writes a property
		/// name first. Both add sdstype by the same rule as the XML attribute.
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
				context.JsonTextWriter.WritePropertyName("MThesaurusConcept");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name.ToString());
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(State, context, "state");
			JSONTools.WriteMessageInElement(MicroThesaurus, context, "microThesaurus", typeof(MCode));
			JSONTools.WriteMessageInElement(Type, context, "type", typeof(MCode));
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
			JSONTools.WriteOptionalStringInElement(Note, context, "note");
			context.JsonTextWriter.WritePropertyName("synonyms");
			context.JsonTextWriter.WriteStartArray();
			foreach (MThesaurusSynonym item in Synonyms)
				item.WriteToJSON(context, typeof(MThesaurusSynonym));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("notifications");
			context.JsonTextWriter.WriteStartArray();
			foreach (MThesaurusConceptNotification item in Notifications)
				item.WriteToJSON(context, typeof(MThesaurusConceptNotification));
			context.JsonTextWriter.WriteEndArray();
		}

		/// <summary>
		/// The reader must be inside the object. The method advances until this object's EndObject
		/// and leaves the reader there. For an unknown name, Skip moves past the property's whole
		/// value, so a nested object under that name cannot end the loop early with its own
		/// EndObject.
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
		/// Called with the reader on a property name. For the MCode fields it first reads forward
		/// onto the value, while the string and list helpers are called still on the name.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedDescription));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "state":
					State = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "microThesaurus":
					context.JsonTextReader.Read();
					MicroThesaurus = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "type":
					context.JsonTextReader.Read();
					Type = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "note":
					Note = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "synonyms":
					ListTools<MThesaurusSynonym>.ReadListInJsonElement(Synonyms, context, "synonym", typeof(MThesaurusSynonym));
					return true;
				case "notifications":
					ListTools<MThesaurusConceptNotification>.ReadListInJsonElement(Notifications, context, "notification", typeof(MThesaurusConceptNotification));
					return true;
				default:
					return false;
			}
		}

		#endregion

	}

}
