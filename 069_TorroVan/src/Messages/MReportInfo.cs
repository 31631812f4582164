/*
 * Carries a report's status (a code, a phase string, an optional progress number and an optional
 * error text) and converts it to and from XML and JSON; MReportFullInfo builds on it. ReadFromXML
 * and ReadFromJSON walk one object's children and pass each name to the virtual ReadFromXMLElem or
 * ReadFromJSONElem, which a subclass overrides, calling this version first. Writing opens an
 * element or object, marks a differing runtime type with "sdstype", and calls the virtual
 * WriteToXMLElem or WriteToJSONElem. Those emit code, phase, progress and error in that order.
 */
namespace TorroVan.Messages
{
	using global::System;

	[System.Serializable]
	public class MReportInfo : TorroVan.LowLevel.IMessage
	{
		/// <summary>
		/// A nested message that is read and written as an object with a declared type of MCode, so
		/// a subclass instance can arrive in its place.
		/// </summary>
		public MCode Code;
		public String Phase;
		/// <summary>
		/// Nullable, so a missing progress stays null instead of reading as zero.
		/// </summary>
		public System.Nullable<int> Progress;
		public String Error;
        /// <summary>
        /// The six named phase values. This class assigns Phase from whatever string is read and
        /// does not compare it against them.
        /// </summary>
        public static readonly string PHASE_QUEUED = "queued";
        public static readonly string PHASE_COMPUTING = "computing";
        public static readonly string PHASE_COMPLETED = "completed";
        public static readonly string PHASE_FAILED = "failed";
        public static readonly string PHASE_SENT = "sent";
        public static readonly string PHASE_SENT_FAILED = "sent_failed";

        /// <summary>
        /// Lists the six phase constants in order, from queued through sent_failed.
        /// </summary>
        public static readonly string[] ALL_PHASE = { PHASE_QUEUED, PHASE_COMPUTING, PHASE_COMPLETED, PHASE_FAILED, PHASE_SENT, PHASE_SENT_FAILED };

        public MReportInfo()
		{
			InitializeSpecificFields();
		}

		public MReportInfo(MReportInfo toCopy)
		{
			// Builds the copy through the runtime type of the source's Code and a constructor that
			// takes it, keeping any MCode subclass; a null Code stays null.
			this.Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			this.Phase = toCopy.Phase;
			this.Progress = toCopy.Progress;
			this.Error = toCopy.Error;
		}

		/// <summary>
		/// Virtual so subclasses can chain through it: MReportFullInfo calls this first and then
		/// runs its own field setup.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			int rootDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children to read, and continuing would move the reader
			// onto the nodes after it.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					bool unknownTag = !ReadFromXMLElem(context);
					if (unknownTag) context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// There is no base call here because MReportInfo implements IMessage directly.
			// Subclasses call this method first and handle their own names only when it returns
			// false.
			switch (context.XmlTextReader.Name)
			{
				case "code":
					Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "phase":
					Phase = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "progress":
					Progress = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
					return true;
				case "error":
					// Error is read with the optional string helper while Phase uses the mandatory
					// one, which matches the helpers used for each on the write side.
					Error = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					return true;
			}
			return false;
		}

		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement((String)rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MReportInfo");
			if (defaultType != null && defaultType != this.GetType())
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// The order here fixes the element order in the output, and subclass fields follow
			// because their WriteToXMLElem calls this method first.
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Phase, context, "phase");
			ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(Progress, context, "progress");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(Error, context, "error");
		}

		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, global::System.Type defaultType)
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
		/// Writes the property name and then the object, so the writer must already be inside an
		/// enclosing JSON object.
		/// </summary>
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, String rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName((String)rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MReportInfo");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType != this.GetType())
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Phase, context, "phase");
			ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(Progress, context, "progress");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Error, context, "error");
		}

		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			// Loops until this object's EndObject. Every other token, including a leading
			// StartObject, is passed over by the Read at the end of each pass.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					bool unknownTag = !ReadFromJSONElem(context);
					// Skipping the unknown property's value keeps its nested names from being
					// taken as fields of this report.
					if (unknownTag) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					// Only the nested Code object needs the reader moved from the name onto its
					// value; the scalar helpers below receive the reader still on the property
					// name.
					context.JsonTextReader.Read();
					Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "phase":
					Phase = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "progress":
					Progress = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
					return true;
				case "error":
					Error = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					return true;
			}
			return false;
		}
	}
}
