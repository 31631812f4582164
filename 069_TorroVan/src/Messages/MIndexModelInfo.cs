using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Index model details as returned by the service: everything from MIndexModelCreateData plus
	/// the current state.
	/// </summary>
	[ Serializable ]
	public class MIndexModelInfo : MIndexModelCreateData
	{
		public MState State;
		/* Constructors */
		public MIndexModelInfo() : base()
		{
			InitializeSpecificFields();
		}

		/* Copy constructor */
		public MIndexModelInfo(MIndexModelInfo toCopy) : base(toCopy)
		{
			// The copy is made through the runtime type's own copy constructor, so a subclass of
			// MState stays that subclass; that subclass must declare a constructor taking one
			// argument of its own type, or Activator throws.
			State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
		}
		/* Initialize the content of the object (important with regards to sub-objects) */
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		/* Initialize fields of this class */
		private void InitializeSpecificFields()
		{
		}
		/* Reads all fields in this object from XML */
		public override void ReadFromXML(DeserializationContext context)
		{
			// Children of this element sit one level deeper; anything shallower means the closing
			// tag was passed and the loop ends.
			int curDepth = context.XmlTextReader.Depth + 1;
			// An empty element such as <x/> has no end tag, so reading on would consume the
			// parent's following nodes.
			if (context.XmlTextReader.IsEmptyElement)
				return; /* No attributes to read */
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// Unknown child tags are reported as warnings and reading goes on; they are
					// never treated as errors.
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < curDepth) {
					break;
				}
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base class gets the first chance at every tag, so a tag name reused here would
			// never be reached.
			if (base.ReadFromXMLElem(context)) {
				return true;
			}
			string currElemName = context.XmlTextReader.Name;
			switch(currElemName) {
			case "state":
				this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			default:
				return false;
			}
		}
		/* Writing in XML function */
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MIndexModelInfo");
			}
			// The sdstype attribute is written only when the actual type differs from the declared
			// one, so a reader can rebuild the subclass.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/* Write all internal values of the object as XML elements */
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields are written before this class's fields, which fixes the element order in
			// the output.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
		}
		/* Writing in JSON function */
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/// <summary>
		/// This overload writes a named property first, so it is only usable where the writer
		/// expects a property name, inside an object.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MIndexModelInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/* Write all internal values of the object as JSON properties */
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
		}
		/* Reads from JSON function */
		public override void ReadFromJSON(DeserializationContext context)
		{
			// The reader must already sit inside the object; the loop stops at its closing brace
			// and unknown properties are skipped whole, including nested values.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) {
				return true;
			}
			string currElemName = context.JsonTextReader.Value.ToString();
			switch(currElemName) {
			case "state":
				// Moves from the property name to the value token before the object is read.
				context.JsonTextReader.Read();
				this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			default:
				return false;
			}
		}
	}
}
