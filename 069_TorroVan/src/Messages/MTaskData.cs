/*
 * Holds the task fields shared by the task messages: three optional dates, a priority level, a
 * completion rate, an optional description and an optional relative recall. It implements IMessage
 * directly and exposes virtual read, write and per-element hooks; subclasses such as
 * MTaskCreateData override these hooks and call them first. XML reading walks the children of the
 * current element and dispatches each one by tag name through ReadFromXMLElem. JSON reading walks
 * property tokens up to EndObject through ReadFromJSONElem. Writing emits the seven fields in a
 * fixed order, after an optional sdstype marker naming the runtime subclass.
 */
namespace TorroVan.Messages
{	/// La structure des donnees d'une tache.
	/// Elle regroupe les donnees de type moyen terme, modifiables a l'initialisation et susceptibles de
	/// varier dans le temps.
	/// Ces donnees servent aussi bien a transmettre les propositions de creation ou de modification
	/// d'un ordre de tache que celles de compte-rendu et de recapitulatif.

	[global::System.Serializable()]
	public class MTaskData : TorroVan.LowLevel.IMessage
	{
		#region DEFINITIONS		

		/// Traduit le niveau de priorite tres faible.
		public static readonly int PRIORITY_VERY_LOW = -2;
		/// Traduit le niveau de priorite faible.
		public static readonly int PRIORITY_LOW = -1;
		/// Traduit le niveau de priorite normale.
		public static readonly int PRIORITY_NORMAL = 0;
		/// Traduit le niveau de priorite haute.
		public static readonly int PRIORITY_HIGH = 1;
		/// Traduit le niveau de priorite tres haute.
		public static readonly int PRIORITY_VERY_HIGH = 2;
		/// Taux d'avancement : 0%
		public static readonly int COMPLETE_PERCENT_0 = 0;
		/// Taux d'avancement : 25%
		public static readonly int COMPLETE_PERCENT_25 = 25;
		/// Taux d'avancement : 50%
		public static readonly int COMPLETE_PERCENT_50 = 50;
		/// Taux d'avancement : 75%
		public static readonly int COMPLETE_PERCENT_75 = 75;
		/// Taux d'avancement : 100%
		public static readonly int COMPLETE_PERCENT_100 = 100;


		#endregion
		#region DONNEES

		/// Date d'opportunite.
		public System.Nullable<System.DateTime> OpportunDate;

		/// Date d'alerte 1.
		public System.Nullable<System.DateTime> Limit1Date;

		/// Date d'alerte 2.
		public System.Nullable<System.DateTime> Limit2Date;

		/// Niveau de priorite.
		public int Priority;

		/// Taux d'avancement.
		public int Complete;

		/// Commentaire.
		public string Description;

		/// Alerte relative (si positionnee). Exprime en secondes avant l'alerte.
		public System.Nullable<int> Recall;

		#endregion
		#region CONSTRUCTOR
		/// <summary>
		/// Priority and Complete are plain ints with no initializer, so a new instance starts at 0,
		/// which equals PRIORITY_NORMAL and COMPLETE_PERCENT_0. The empty InitializeSpecificFields
		/// sets nothing else.
		/// </summary>
		public MTaskData()
		{
			this.InitializeSpecificFields();
		}
		
		/// <summary>
		/// toCopy must not be null. All seven fields are value types or an immutable string, so
		/// assignment leaves the copy independent of its source.
		/// </summary>
		public MTaskData(MTaskData toCopy)
		{
			this.OpportunDate = toCopy.OpportunDate;
			this.Limit1Date = toCopy.Limit1Date;
			this.Limit2Date = toCopy.Limit2Date;
			this.Priority = toCopy.Priority;
			this.Complete = toCopy.Complete;
			this.Description = toCopy.Description;
			this.Recall = toCopy.Recall;
			
		}
		
		#endregion
		
		#region INITIALIZATION
		
		/// <summary>
		/// This is virtual so that a call on a subclass runs the whole chain. Each level's private
		/// InitializeSpecificFields runs after its base.
		/// </summary>
		public virtual void Initialize()
		{
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
		}
		
		#endregion
		
		#region SERIALIZATION
				
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// This is the depth of this element's children. Example: an element at depth 2 gives
			// 3, so <priority> at depth 3 is dispatched, any of its content left unread at depth 4
			// is passed over, and the closing tag at depth 2 ends the loop.
			int currentDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing element has no children and no end tag, so the method returns at
			// once.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == currentDepth && 
					context.XmlTextReader.NodeType == global::System.Xml.XmlNodeType.Element)
				{
					// The tag name is the error-bag context while the element is read, and it is
					// popped whether or not the tag was known.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))					
						context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < currentDepth)
						break;
				}
			}
		}
		
		/// <summary>
		/// Returns true when the tag is one of the seven fields. Subclasses call this first and
		/// fall back to their own names when it returns false.
		/// </summary>
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)	
			{
				case "opportunDate":
				{
					this.OpportunDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "limit1Date":
				{
					this.Limit1Date = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "limit2Date":
				{
					this.Limit2Date = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "priority":
				{
					// Any int is accepted here; nothing in this class limits the value to the -2
					// to 2 priority levels or the 0 to 100 completion steps.
					this.Priority = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
					return true;
				}
				case "complete":
				{
					this.Complete = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
					return true;
				}
				case "description":
				{
					this.Description = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "recall":
				{
					this.Recall = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
					return true;
				}
				default:
					return false;
			}
		}
		
		
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) 
		{
			if (rootTagOverride != null)			
				context.XmlTextWriter.WriteStartElement(rootTagOverride);			
			else						
				context.XmlTextWriter.WriteStartElement("MTaskData"); 			
						
			// sdstype carries the short runtime type name only when it differs from defaultType,
			// for example an MTaskCreateData written where MTaskData is expected. It comes before
			// the children, because XmlWriter accepts attributes only before child content.
			if (defaultType != null && !defaultType.Equals(this.GetType()))			
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);			

			this.WriteToXMLElem(context);
		
			context.XmlTextWriter.WriteEndElement();
			
		}
		
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) 
		{
			// The order is fixed: the three dates, then priority, complete, description and
			// recall. Subclasses append their own elements after these.
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.OpportunDate, context, "opportunDate");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.Limit1Date, context, "limit1Date");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.Limit2Date, context, "limit2Date");
			// These are non-nullable ints, so they go through the mandatory writers, while the
			// nullable fields and the string use the optional ones.
			ZalmeZa.Tools.XMLTools.WriteMandatoryIntInElement(this.Priority, context, "priority");
			ZalmeZa.Tools.XMLTools.WriteMandatoryIntInElement(this.Complete, context, "complete");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.Description, context, "description");
			ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(this.Recall, context, "recall");
		} 
		
		/// <summary>
		/// Writes an unnamed object for array items or top-level values. The next overload prefixes
		/// a property name, so it needs an open enclosing object.
		/// </summary>
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		} 
		
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MTaskData");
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
		
		protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) 
		{
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.OpportunDate, context, "opportunDate");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.Limit1Date, context, "limit1Date");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.Limit2Date, context, "limit2Date");
			ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(this.Priority, context, "priority");
			ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(this.Complete, context, "complete");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.Description, context, "description");
			ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(this.Recall, context, "recall");
		} 
		
		
		/// <summary>
		/// Starts on StartObject or the first property. The loop ends on this object's EndObject,
		/// where the reader is left.
		/// </summary>
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			// prepared for nested object
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (!this.ReadFromJSONElem(context))
					{
						// Skip on a property name steps over its value, nested content included,
						// and stops on the value's last token, so the Read below reaches the next
						// property.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// Value holds the property name, and matching is exact and case-sensitive, so
			// "Priority" would return false and be skipped as unknown.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "opportunDate":
				{
					this.OpportunDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "limit1Date":
				{
					this.Limit1Date = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "limit2Date":
				{
					this.Limit2Date = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "priority":
				{
					this.Priority = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
					return true;
				}
				case "complete":
				{
					this.Complete = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
					return true;
				}
				case "description":
				{
					this.Description = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "recall":
				{
					this.Recall = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
					return true;
				}
				default:
					return false;
			}
		}
		#endregion

	}
}
