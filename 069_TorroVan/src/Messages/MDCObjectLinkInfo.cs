/*
 * Extends the base link information with two coded fields, ToObject and Category, and converts the
 * object to and from XML and JSON. Each read and write step defers to the base class before it
 * handles those two names. A copy keeps the runtime types of both coded fields.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages {
/* @MIdoc - Class documentation 
 *
[@NOINSTANCE@AUTOFIL:
Data carrier class containing information about a hierarchical link between two items.
]
*
* End of MIdoc - Class documentation @AUTO-P */

	[Serializable()]
	public class MDCObjectLinkInfo: MDCObjectBaseLinkInfo {

		/* @MIdoc - Field documentation
		 *
[@AUTOFIL:
<b>To</b>
Identifier of the object to which a link is created.
]
		 * End of MIdoc - Field documentation @AUTO-P */

		public MCode ToObject;

		/* @MIdoc - Field documentation
		 *
[@AUTOFIL:
<b>Category</b> <<CodedData>>
Category to which the other object (to) belongs. See [Object Link Category] [CONTEXTID|document @object-link-category].
]
		 * End of MIdoc - Field documentation @AUTO-P */

		public MCode Category;

// Constructors:
		public MDCObjectLinkInfo() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copies the inherited fields through the base copy constructor. Each MCode is then
		/// rebuilt by constructing its runtime type with the source value as the only argument;
		/// null fields stay null.
		/// </summary>
		public MDCObjectLinkInfo(MDCObjectLinkInfo toCopy): base((MDCObjectBaseLinkInfo)toCopy) {
			ToObject = toCopy.ToObject != null ? (MCode)Activator.CreateInstance(toCopy.ToObject.GetType(), new object[] { toCopy.ToObject }) : null;
			Category = toCopy.Category != null ? (MCode)Activator.CreateInstance(toCopy.Category.GetType(), new object[] { toCopy.Category }) : null;
		}

		/// <summary>
		/// Base initialisation runs before this class's own, so inherited fields are set up first.
		/// </summary>
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

/* ReadFromXML/ReadFromXMLElem section */

		public override void ReadFromXML(DeserializationContext context) {
			// For an element at depth 1, fields are read at depth 2. The loop stops at the first
			// node at depth 1 or less, which is this element's end tag.
			int insideStackLevel = context.XmlTextReader.Depth + 1;
			// An empty element returns at once, since it has no children and no end tag to stop
			// the loop.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true) {
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == insideStackLevel) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				context.ErrorBag.PopContext();
					continue;
				}

				if (context.XmlTextReader.Depth < insideStackLevel) break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Because the base is asked first, a name known to both classes would never reach the
			// cases below.
			if (base.ReadFromXMLElem(context)) return true;
			string elementReceived = context.XmlTextReader.Name;
			switch (elementReceived) {
				case "toObject":
					ToObject = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "category":
					Category = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
			else tagName = "MDCObjectLinkInfo";

			context.XmlTextWriter.WriteStartElement(tagName);
			
			// For example, passing typeof(MDCObjectBaseLinkInfo) as defaultType for an
			// MDCObjectLinkInfo instance writes sdstype="MDCObjectLinkInfo"; passing
			// typeof(MDCObjectLinkInfo) or null writes no attribute.
			if (defaultType != null && ! defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			// The base fields are written first, giving the order base fields, toObject, category.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(ToObject, context, "toObject", typeof(MCode));
			XMLTools.WriteMessageInElement(Category, context, "category", typeof(MCode));
		}

/* WriteToJSON/WriteToJSONElem section */

		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();


		}

		/// <summary>
		/// Writes a property named tagName whose value is the object, whereas the overload above
		/// writes the object alone.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null) {
			string tagName;
			if (rootTagOverride != null) tagName = rootTagOverride;
			else tagName = "MDCObjectLinkInfo";
			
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
			JSONTools.WriteMessageInElement(ToObject, context, "toObject", typeof(MCode));
			JSONTools.WriteMessageInElement(Category, context, "category", typeof(MCode));
		}

/* ReadFromJSON/ReadFromJSONElem section */

		public override void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					// A false result means neither this class nor the base knows the name, so the
					// value is skipped and reading goes on.
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context)) return true;
			string elementReceived = context.JsonTextReader.Value.ToString();
			switch (elementReceived) {
				case "toObject":
					// Steps from the property name to its value, which the helper then reads as an
					// MCode.
					context.JsonTextReader.Read();
					ToObject = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "category":
					context.JsonTextReader.Read();
					Category = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					return false;
			}
			return true;
		}
	}
}
