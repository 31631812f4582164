/*
 * Carries graphical-note create data plus one coded Note field and converts the whole object to
 * and from XML and JSON. Every read and write passes through the base class first and only then
 * handles the "note" entry, so base fields come before Note in output and the base gets the first
 * chance at each incoming tag or property. Both writers can record the concrete class name as
 * "sdstype" when it differs from the type the caller expects.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages {
/* @MIdoc - Class documentation
 *
[@AUTOFIL:

<b>MDCObjectGraphicalNoteUpdateData</b> <<Data>> <<ImportedClass>> <<NoAPOMapping>> <<Copy>> is the data carrier class containing the non sdo object fields to be modified in an already existing not sdo MDC object. See [Graphical Note Update](#graphical-note-update).

]
*
* End of MIdoc - Class documentation@AUTO-P */

	[Serializable()]
	public class MDCObjectGraphicalNoteUpdateData: MDCObjectGraphicalNoteCreateData {

		/* @MIdoc - Field documentation
		 *
[@AUTOFLD:
<b>Note</b> <i>MCode</i> is the coded note every time the kind of note of the graphical note is of the type &#8220;coded note&#8221;. See [Graphical Note](#graphical-note).

]
		 * End of MIdoc - Field documentation@AUTO-P */

		public MCode Note;

// Constructors:
		public MDCObjectGraphicalNoteUpdateData() {
			// Runs this class's own field setup after the implicit base default constructor. The
			// method is private and not virtual, so each class in the chain runs only its own.
			InitializeSpecificFields();
		}

		/// <summary>
		/// The cast selects the base copy constructor, which copies the inherited fields before
		/// Note is cloned below.
		/// </summary>
		public MDCObjectGraphicalNoteUpdateData(MDCObjectGraphicalNoteUpdateData toCopy): base((MDCObjectGraphicalNoteCreateData)toCopy) {
			// Clones Note by creating an instance of its runtime type with the source Note as the
			// only argument, so a subclass of MCode stays that subclass; a null Note stays null.
			Note = toCopy.Note != null ? (MCode)Activator.CreateInstance(toCopy.Note.GetType(), new object[] { toCopy.Note }) : null;
		}

		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

/* ReadFromXML/ReadFromXMLElem section */

		public override void ReadFromXML(DeserializationContext context) {
			// Fields of this element are its direct children, one level deeper. For an element at
			// depth 2, children are handled at depth 3, and its end tag back at depth 2 stops the
			// loop.
			int insideStackLevel = context.XmlTextReader.Depth + 1;
			// A self-closed element has no children and no end tag; without this return the first
			// Read would move onto a node that belongs to the caller.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true) {
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == insideStackLevel) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				context.ErrorBag.PopContext();
					continue;
				}

				// Nodes deeper than the child level, such as the content of an unknown tag, match
				// neither test and are simply read past.
				if (context.XmlTextReader.Depth < insideStackLevel) break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			if (base.ReadFromXMLElem(context)) return true;
			string elementReceived = context.XmlTextReader.Name;
			switch (elementReceived) {
				case "note":
					Note = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					return false;
			}
			return true;
		}

/* WriteToXML/WriteToXMLElem section */

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			string tagName;
			if (rootTagOverride != null) tagName = rootTagOverride;
			else tagName = "MDCObjectGraphicalNoteUpdateData";

			context.XmlTextWriter.WriteStartElement(tagName);
			
			// The type test is exact. With defaultType MDCObjectGraphicalNoteCreateData, an
			// instance of this class is written with sdstype="MDCObjectGraphicalNoteUpdateData";
			// with defaultType equal to this class, or null, no attribute is written.
			if (defaultType != null && ! defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Note, context, "note", typeof(MCode));
		}

/* WriteToJSON/WriteToJSONElem section */

		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			// Writes an unnamed object, unlike the overload below, which writes a property name
			// before the object.
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();


		}

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null) {
			string tagName;
			if (rootTagOverride != null) tagName = rootTagOverride;
			else tagName = "MDCObjectGraphicalNoteUpdateData";
			
			context.JsonTextWriter.WritePropertyName(tagName);
			context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null && ! defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Note, context, "note", typeof(MCode));
		}

/* ReadFromJSON/ReadFromJSONElem section */

		public override void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					// A property that no class in the chain claims has its whole value skipped, so
					// the following Read lands on the next property or the closing brace.
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context)) return true;
			string elementReceived = context.JsonTextReader.Value.ToString();
			switch (elementReceived) {
				case "note":
					// Moves off the property name onto its value before the helper reads the
					// object.
					context.JsonTextReader.Read();
					Note = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					return false;
			}
			return true;
		}
	}
}
