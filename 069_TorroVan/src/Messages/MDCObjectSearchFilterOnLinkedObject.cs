/*
 * Defines a filter group tied to a link category and a direction code, and adds those two values
 * to the group's own content when moving to and from XML and JSON. The outer read loops pass each
 * child element or property to a ...Elem method, which lets the base class try it before matching
 * linkCategory and direction. computeSimplifiedCopy simplifies each child in Filters, keeps the
 * non-null results and wraps them in a new instance that carries the same operator, direction and
 * link category.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {

	[Serializable]
	public class MDCObjectSearchFilterOnLinkedObject: MDCObjectSearchFilterGroup {
		public static readonly String DIRECTION_OUTGOING = "O";
		public static readonly String DIRECTION_INCOMING = "I";
		public static readonly String[] ALL_DIRECTION = new String[] { DIRECTION_OUTGOING, DIRECTION_INCOMING };

		public MCode LinkCategory;
		/// <summary>
		/// Expected to be one of the DIRECTION codes; nothing here checks that, and it is written
		/// as a mandatory string.
		/// </summary>
		public String Direction;

		public MDCObjectSearchFilterOnLinkedObject() {
			InitializeSpecificFields();
		}

		public MDCObjectSearchFilterOnLinkedObject(MDCObjectSearchFilterOnLinkedObject toCopy) : base(toCopy) {
			// Copies LinkCategory through the constructor on its runtime type that takes that same
			// type, as the field filter's copy constructor does; a null stays null.
			LinkCategory = (toCopy.LinkCategory != null) ? ((MCode) toCopy.LinkCategory.GetType().GetConstructor(new System.Type[] { toCopy.LinkCategory.GetType() }).Invoke(new object[] { toCopy.LinkCategory })) : null;
			Direction = toCopy.Direction;
		}

		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
			// Nothing special to do
		}

		public override void ReadFromXML(DeserializationContext context) {
			int depth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children, and reading on would move into the next
			// sibling.
			if(context.XmlTextReader.IsEmptyElement) return;
			while(context.XmlTextReader.Read()) {
				if(context.XmlTextReader.Depth == depth) {
					if(context.XmlTextReader.NodeType == XmlNodeType.Element) {
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						if(!ReadFromXMLElem(context))
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						context.ErrorBag.PopContext();
					}
				} else if(context.XmlTextReader.Depth < depth) {
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// The base class reads its own elements first; only the names it rejects reach the
			// switch.
			if(base.ReadFromXMLElem(context)) return true;
			switch(context.XmlTextReader.Name) {
				case "linkCategory":
					LinkCategory = (MCode) XMLTools.ReadCompatibleObject(context, typeof( MCode ));
					return true;
				case "direction":
					Direction = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, String rootTagOverride, System.Type defaultType) {
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnLinkedObject");
			if(defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(LinkCategory, context, "linkCategory", typeof( MCode ));
			XMLTools.WriteMandatoryStringInElement(Direction, context, "direction");
		}

		public override void WriteToJSON(SerializationContext context, System.Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if( defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, System.Type defaultType) {
			if( rootTagOverride != null ) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnLinkedObject");
			}
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(LinkCategory, context, "linkCategory", typeof( MCode ));
			JSONTools.WriteMandatoryStringInElement(Direction, context, "direction");
		}

		public override void ReadFromJSON(DeserializationContext context) {
			while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if(!ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if(base.ReadFromJSONElem(context)) return true;
			switch(context.JsonTextReader.Value.ToString()) {
				case "linkCategory":
					// Moves from the property name onto the value before the object reader runs;
					// direction is read with the reader still on its name.
					context.JsonTextReader.Read();
					LinkCategory = (MCode) JSONTools.ReadCompatibleObject(context, typeof( MCode ));
					return true;
				case "direction":
					Direction = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		public override MDCObjectSearchFilterBase computeSimplifiedCopy() {
			// The capacity is the child count, the most results possible, since dropped children
			// only shrink the list.
			var nFilters = new System.Collections.Generic.List<MDCObjectSearchFilterBase>(Filters.Count);
			foreach (MDCObjectSearchFilterBase filter in Filters) {
				MDCObjectSearchFilterBase nFilter = null;
				// Dispatch uses the exact runtime type name, so a subclass of a listed type, or
				// any unlisted type, matches no case and is dropped, like a note filter.
				switch(filter.GetType().ToString()) {
					case "TorroVan.Messages.MDCObjectSearchFilterOnObjectType": {
						var f = (MDCObjectSearchFilterOnObjectType) filter;
						nFilter = f.computeSimplifiedCopy();
						break;
					}
					case "TorroVan.Messages.MDCObjectSearchFilterGroup": {
						var f = (MDCObjectSearchFilterGroup) filter;
						nFilter = f.computeSimplifiedCopy();
						break;
					}
					case "TorroVan.Messages.MDCObjectSearchFilterOnField": {
						var f = (MDCObjectSearchFilterOnField) filter;
						nFilter = f.computeSimplifiedCopy();
						break;
					}
					case "TorroVan.Messages.MDCObjectSearchFilterOnLinkedObject": {
						var f = (MDCObjectSearchFilterOnLinkedObject) filter;
						nFilter = f.computeSimplifiedCopy();
						break;
					}
					case "TorroVan.Messages.MDCObjectSearchFilterOnTextContent": {
						var f = (MDCObjectSearchFilterOnTextContent) filter;
						nFilter = f.computeSimplifiedCopy();
						break;
					}
					// Note filters are always dropped from the simplified copy.
					case "TorroVan.Messages.MDCObjectSearchFilterOnNote":
						break;
				}
				// Children that simplify to null, such as a field filter with no operator or too
				// few values, are left out.
				if (nFilter != null) {
					nFilters.Add(nFilter);
				}
			}
			// Unlike the field filter, this never returns null: a group whose children all drop
			// out comes back with an empty Filters list, and LinkCategory is shared with the
			// original rather than copied.
			var retVal = new MDCObjectSearchFilterOnLinkedObject();
			retVal.Operator = this.Operator;
			retVal.Direction = Direction;
			retVal.LinkCategory = LinkCategory;
			retVal.Filters = nFilters;
			return retVal;
		}
	}

} // TorroVan.Messages
