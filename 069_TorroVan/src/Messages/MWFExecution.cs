/*
 * Extends the short execution record with two token lists, node tokens and arc tokens, and carries
 * them through copying, XML and JSON alongside the base fields. Each read and write method first
 * lets the base class handle its own fields and then handles the two lists. As a result, the lists
 * always follow the base data in output, and base tag names are matched before these. The private
 * InitializeSpecificFields hook runs from both the constructor and Initialize, and it is empty.
 */
using System;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Linq;

namespace TorroVan.Messages {
	[Serializable]
	public class MWFExecution : MWFExecutionShortInfo {
		/// <summary>
		/// Both lists start empty, so an object read without these tags still has non-null lists,
		/// and writing it emits empty wrappers.
		/// </summary>
		public IList<MWFNodeToken> NodeTokens = new List<MWFNodeToken>();
		public IList<MWFArcToken> ArcTokens = new List<MWFArcToken>();
		public MWFExecution() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy duplicates each code and the form through its runtime type. Here only the
		/// lists are new, and they hold the same token objects as the source, so changing a token
		/// through either copy changes both.
		/// </summary>
		public MWFExecution(MWFExecution toCopy) : base((MWFExecutionShortInfo) toCopy) {
			this.NodeTokens = new List<MWFNodeToken>(toCopy.NodeTokens);
			this.ArcTokens = new List<MWFArcToken>(toCopy.ArcTokens);
		}


		/// <summary>
		/// The base Initialize runs the base class's own private hook, and the call after it runs
		/// this class's hook. Private hooks are not virtual, so neither call reaches the other's
		/// hook.
		/// </summary>
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/// <summary>
		/// Depth + 1 is the depth of direct children. Example: a container at depth 2 gives
		/// initialDepth 3, so children at depth 3 go to ReadFromXMLElem, their children at depth 4
		/// are passed over, and the container's end tag at depth 2 ends the loop.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context) {
			int initialDepth = context.XmlTextReader.Depth + 1;
			// A self-closing container has no end tag, so the loop below would never find a
			// shallower node to stop on.
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == initialDepth) &&
					(context.XmlTextReader.NodeType == XmlNodeType.Element)) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context)) {
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < initialDepth) {
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Base names are tried first, so a tag here that shared a name with a base field would
			// never reach this switch.
			if (base.ReadFromXMLElem(context)) {
				return true;
			}
			switch(context.XmlTextReader.Name) {
				case "nodeTokens" : {
					ListTools<MWFNodeToken>.ReadListInElement(this.NodeTokens, context, "nodeToken", typeof(MWFNodeToken));
					return true;
				}
				case "arcTokens" : {
					ListTools<MWFArcToken>.ReadListInElement(this.ArcTokens, context, "arcToken", typeof(MWFArcToken));
					return true;
				}
				default: {
					return false;
				}
			}
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MWFExecution");
			}
			// The runtime type name is recorded only when it differs from the type the caller
			// expects, for example an MWFExecution written where an MWFExecutionShortInfo is
			// expected.
			if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("nodeTokens");
			foreach (MWFNodeToken val in this.NodeTokens) {
				val.WriteToXML(context, "nodeToken", typeof(MWFNodeToken));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("arcTokens");
			foreach (MWFArcToken val in this.ArcTokens) {
				val.WriteToXML(context, "arcToken", typeof(MWFArcToken));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}


		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MWFExecution");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("nodeTokens");
			context.JsonTextWriter.WriteStartArray();
			foreach (MWFNodeToken val in this.NodeTokens) {
				val.WriteToJSON(context, typeof(MWFNodeToken));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("arcTokens");
			context.JsonTextWriter.WriteStartArray();
			foreach (MWFArcToken val in this.ArcTokens) {
				val.WriteToJSON(context, typeof(MWFArcToken));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON(DeserializationContext context) {
			// Runs until this object's EndObject. A reader on StartObject is moved to the first
			// property by the Read at the bottom. Unknown properties are skipped together with
			// their value, with no warning, unlike the XML path.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context)) {
				return true;
			}
			switch(context.JsonTextReader.Value.ToString()) {
				case "nodeTokens" : {
					ListTools<MWFNodeToken>.ReadListInJsonElement(this.NodeTokens, context, "nodeToken", typeof(MWFNodeToken));
					return true;
				}
				case "arcTokens" : {
					ListTools<MWFArcToken>.ReadListInJsonElement(this.ArcTokens, context, "arcToken", typeof(MWFArcToken));
					return true;
				}
				default: {
					return false;
				}
			}
		}
	}
}
