/*
 * Defines four messages: a full link with a target summary and a category, a rendition, a
 * rendition that also carries binary content, and a full-text search hit. Each one converts itself
 * to and from XML and JSON through the readers and writers held by the context. Each public read
 * method walks the message's outer element or object and passes every direct child tag or property
 * name to a protected per-field method. A subclass's per-field methods call the base first, so
 * inherited fields are read and written before the subclass's own fields. Copy constructors
 * rebuild nested messages from their runtime type, and writers add an "sdstype" marker when the
 * runtime type differs from the expected one.
 */
namespace TorroVan.Messages
{
	using System;
	using TorroVan.LowLevel;
	using TorroVan.Types;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using System.Xml;

	/// <summary>
	/// Extends the base link info with a target object summary and a link category. The base part
	/// of every read, write and copy is delegated to MDCObjectBaseLinkInfo before these two fields
	/// are handled.
	/// </summary>
	[Serializable]
	public class MDCObjectFullLinkInfo : MDCObjectBaseLinkInfo
	{
		public MDCObjectShortInfo ToObject;
		public MLinkCategoryInfo Category;
		public MDCObjectFullLinkInfo()
		{
			InitializeSpecificFields();
		}
		public MDCObjectFullLinkInfo(MDCObjectFullLinkInfo toCopy) : base(toCopy)
		{
			// Activator.CreateInstance is given the runtime type and the source object, so it
			// calls that type's one-argument constructor. A subclass instance is therefore cloned
			// as that subclass rather than cut down to MDCObjectShortInfo. A runtime type with no
			// matching constructor throws MissingMethodException here.
			this.ToObject = toCopy.ToObject == null ? null: (MDCObjectShortInfo) System.Activator.CreateInstance(toCopy.ToObject.GetType(), toCopy.ToObject);
			this.Category = toCopy.Category == null ? null: (MLinkCategoryInfo) System.Activator.CreateInstance(toCopy.Category.GetType(), toCopy.Category);
		}
		/// <summary>
		/// Resets the base class first and then this class's own fields. That order lets the
		/// specific part overwrite anything the base set, though it currently sets nothing.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		public override void ReadFromXML(DeserializationContext context)
		{
			// The reader sits on this object's start tag, so its direct children are one level
			// deeper. Example: for a start tag at depth 2, children are dispatched at depth 3, and
			// the loop ends when the end tag at depth 2 is reached.
			int localDepth = context.XmlTextReader.Depth + 1;
			// An empty element such as <category/> has no end tag. Reading on would move into
			// sibling content, so the method returns at once and leaves the fields unchanged.
			if(context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();
				// Only element nodes at direct-child depth are dispatched. Text, whitespace and
				// deeper nodes left unread by a helper (such as the children of an unknown tag)
				// fall through both branches and are passed over.
				if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so that any warning raised while reading this child
					// is recorded under its path. The pop afterwards keeps the error context stack
					// balanced for the next sibling.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
					{
						// An unknown tag does not stop the read. It is recorded as a warning, and
						// its content is skipped by the depth check on later iterations.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < localDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// The base class gets first claim on each tag name, and only unclaimed names are checked
		/// here. Returning false means no class in the chain knows the tag, which ReadFromXML
		/// reports as a warning.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if(base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch(context.XmlTextReader.Name)
			{
				case "toObject":
					// The helper's result is cast to the field's declared type. A result of an
					// incompatible type would throw InvalidCastException here.
					this.ToObject = (MDCObjectShortInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectShortInfo));
					return true;
				case "category":
					this.Category = (MLinkCategoryInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MLinkCategoryInfo));
					return true;
			}
			return false;
		}
		/// <summary>
		/// The element is named by rootTagOverride when one is given, otherwise by the class name.
		/// The sdstype attribute must be written before WriteToXMLElem, because an XmlWriter
		/// rejects attributes once child content has started.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDCObjectFullLinkInfo");
			}
			// Example: when the expected type is MDCObjectBaseLinkInfo but the object is this
			// class, sdstype="MDCObjectFullLinkInfo" is added. A null defaultType never adds the
			// marker.
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				 context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// Base fields are written first, then toObject and category. The element order produced
		/// here therefore matches the order in which the read chain claims tags.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.ToObject, context, "toObject", typeof(MDCObjectShortInfo));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Category, context, "category", typeof(MLinkCategoryInfo));
		}
		/// <summary>
		/// Writes an unnamed object. The JSON writer must already be at a point where a value is
		/// allowed, such as after a property name or inside an array.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				// The sdstype marker becomes the first property of the object, ahead of every
				// field.
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/// <summary>
		/// Writes a property name before the object, so the JSON writer must be inside an enclosing
		/// object when this overload is called.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDCObjectFullLinkInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.ToObject, context, "toObject", typeof(MDCObjectShortInfo));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Category, context, "category", typeof(MLinkCategoryInfo));
		}
		/// <summary>
		/// Loops until this object's EndObject. On a property name that no class in the chain
		/// claims, Skip moves to the last token of that property's value, and the Read at the end
		/// of the loop then moves past it. Each per-field reader must likewise leave the reader on
		/// its value's last token. Otherwise a nested EndObject would end this loop early.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		/// <summary>
		/// This is only called while the reader is on a PropertyName token, so Value holds the
		/// property name. Any other token with a null Value would make ToString throw.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
			{
				return true;
			}
			switch((context.JsonTextReader.Value).ToString())
			{
				case "toObject":
					// The Read steps from the property name onto the start of its value before the
					// nested message is read. The date and optional-value helpers elsewhere are
					// called without this step.
					context.JsonTextReader.Read();
					this.ToObject = (MDCObjectShortInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MDCObjectShortInfo));
					return true;
				case "category":
					context.JsonTextReader.Read();
					this.Category = (MLinkCategoryInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MLinkCategoryInfo));
					return true;
			}
			return false;
		}
		}

	/// <summary>
	/// This is the root of the rendition chain, so it makes no base calls. Its virtual methods are
	/// the points that MDCObjectFullRenditionInfo overrides to add its binary field.
	/// </summary>
	[Serializable]
	public class MDCObjectRenditionInfo : IMessage
	{
		public MCode Code;
		/// <summary>
		/// A non-nullable DateTime. If no date tag or property is read, it keeps default(DateTime).
		/// </summary>
		public System.DateTime Date;
		public MBinaryContentInfo BinaryInfo;
		public MDCObjectRenditionInfo()
		{
			InitializeSpecificFields();
		}
		public MDCObjectRenditionInfo(MDCObjectRenditionInfo toCopy)
		{
			this.Code = toCopy.Code == null ? null: (MCode) System.Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code);
			this.Date = toCopy.Date;
			this.BinaryInfo = toCopy.BinaryInfo == null ? null: (MBinaryContentInfo) System.Activator.CreateInstance(toCopy.BinaryInfo.GetType(), toCopy.BinaryInfo);
		}
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int localDepth = context.XmlTextReader.Depth + 1;
			if(context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < localDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// The three tag names map one to one onto the three fields. Any other name returns false
		/// so that a subclass or the caller can handle it.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "code":
					this.Code = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "date":
					this.Date = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "binaryInfo":
					this.BinaryInfo = (MBinaryContentInfo) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentInfo));
					return true;
			}
			return false;
		}
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDCObjectRenditionInfo");
			}
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				 context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
			// The date is passed to the mandatory writer even when it was never assigned. In that
			// case it holds default(DateTime).
			ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.BinaryInfo, context, "binaryInfo", typeof(MBinaryContentInfo));
		}
		public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDCObjectRenditionInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.BinaryInfo, context, "binaryInfo", typeof(MBinaryContentInfo));
		}
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch((context.JsonTextReader.Value).ToString())
			{
				case "code":
					context.JsonTextReader.Read();
					this.Code = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "date":
					// Unlike code and binaryInfo, no Read happens first, so the date helper is
					// given the reader still on the property name.
					this.Date = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "binaryInfo":
					context.JsonTextReader.Read();
					this.BinaryInfo = (MBinaryContentInfo) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentInfo));
					return true;
			}
			return false;
		}
		}

	/// <summary>
	/// Adds a binary payload to the rendition. Code, date and binaryInfo are still handled by the
	/// base methods before the binary field.
	/// </summary>
	[Serializable]
	public class MDCObjectFullRenditionInfo : MDCObjectRenditionInfo
	{
		/// <summary>
		/// Binary is created at construction because both read paths give the existing instance to
		/// the helper instead of assigning a returned value.
		/// </summary>
		public BinaryData Binary = new BinaryData();
		public MDCObjectFullRenditionInfo()
		{
			InitializeSpecificFields();
		}
		public MDCObjectFullRenditionInfo(MDCObjectFullRenditionInfo toCopy) : base(toCopy)
		{
			this.Binary = toCopy.Binary;
		}
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		/// <summary>
		/// The loop matches the base walk, but ReadFromXMLElem here dispatches first to the base
		/// fields and then to the binary tag.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int localDepth = context.XmlTextReader.Depth + 1;
			if(context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < localDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// The inherited code, date and binaryInfo tags are tried first. Only a tag the base
		/// rejects is compared against binary.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if(base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch(context.XmlTextReader.Name)
			{
				case "binary":
					// The helper receives this.Binary to fill and returns nothing to assign.
					ZalmeZa.Tools.XMLTools.ReadBinaryDataInElement(this.Binary, context);
					return true;
			}
			return false;
		}
		public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDCObjectFullRenditionInfo");
			}
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				 context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// The binary element is written after all the base rendition fields.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteBinaryDataInElement(this.Binary, context, "binary");
		}
		public override void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDCObjectFullRenditionInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteBinaryDataInElement(this.Binary, context, "binary");
		}
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
			{
				return true;
			}
			switch((context.JsonTextReader.Value).ToString())
			{
				case "binary":
					// As with the date, no Read happens first: the binary helper is given the
					// reader on the property name and receives the existing Binary instance.
					ZalmeZa.Tools.JSONTools.ReadBinaryDataInElement(this.Binary, context);
					return true;
			}
			return false;
		}
		}

	/// <summary>
	/// Holds one full-text search hit: a full-text id, an optional score, an optional HTML snippet,
	/// and the version and rendition codes it refers to.
	/// </summary>
	[Serializable]
	public class MDCObjectFullTextHitInfo : IMessage
	{
		public MCode FulltextId;
		/// <summary>
		/// The score is nullable, so a hit can have no score. The optional decimal helpers are used
		/// on both read and write.
		/// </summary>
		public System.Nullable<decimal> Score;
		public string HtmlSnippet;
		public MCode Version;
		public MCode Rendition;
		public MDCObjectFullTextHitInfo()
		{
			InitializeSpecificFields();
		}
		public MDCObjectFullTextHitInfo(MDCObjectFullTextHitInfo toCopy)
		{
			// Each MCode is cloned through its runtime type's one-argument constructor. Score and
			// HtmlSnippet are assigned directly.
			this.FulltextId = toCopy.FulltextId == null ? null: (MCode) System.Activator.CreateInstance(toCopy.FulltextId.GetType(), toCopy.FulltextId);
			this.Score = toCopy.Score;
			this.HtmlSnippet = toCopy.HtmlSnippet;
			this.Version = toCopy.Version == null ? null: (MCode) System.Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version);
			this.Rendition = toCopy.Rendition == null ? null: (MCode) System.Activator.CreateInstance(toCopy.Rendition.GetType(), toCopy.Rendition);
		}
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int localDepth = context.XmlTextReader.Depth + 1;
			if(context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < localDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Five tag names map onto the five fields. Score and htmlSnippet use the optional-value
		/// helpers, and the three MCode fields use ReadCompatibleObject.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "fulltextId":
					this.FulltextId = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "score":
					this.Score = ZalmeZa.Tools.XMLTools.ReadOptionalDecimalInElement(context);
					return true;
				case "htmlSnippet":
					this.HtmlSnippet = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "version":
					this.Version = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "rendition":
					this.Rendition = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDCObjectFullTextHitInfo");
			}
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				 context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// Fields are written in declaration order: id, score, snippet, version, rendition.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.FulltextId, context, "fulltextId", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteOptionalDecimalInElement(this.Score, context, "score");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.HtmlSnippet, context, "htmlSnippet");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Version, context, "version", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Rendition, context, "rendition", typeof(MCode));
		}
		public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDCObjectFullTextHitInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.FulltextId, context, "fulltextId", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteOptionalDecimalInElement(this.Score, context, "score");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.HtmlSnippet, context, "htmlSnippet");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Version, context, "version", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Rendition, context, "rendition", typeof(MCode));
		}
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch((context.JsonTextReader.Value).ToString())
			{
				case "fulltextId":
					context.JsonTextReader.Read();
					this.FulltextId = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "score":
					// Score and htmlSnippet are read with the reader still on the property name,
					// while the three MCode fields first advance onto their value.
					this.Score = ZalmeZa.Tools.JSONTools.ReadOptionalDecimalInElement(context);
					return true;
				case "htmlSnippet":
					this.HtmlSnippet = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "version":
					context.JsonTextReader.Read();
					this.Version = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "rendition":
					context.JsonTextReader.Read();
					this.Rendition = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			return false;
		}
		}

}
