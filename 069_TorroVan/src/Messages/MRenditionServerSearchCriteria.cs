/*
 * Holds search criteria that add an optional Ip value to the inherited MSearchCriteria fields, and
 * converts them to and from XML and JSON. In each format a public method walks the children of one
 * object, and a protected Elem method offers each name to the base class first and then handles
 * "ip" itself. Writing works the same way: the public method opens the element or object, and the
 * Elem method emits the base fields followed by "ip".
 */
namespace TorroVan.Messages
{
	using global::System;

	[System.Serializable]
	public class MRenditionServerSearchCriteria : MSearchCriteria
	{
		public MString Ip;

		public MRenditionServerSearchCriteria() : base()
		{
			InitializeSpecificFields();
		}

		public MRenditionServerSearchCriteria(MRenditionServerSearchCriteria toCopy)
			: base(toCopy)
		{
			// The copy is built through the source's runtime type and a constructor that takes
			// that object, so a subclass of MString stays that subclass; a null Ip stays null.
			this.Ip = (toCopy.Ip != null) ? (MString)Activator.CreateInstance(toCopy.Ip.GetType(), toCopy.Ip) : null;
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		/// <summary>
		/// Called from both the constructor and Initialize. Because it is private, it covers only
		/// this class's fields, and each class up the hierarchy keeps its own; here it has no body.
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// rootDepth is the depth of direct children. If the reader sits on this object's start
			// tag at depth 2, the children are at depth 3, and the loop ends on the end tag back
			// at depth 2.
			int rootDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no separate end tag, so reading on would
			// move the reader past this element onto whatever follows it.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					bool unknownTag = !ReadFromXMLElem(context);
					// An unrecognised child only records a warning under its own tag name, and
					// reading goes on. Its nested nodes are passed over because they are deeper
					// than rootDepth.
					if (unknownTag) context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// The base class gets the first chance at every tag, so a name it handles never
			// reaches the "ip" case.
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
				case "ip":
					Ip = (MString)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MString));
					return true;
			}
			return false;
		}

		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement((String)rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MRenditionServerSearchCriteria");
			// sdstype is written only when the caller expects a different type, and it holds the
			// short Name of the runtime class, not its namespace-qualified name.
			if (defaultType != null && defaultType != this.GetType())
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(Ip, context, "ip", typeof(MString));
		}

		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, global::System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType != this.GetType())
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Unlike the overload above, this one writes a property name before the object, so it must
		/// be called while the writer is inside an enclosing JSON object.
		/// </summary>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, String rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName((String)rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MRenditionServerSearchCriteria");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType != this.GetType())
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(Ip, context, "ip", typeof(MString));
		}

		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			// Expects the reader to be inside this object and stops on its EndObject token. Tokens
			// other than property names, including a leading StartObject, are stepped over by the
			// Read at the bottom of the loop.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					bool unknownTag = !ReadFromJSONElem(context);
					// Skip moves past the unknown property's value, including any nested object or
					// array, so names inside it are not read as this object's properties. Unlike
					// the XML path, no warning is recorded.
					if (unknownTag) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "ip":
					// The reader is moved from the property name onto its value before the nested
					// object is read.
					context.JsonTextReader.Read();
					Ip = (MString)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MString));
					return true;
			}
			return false;
		}
	}
}
