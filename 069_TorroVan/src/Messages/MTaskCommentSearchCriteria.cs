/*
 * Carries the filter values for a task-comment search: an optional task code, an optional author
 * code, and optional lower and upper bounds on creation and last-update dates, added on top of the
 * fields of MSearchCriteria. Every serialization path calls the base class first and then handles
 * these six fields. As a result, base output comes before these elements, and base tag names win
 * when reading. XML reading walks the child elements of the current node and dispatches each one
 * by tag name. JSON reading walks property tokens up to the closing EndObject and skips unknown
 * ones. The copy constructor builds new MCode instances, so a copy does not share code objects
 * with its source.
 */
namespace TorroVan.Messages
{	/// This "search criteria" class is intended to provide the caller with an overall
	/// exact search feature on historical data and/or sort capacity.
	/// Check and filter are done on server and data, not done on client.
	/// 
	/// For non existence, use minimal (inclusive) and maximal (exclusive) bound in a 
	///  'impossible combinaison', as using small and smaller, or using high and later.
	/// In all other case, you will ask for an exact match, not a range, with the data
	///  inclusive in the bound.
	/// In you a field not null, and a filter on MinFiche of 1 and Fiche of 2 is applied,
	///  no data will be returned as 2 is not greater or equal to 1, a partial search
	///  filter is to be written explicitly.
	///  
	/// The sort order and limits are exterior to the filter itself.
	[global::System.Serializable()]
	public class MTaskCommentSearchCriteria : MSearchCriteria
	{
		#region SORTING
		/// <summary>
		/// These are the sort column keys, and ALL_SORTING_SORTCOLUMN gathers the same four in this
		/// order. None of them is written or read by the serialization below, which covers only the
		/// filter fields.
		/// </summary>
		public const string SORTING_SORTCOLUMN_AUTHOR = "AUTHOR";
		public const string SORTING_SORTCOLUMN_TASK = "TASK";
		public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
		public const string SORTING_SORTCOLUMN_LAST_UPDATE_DATE = "LUPDATE";
		#endregion
		/// <summary>
		/// This is an instance field, built by its initializer for every object, copies included.
		/// The copy constructor and the readers never touch it, so it keeps the four keys unless a
		/// caller changes it.
		/// </summary>
		public string[] ALL_SORTING_SORTCOLUMN = new string[]{SORTING_SORTCOLUMN_AUTHOR, SORTING_SORTCOLUMN_TASK, SORTING_SORTCOLUMN_CREATION_DATE, SORTING_SORTCOLUMN_LAST_UPDATE_DATE};
		
		#region DATA
		/// <summary>
		/// Each of these is replaced wholesale when the matching "task" or "author" element or
		/// property is read.
		/// </summary>
		public MCode Task;
		public MCode Author;
		/// <summary>
		/// Each bound is read and written on its own, so a minimum can be set without its maximum.
		/// </summary>
		public System.Nullable<System.DateTime> MinCreationDate;
		public System.Nullable<System.DateTime> MaxCreationDate;
		public System.Nullable<System.DateTime> MinLastUpdateDate;
		public System.Nullable<System.DateTime> MaxLastUpdateDate;
		#endregion
		
		#region CONSTRUCTOR
		public MTaskCommentSearchCriteria()
			: base()
		{
			// The body is empty for this class. It runs after base(), so the base part is set up
			// first.
			this.InitializeSpecificFields();
		}
		
		/// <summary>
		/// toCopy must not be null; at the latest, reading toCopy.Task throws
		/// NullReferenceException. base(toCopy) copies the inherited fields before the lines below
		/// run.
		/// </summary>
		public MTaskCommentSearchCriteria(MTaskCommentSearchCriteria toCopy)
			: base(toCopy)
		{															
			// Activator.CreateInstance calls a constructor of the source's runtime type that
			// accepts the source. A subclass of MCode is therefore rebuilt as that subclass, and
			// the copy gets its own instance instead of sharing the reference. A null code stays
			// null.
			this.Task = (toCopy.Task == null) ? null : (MCode)global::System.Activator.CreateInstance(toCopy.Task.GetType(), toCopy.Task);
			this.Author = (toCopy.Author == null) ? null : (MCode)global::System.Activator.CreateInstance(toCopy.Author.GetType(), toCopy.Author);
			// Nullable<DateTime> is a value type, so plain assignment already gives an independent
			// copy.
			this.MinCreationDate = toCopy.MinCreationDate;
			this.MaxCreationDate = toCopy.MaxCreationDate;
			this.MinLastUpdateDate = toCopy.MinLastUpdateDate;
			this.MaxLastUpdateDate = toCopy.MaxLastUpdateDate;
			
		}
		
		#endregion
		
		#region INITIALIZATION
		
		public override void Initialize()
		{
			// The base runs first, then this level. InitializeSpecificFields is private, so each
			// class in the chain runs its own version. Because that body is empty here, Initialize
			// leaves Task, Author and the dates as they are.
			base.Initialize();
			
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		#endregion
				

		
		#region SERIALIZATION
				
		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// This is the depth of the current element's children. Example: a root element at
			// depth 0 gives currentDepth 1, so <task> at depth 1 is dispatched, and the closing
			// root tag at depth 0 ends the loop.
			int currentDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing element has no children and no end tag, so reading on would walk into
			// the parent's content.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				// Only element starts at child depth are dispatched. Text, end tags and anything
				// deeper fall to the else branch and are passed over, including the inner nodes of
				// a tag that was left unconsumed.
				if (context.XmlTextReader.Depth == currentDepth && 
					context.XmlTextReader.NodeType == global::System.Xml.XmlNodeType.Element)
				{
					// The tag name is pushed onto the error bag while the element is read, so the
					// unknown-tag warning is added under that name. The matching PopContext
					// follows in both cases.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					
					if (!this.ReadFromXMLElem(context))					
						context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else
				{
					// Dropping below child depth means the reader has reached this element's end
					// tag, and the method returns with the reader on it.
					if (context.XmlTextReader.Depth < currentDepth)
						break;
				}
			}
		}
		
		/// <summary>
		/// Returns true when the tag was consumed. The base class is asked first, so a base tag
		/// sharing a name with one here would be handled there. Unknown names return false, which
		/// makes ReadFromXML log a warning. Element order in the input does not matter, because
		/// dispatch is by name.
		/// </summary>
		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) // le parent class a detecté le tag
				return true;
			else if (context.XmlTextReader.Name == "task")
			{
				// If the helper returns a non-null object that is not an MCode, this cast throws
				// InvalidCastException.
				this.Task = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			else if (context.XmlTextReader.Name == "author")
			{
				this.Author = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
			}
			else if (context.XmlTextReader.Name == "minCreationDate")
			{
				this.MinCreationDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
			}
			else if (context.XmlTextReader.Name == "maxCreationDate")
			{
				this.MaxCreationDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
			}
			else if (context.XmlTextReader.Name == "minLastUpdateDate")
			{
				this.MinLastUpdateDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
			}
			else if (context.XmlTextReader.Name == "maxLastUpdateDate")
			{
				this.MaxLastUpdateDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
			}
			return false;
		}
		
		
		/// <summary>
		/// Without an override, the fixed name below is used, including for subclasses that do not
		/// override this method.
		/// </summary>
		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) 
		{
			if (rootTagOverride != null)			
				context.XmlTextWriter.WriteStartElement(rootTagOverride);			
			else						
				context.XmlTextWriter.WriteStartElement("MTaskCommentSearchCriteria"); 			
						
			// Writes the short runtime type name only when it differs from defaultType; a null
			// defaultType writes no attribute. The attribute must come before WriteToXMLElem,
			// because XmlWriter rejects attributes once child content has been written.
			if (defaultType != null && !defaultType.Equals(this.GetType()))			
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);			

			this.WriteToXMLElem(context);
		
			context.XmlTextWriter.WriteEndElement();
			
		}
		
		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) 
		{
			// Base elements come first, then task, author, and the four date bounds in this order.
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Task, context, "task", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Author, context, "author", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.MinLastUpdateDate, context, "minLastUpdateDate");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.MaxLastUpdateDate, context, "maxLastUpdateDate");
		} 
		
		/// <summary>
		/// Writes an unnamed object, usable as an array item or a top-level value. The overload
		/// below writes a property name first, so it needs an open enclosing object.
		/// </summary>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			// When present, sdstype is the first property of the object.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		} 
		
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MTaskCommentSearchCriteria");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		} 
		
		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) 
		{
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Task, context, "task", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Author, context, "author", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.MinLastUpdateDate, context, "minLastUpdateDate");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.MaxLastUpdateDate, context, "maxLastUpdateDate");
		} 
		
		
		/// <summary>
		/// Expects the reader on this object's StartObject or its first property; StartObject
		/// matches neither case and is stepped over by the Read at the bottom. Returns with the
		/// reader on this object's EndObject.
		/// </summary>
		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			// prepared for nested object
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					// JsonReader.Skip on a property name steps over its whole value, nested
					// objects included. It leaves the reader on the value's last token, so the
					// Read below reaches the next property.
					if (!this.ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		
		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			
			// Value holds the property name here, because ReadFromJSON only calls this on a
			// PropertyName token. Matching is exact and case-sensitive.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "task":
					// The MCode cases step onto the value before calling the helper, whereas the
					// date cases below hand the reader to their helper still on the property name.
					context.JsonTextReader.Read();
					this.Task = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "author":
					context.JsonTextReader.Read();
					this.Author = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "minCreationDate":
				{
					this.MinCreationDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "maxCreationDate":
				{
					this.MaxCreationDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "minLastUpdateDate":
				{
					this.MinLastUpdateDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "maxLastUpdateDate":
				{
					this.MaxLastUpdateDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				default:
					return false;
			}
		}
		#endregion

	}
}
