/*
 * Defines three serializable message classes, each extending the previous one: index-card data
 * over MDCObjectShortInfo, then saved query, shortcut, version tree, notes, renditions and links,
 * then full-text hit, path, retention, LTA and replaced entries. Copy constructors rebuild each
 * single-object field as a new instance of its runtime type, but the lists only get new list
 * objects holding the same elements. XML and JSON reading share one loop per class that hands
 * every direct child element or property to the most derived virtual ReadFrom...Elem, which asks
 * its base before matching its own names. Writing calls the base's WriteTo...Elem first, so base
 * fields always come out ahead of derived ones. MDCObjectInfo also walks its version tree to find
 * the latest major or minor version, a version by code, or a rendition by code.
 */
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages {
	///Serializable class definition

	[System.Serializable]


	public class MDCObjectIndexCardInfo : MDCObjectShortInfo {
		/// <summary>
		/// Public and nullable; a null value is neither copied nor treated as an error, and it is
		/// handed to the XML and JSON writers as is.
		/// </summary>
		public MIndexCard IndexCard;

		/// <summary>
		/// Runs the class's own private InitializeSpecificFields, which is empty here, so a new
		/// instance keeps IndexCard null.
		/// </summary>
		public MDCObjectIndexCardInfo() {
			InitializeSpecificFields();
		}

		// CopyConstructor
		public MDCObjectIndexCardInfo(MDCObjectIndexCardInfo toCopy) : base(toCopy) {
			// Activator.CreateInstance with the runtime type and the source as the only argument
			// keeps a subclass as that subclass. It needs that runtime type to have a public
			// constructor taking one instance of itself, or the call throws.
			if (toCopy.IndexCard != null)
				IndexCard = (MIndexCard) System.Activator.CreateInstance(toCopy.IndexCard.GetType(),
					new object[] {toCopy.IndexCard});
			else
				IndexCard = null;
		}

		//Generic service methods redefinition
		public override void Initialize() {
			// Base first so inherited state is reset before this level's own fields; derived
			// classes repeat the same pattern.
			base.Initialize();
			InitializeSpecificFields();
		}

		/// <summary>
		/// Private and not virtual, so each class's constructor and Initialize reach only its own
		/// copy, never a derived one.
		/// </summary>
		private void InitializeSpecificFields() { }

		/** ----- XML Serialization section ----- */

		//Read XML representation
		public override void ReadFromXML(DeserializationContext context) {
			// Children of this object sit one level deeper than its own start tag. For example, an
			// object tag at depth 2 gives start = 3, so only elements at depth 3 are dispatched,
			// and the loop ends on the object's closing tag at depth 2.
			var start = context.XmlTextReader.Depth + 1;
			// A self-closed tag has no children and no end tag; without this return the loop would
			// read past the object into its siblings.
			if (context.XmlTextReader.IsEmptyElement)
				return;

			while (true) {
				context.XmlTextReader.Read();
				// Elements deeper than start, such as the contents of an unrecognised child, match
				// neither branch and are simply read over, so unknown subtrees are skipped without
				// separate skip code.
				if (context.XmlTextReader.Depth == start &&
				    context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
					// The tag name is pushed so that any warning raised while reading this child
					// is filed under it; the pop afterwards keeps the context stack balanced.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// ReadFromXMLElem is virtual, so this reaches the most derived class's
					// handler, which covers inherited tags through its base calls.
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else {
					// Depth drops below start only at the closing tag of this object, which is
					// where the reader is left.
					if (context.XmlTextReader.Depth < start) break;
				}
			}
		}

		// Read XML representation part
		// returns true if the first elem was recognized
		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Inherited tags are tried first; only names the base does not claim are matched here.
			if (base.ReadFromXMLElem(context)) return true;
			var elemName = context.XmlTextReader.Name;
			switch (elemName) {
				case "indexCard":
					// The declared base type is passed so the helper can build a compatible type,
					// which may be a subclass of MIndexCard.
					IndexCard =
						(MIndexCard) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));
					return true;
				default: return false;
			}
		}

		//Write XML representation
		public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			// With no override the class name becomes the tag.
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectIndexCardInfo");
			// The sdstype attribute is added only when the runtime type differs from the type the
			// reader will expect, so a subclass can be rebuilt on the way back in. Passing a null
			// defaultType never writes it.
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			// Body first, then the end tag that closes the element opened above.
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		//Write XML representation part
		protected override void WriteToXMLElem(SerializationContext context) {
			// Base fields are written before IndexCard, so child elements follow the class
			// hierarchy from base to derived.
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MIndexCard));
		}

		/** ----- JSON Serialization section ----- */

		// Write JSON representation
		public override void WriteToJSON(SerializationContext context, System.Type defaultType) {
			// Overload without a property name, used for values inside an array, such as the note,
			// rendition and link items written below.
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		// Write JSON representation
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			// Overload used where the object is a named property of an enclosing JSON object; the
			// name is written before the object opens.
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectIndexCardInfo");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		// Write JSON representation part
		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MIndexCard));
		}

		//Read JSON representation
		public override void ReadFromJSON(DeserializationContext context) {
			// The reader is expected to start on this object's StartObject, which is not a
			// property name and is just read past. The loop stops when it reaches this object's
			// EndObject.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				// An unrecognised property is passed to Skip, which moves past both the name and
				// its whole value, including nested objects or arrays. Its contents are therefore
				// never mistaken for this object's own properties.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				// Moves on from wherever the handler or Skip stopped, so the loop check sees the
				// next property name or the closing brace.
				context.JsonTextReader.Read();
			}
		}

		// Read JSON representation part
		// returns true if the first elem was recognized
		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context)) return true;
			// The reader sits on a PropertyName token here, so Value holds the property's name.
			var elemName = context.JsonTextReader.Value.ToString();
			switch (elemName) {
				case "indexCard":
					// Steps from the property name onto the start of its value before the object
					// reader takes over.
					context.JsonTextReader.Read();
					IndexCard =
						(MIndexCard) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MIndexCard));
					return true;
				default: return false;
			}
		}
	}

	///Serializable class definition

	[System.Serializable]


	public class MDCObjectInfo : MDCObjectIndexCardInfo {
		/// <summary>
		/// Each of these three object fields may be null; null is copied as null and handed to the
		/// writers unchanged.
		/// </summary>
		public MDCObjectUnifiedSearchCriteria SavedQueryData;
		public MCode ShortcutData;
		public MDCObjectVersionInfo RootVersion;
		/// <summary>
		/// The lists start empty rather than null, so the writers' foreach loops and the list
		/// readers can use them right away.
		/// </summary>
		public System.Collections.Generic.IList<MDCObjectNoteInfo> Notes = new System.Collections.Generic.List<MDCObjectNoteInfo>();

		public System.Collections.Generic.IList<MDCObjectRenditionInfo> Renditions =
			new System.Collections.Generic.List<MDCObjectRenditionInfo>();

		public System.Collections.Generic.IList<MDCObjectLinkInfo> Links = new System.Collections.Generic.List<MDCObjectLinkInfo>();

		public MDCObjectInfo() {
			InitializeSpecificFields();
		}

		// CopyConstructor
		public MDCObjectInfo(MDCObjectInfo toCopy) : base(toCopy) {
			// Same runtime-type copy as IndexCard, so each field type needs a constructor taking
			// an instance of itself.
			if (toCopy.SavedQueryData != null)
				SavedQueryData = (MDCObjectUnifiedSearchCriteria) System.Activator.CreateInstance(
					toCopy.SavedQueryData.GetType(), new object[] {toCopy.SavedQueryData});
			else
				SavedQueryData = null;
			if (toCopy.ShortcutData != null)
				ShortcutData = (MCode) System.Activator.CreateInstance(toCopy.ShortcutData.GetType(),
					new object[] {toCopy.ShortcutData});
			else
				ShortcutData = null;
			// List<T>(IEnumerable) builds a new list that holds the same note objects, so changing
			// a note through the copy also changes it in the source. Adding or removing items in
			// one list does not affect the other.
			Notes = new System.Collections.Generic.List<MDCObjectNoteInfo>(toCopy.Notes);
			if (toCopy.RootVersion != null)
				RootVersion = (MDCObjectVersionInfo) System.Activator.CreateInstance(toCopy.RootVersion.GetType(),
					new object[] {toCopy.RootVersion});
			else
				RootVersion = null;
			Renditions = new System.Collections.Generic.List<MDCObjectRenditionInfo>(toCopy.Renditions);
			Links = new System.Collections.Generic.List<MDCObjectLinkInfo>(toCopy.Links);
		}

		//Generic service methods redefinition
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/** ----- XML Serialization section ----- */

		//Read XML representation
		public override void ReadFromXML(DeserializationContext context) {
			var start = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return;

			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == start &&
				    context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else {
					if (context.XmlTextReader.Depth < start) break;
				}
			}
		}

		// Read XML representation part
		// returns true if the first elem was recognized
		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Base tags, including indexCard, are tried before the six names below.
			if (base.ReadFromXMLElem(context)) return true;
			var elemName = context.XmlTextReader.Name;
			switch (elemName) {
				case "savedQueryData":
					SavedQueryData =
						(MDCObjectUnifiedSearchCriteria) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,
							typeof(MDCObjectUnifiedSearchCriteria));
					return true;
				case "shortcutData":
					ShortcutData = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				// The container tag is matched here, and the helper reads items named note into
				// the existing list, adding to whatever it already holds.
				case "notes":
					ZalmeZa.Tools.ListTools<MDCObjectNoteInfo>.ReadListInElement(Notes, context, "note",
						typeof(MDCObjectNoteInfo));
					return true;
				case "rootVersion":
					RootVersion =
						(MDCObjectVersionInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectVersionInfo));
					return true;
				case "renditions":
					ZalmeZa.Tools.ListTools<MDCObjectRenditionInfo>.ReadListInElement(Renditions, context, "rendition",
						typeof(MDCObjectRenditionInfo));
					return true;
				case "links":
					ZalmeZa.Tools.ListTools<MDCObjectLinkInfo>
						.ReadListInElement(Links, context, "link", typeof(MDCObjectLinkInfo));
					return true;
				default: return false;
			}
		}

		//Write XML representation
		public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectInfo");
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		//Write XML representation part
		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			// Writing order is savedQueryData, shortcutData, notes, rootVersion, renditions,
			// links; the readers use a switch on names and do not depend on this order.
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(SavedQueryData, context, "savedQueryData",
				typeof(MDCObjectUnifiedSearchCriteria));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(ShortcutData, context, "shortcutData", typeof(MCode));
			// The notes element is written even when the list is empty, giving an empty container
			// rather than leaving the element out.
			context.XmlTextWriter.WriteStartElement("notes");
			foreach (var item in Notes) {
				// defaultType is the list's declared type, so each item gets sdstype only when it
				// is a subclass.
				item.WriteToXML(context, "note", typeof(MDCObjectNoteInfo));
			}

			context.XmlTextWriter.WriteEndElement();
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(RootVersion, context, "rootVersion", typeof(MDCObjectVersionInfo));
			context.XmlTextWriter.WriteStartElement("renditions");
			foreach (var item in Renditions) {
				item.WriteToXML(context, "rendition", typeof(MDCObjectRenditionInfo));
			}

			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("links");
			foreach (var item in Links) {
				item.WriteToXML(context, "link", typeof(MDCObjectLinkInfo));
			}

			context.XmlTextWriter.WriteEndElement();
		}

		/** ----- JSON Serialization section ----- */

		// Write JSON representation
		public override void WriteToJSON(SerializationContext context, System.Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		// Write JSON representation
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectInfo");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		// Write JSON representation part
		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(SavedQueryData, context, "savedQueryData",
				typeof(MDCObjectUnifiedSearchCriteria));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(ShortcutData, context, "shortcutData", typeof(MCode));
			// JSON lists are always written as arrays, possibly empty, under a property name; the
			// items use the unnamed WriteToJSON overload.
			context.JsonTextWriter.WritePropertyName("notes");
			context.JsonTextWriter.WriteStartArray();
			foreach (var item in Notes) {
				item.WriteToJSON(context, typeof(MDCObjectNoteInfo));
			}

			context.JsonTextWriter.WriteEndArray();
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(RootVersion, context, "rootVersion", typeof(MDCObjectVersionInfo));
			context.JsonTextWriter.WritePropertyName("renditions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var item in Renditions) {
				item.WriteToJSON(context, typeof(MDCObjectRenditionInfo));
			}

			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("links");
			context.JsonTextWriter.WriteStartArray();
			foreach (var item in Links) {
				item.WriteToJSON(context, typeof(MDCObjectLinkInfo));
			}

			context.JsonTextWriter.WriteEndArray();
		}

		//Read JSON representation
		public override void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		// Read JSON representation part
		// returns true if the first elem was recognized
		protected override bool ReadFromJSONElem(DeserializationContext context) {
			// Falls through to this class's names only after the index-card level and its bases
			// decline the property.
			if (base.ReadFromJSONElem(context)) return true;
			var elemName = context.JsonTextReader.Value.ToString();
			switch (elemName) {
				case "savedQueryData":
					// Object-valued properties need this Read to reach the value; list properties
					// below are handed over while still on the name.
					context.JsonTextReader.Read();
					SavedQueryData =
						(MDCObjectUnifiedSearchCriteria) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context,
							typeof(MDCObjectUnifiedSearchCriteria));
					return true;
				case "shortcutData":
					context.JsonTextReader.Read();
					ShortcutData = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "notes":
					// The item name is passed here too, although JSON arrays carry no tag per
					// item.
					ZalmeZa.Tools.ListTools<MDCObjectNoteInfo>.ReadListInJsonElement(Notes, context, "note",
						typeof(MDCObjectNoteInfo));
					return true;
				case "rootVersion":
					context.JsonTextReader.Read();
					RootVersion =
						(MDCObjectVersionInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectVersionInfo));
					return true;
				case "renditions":
					ZalmeZa.Tools.ListTools<MDCObjectRenditionInfo>.ReadListInJsonElement(Renditions, context, "rendition",
						typeof(MDCObjectRenditionInfo));
					return true;
				case "links":
					ZalmeZa.Tools.ListTools<MDCObjectLinkInfo>
						.ReadListInJsonElement(Links, context, "link", typeof(MDCObjectLinkInfo));
					return true;
				default: return false;
			}
		}

		/// <summary>
		/// Starting at RootVersion, it moves repeatedly to the first child whose type is major or
		/// minor and stops at a version with no such child. For example, a root with children
		/// [other, minor A] and A holding [major B] returns B. RootVersion must be set, or
		/// curVer.Versions throws.
		/// </summary>
		public MDCObjectVersionInfo GetLastVersionInfo() {
			var curVer = RootVersion;
			bool found;
			do {
				found = false;
				// Only the first matching child is followed, so sibling branches after it are
				// never visited.
				foreach (var subVer in curVer.Versions) {
					if (subVer.VersionType == MDCObjectVersionData.VERSIONTYPE_MAJOR ||
					    subVer.VersionType == MDCObjectVersionData.VERSIONTYPE_MINOR) {
						found = true;
						curVer = subVer;
						break;
					}
				}
			} while (found);

			// If the root has no major or minor child, the root itself is returned.
			return curVer;
		}

		/// <summary>
		/// Unlike the private helper, this never returns null: a code missing from the tree is
		/// reported as a BadAPIUsageServiceException.
		/// </summary>
		public MDCObjectVersionInfo GetVersionInfo(MCode versionCode) {
			var ret = GetVersionInfoAux(RootVersion, versionCode);
			if (ret == null)
				throw new BadAPIUsageServiceException("version inconnue");
			return (ret);
		}

		private MDCObjectVersionInfo GetVersionInfoAux(MDCObjectVersionInfo versionInfo, MCode versionCode) {
			// Compares the Code values of the MCode objects, not the MCode references, so two
			// separate MCode instances with equal codes match.
			if (versionInfo.Code.Code == versionCode.Code)
				return versionInfo;
			// Depth-first in list order, so when codes repeat the first match found in pre-order
			// wins.
			foreach (var subVersion in versionInfo.Versions) {
				var ret = GetVersionInfoAux(subVersion, versionCode);
				if (ret != null)
					return ret;
			}

			return null;
		}

		/// <summary>
		/// The object-level Renditions list is checked before any version's renditions, so on a
		/// duplicate code the top-level entry wins.
		/// </summary>
		public MDCObjectRenditionInfo GetRenditionInfo(MCode renditionCode) {
			foreach (var rendition in Renditions) {
				if (renditionCode.Code == rendition.Code.Code)
					return (rendition);
			}

			// Falls back to searching the whole version tree from RootVersion; a code found
			// nowhere raises BadAPIUsageServiceException.
			var ret = GetRenditionInfoAux(RootVersion, renditionCode);
			if (ret == null)
				throw new BadAPIUsageServiceException("rendition iconnue");
			return (ret);
		}

		/// <summary>
		/// Checks this version's own renditions before going into its sub-versions, so a match on a
		/// higher version wins over a deeper one.
		/// </summary>
		private MDCObjectRenditionInfo GetRenditionInfoAux(MDCObjectVersionInfo versionInfo, MCode renditionCode) {
			foreach (var rendition in versionInfo.Renditions) {
				if (renditionCode.Code == rendition.Code.Code)
					return (rendition);
			}

			foreach (var subVersion in versionInfo.Versions) {
				var ret = GetRenditionInfoAux(subVersion, renditionCode);
				if (ret != null)
					return ret;
			}

			return null;
		}
	}

	///Serializable class definition

	[System.Serializable]


	public class MDCObjectFullInfo : MDCObjectInfo {
		/// <summary>
		/// These four object fields may be null and are copied and serialised like the single
		/// fields of the base classes.
		/// </summary>
		public MDCObjectFullTextHitInfo FulltextHitInfo;
		public MDCObjectPathInfo PathInfo;
		public MDCObjectRetentionInfo RetentionInfo;
		public MDCObjectLTAInfo LtaInfo;
		/// <summary>
		/// The container and each item in it share the same name, replaced, in both XML and JSON.
		/// </summary>
		public System.Collections.Generic.IList<MDCObjectReplaceInfo> Replaced = new System.Collections.Generic.List<MDCObjectReplaceInfo>();

		public MDCObjectFullInfo() {
			InitializeSpecificFields();
		}

		// CopyConstructor
		public MDCObjectFullInfo(MDCObjectFullInfo toCopy) : base(toCopy) {
			// Needs a constructor on each runtime type taking an instance of that type, as in the
			// base classes.
			if (toCopy.FulltextHitInfo != null)
				FulltextHitInfo = (MDCObjectFullTextHitInfo) System.Activator.CreateInstance(
					toCopy.FulltextHitInfo.GetType(), new object[] {toCopy.FulltextHitInfo});
			else
				FulltextHitInfo = null;
			if (toCopy.PathInfo != null)
				PathInfo = (MDCObjectPathInfo) System.Activator.CreateInstance(toCopy.PathInfo.GetType(),
					new object[] {toCopy.PathInfo});
			else
				PathInfo = null;
			if (toCopy.RetentionInfo != null)
				RetentionInfo = (MDCObjectRetentionInfo) System.Activator.CreateInstance(
					toCopy.RetentionInfo.GetType(), new object[] {toCopy.RetentionInfo});
			else
				RetentionInfo = null;
			if (toCopy.LtaInfo != null)
				LtaInfo = (MDCObjectLTAInfo) System.Activator.CreateInstance(toCopy.LtaInfo.GetType(),
					new object[] {toCopy.LtaInfo});
			else
				LtaInfo = null;
			// A new list holding the same replace-info objects as the source, as with the
			// inherited lists.
			Replaced = new System.Collections.Generic.List<MDCObjectReplaceInfo>(toCopy.Replaced);
		}

		//Generic service methods redefinition
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/** ----- XML Serialization section ----- */

		//Read XML representation
		public override void ReadFromXML(DeserializationContext context) {
			// Same loop as the base classes; virtual dispatch sends each child to this class's
			// ReadFromXMLElem first.
			var start = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return;

			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == start &&
				    context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else {
					if (context.XmlTextReader.Depth < start) break;
				}
			}
		}

		// Read XML representation part
		// returns true if the first elem was recognized
		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// The whole base chain down to MDCObjectShortInfo is tried before the five names
			// below.
			if (base.ReadFromXMLElem(context)) return true;
			var elemName = context.XmlTextReader.Name;
			switch (elemName) {
				case "fulltextHitInfo":
					FulltextHitInfo =
						(MDCObjectFullTextHitInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,
							typeof(MDCObjectFullTextHitInfo));
					return true;
				case "pathInfo":
					PathInfo =
						(MDCObjectPathInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectPathInfo));
					return true;
				case "retentionInfo":
					RetentionInfo =
						(MDCObjectRetentionInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectRetentionInfo));
					return true;
				case "ltaInfo":
					LtaInfo =
						(MDCObjectLTAInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectLTAInfo));
					return true;
				// The container and its items are both named replaced, so the helper is told to
				// read items with that same tag.
				case "replaced":
					ZalmeZa.Tools.ListTools<MDCObjectReplaceInfo>.ReadListInElement(Replaced, context, "replaced",
						typeof(MDCObjectReplaceInfo));
					return true;
				default: return false;
			}
		}

		//Write XML representation
		public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectFullInfo");
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		//Write XML representation part
		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(FulltextHitInfo, context, "fulltextHitInfo",
				typeof(MDCObjectFullTextHitInfo));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(PathInfo, context, "pathInfo", typeof(MDCObjectPathInfo));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(RetentionInfo, context, "retentionInfo", typeof(MDCObjectRetentionInfo));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(LtaInfo, context, "ltaInfo", typeof(MDCObjectLTAInfo));
			// Written even when empty, like notes, renditions and links.
			context.XmlTextWriter.WriteStartElement("replaced");
			foreach (var item in Replaced) {
				item.WriteToXML(context, "replaced", typeof(MDCObjectReplaceInfo));
			}

			context.XmlTextWriter.WriteEndElement();
		}

		/** ----- JSON Serialization section ----- */

		// Write JSON representation
		public override void WriteToJSON(SerializationContext context, System.Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		// Write JSON representation
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectFullInfo");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		// Write JSON representation part
		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(FulltextHitInfo, context, "fulltextHitInfo",
				typeof(MDCObjectFullTextHitInfo));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(PathInfo, context, "pathInfo", typeof(MDCObjectPathInfo));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(RetentionInfo, context, "retentionInfo", typeof(MDCObjectRetentionInfo));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(LtaInfo, context, "ltaInfo", typeof(MDCObjectLTAInfo));
			// The name and the array are written even when the list is empty, so the JSON always
			// has a replaced property.
			context.JsonTextWriter.WritePropertyName("replaced");
			context.JsonTextWriter.WriteStartArray();
			foreach (var item in Replaced) {
				item.WriteToJSON(context, typeof(MDCObjectReplaceInfo));
			}

			context.JsonTextWriter.WriteEndArray();
		}

		//Read JSON representation
		public override void ReadFromJSON(DeserializationContext context) {
			// Same loop as the base classes; unknown properties are skipped with their whole
			// value.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		// Read JSON representation part
		// returns true if the first elem was recognized
		protected override bool ReadFromJSONElem(DeserializationContext context) {
			// The reader is on a property name when this is called, and the call order across
			// levels goes from the deepest base up to here.
			if (base.ReadFromJSONElem(context)) return true;
			var elemName = context.JsonTextReader.Value.ToString();
			switch (elemName) {
				case "fulltextHitInfo":
					context.JsonTextReader.Read();
					FulltextHitInfo =
						(MDCObjectFullTextHitInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context,
							typeof(MDCObjectFullTextHitInfo));
					return true;
				case "pathInfo":
					context.JsonTextReader.Read();
					PathInfo =
						(MDCObjectPathInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectPathInfo));
					return true;
				case "retentionInfo":
					context.JsonTextReader.Read();
					RetentionInfo =
						(MDCObjectRetentionInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectRetentionInfo));
					return true;
				case "ltaInfo":
					context.JsonTextReader.Read();
					LtaInfo =
						(MDCObjectLTAInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectLTAInfo));
					return true;
				// No Read first, as with the inherited list properties; the list helper starts on
				// the property name.
				case "replaced":
					ZalmeZa.Tools.ListTools<MDCObjectReplaceInfo>.ReadListInJsonElement(Replaced, context, "replaced",
						typeof(MDCObjectReplaceInfo));
					return true;
				default: return false;
			}
		}
	}
}
