/*
 * Carries the filters of a search over LTA requests: an object code, an LTA id, a transfer id, a
 * type code, and optional creation and start date ranges, on top of the base class's generic
 * search criteria. It also defines the single sortable column code and three type codes. Public
 * read and write methods handle the enclosing XML element or JSON object and delegate each field
 * to a protected per-element method. That method runs the base class first, so inherited fields
 * come before these on output and take precedence on input.
 */
using System;

using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages
{
	[Serializable]
	public class MLTARequestSearchCriteria : MSearchCriteria
	{
		// Sort Column identifiers             : 
		public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
		// Available sortable columns          : 
		public string[] ALL_SORTING_SORTCOLUMN = new string[] { 
			  SORTING_SORTCOLUMN_CREATION_DATE
		 };

		// Type values
		public static readonly string TYPE_STORE = "S";
		public static readonly string TYPE_RESTORE = "R";
		public static readonly string TYPE_CHECK = "C";
		/// <summary>
		/// Lists the three type codes in the order store, restore, check.
		/// </summary>
		public static readonly string[] ALL_TYPE = new string[] { TYPE_STORE, TYPE_RESTORE, TYPE_CHECK };

		#region Internal Data
		// The object of the LTA Request.
		public MCode Object; 
		// The LTA Id of the LTA Request.
		public MLTAID LtaId; 
		// The transfer of the LTA Request.
		public MLTATransferID Transfer; 
		// The type of the LTA Request.
		public string Type; 
		// The minimum creation date of the LTA Request.
		public DateTime? MinCreationDate; 
		// The maximum creation date of the LTA Request.
		public DateTime? MaxCreationDate; 
		// The minimum start date of the LTA Request.
		public DateTime? MinStartDate; 
		// The maximum start date of the LTA Request.
		public DateTime? MaxStartDate; 
		#endregion
		
		#region Constructors
		public MLTARequestSearchCriteria()
			: base()
		{
			InitializeSpecificFields();
		}
		
		public MLTARequestSearchCriteria(MLTARequestSearchCriteria toCopy)
			: base(toCopy)
		{
			// The three identifier objects are cloned by their runtime types, so each needs a
			// constructor taking an instance of itself, as MLTATransferID(MLTATransferID)
			// provides, or Activator.CreateInstance throws; a null source stays null. Type and the
			// four nullable dates are copied by assignment.
			this.Object = toCopy.Object != null ? (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
			this.LtaId = toCopy.LtaId != null ? (MLTAID)Activator.CreateInstance(toCopy.LtaId.GetType(), toCopy.LtaId) : null;
			this.Transfer = toCopy.Transfer != null ? (MLTATransferID)Activator.CreateInstance(toCopy.Transfer.GetType(), toCopy.Transfer) : null;
			this.Type = toCopy.Type;
			this.MinCreationDate = toCopy.MinCreationDate;
			this.MaxCreationDate = toCopy.MaxCreationDate;
			this.MinStartDate = toCopy.MinStartDate;
			this.MaxStartDate = toCopy.MaxStartDate;
		}
		#endregion

		#region Initialization
		public override void Initialize()
		{
			// Resets the inherited criteria before the fields of this class, in the same order as
			// the default constructor.
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		#endregion

		#region XML Methods
		public override void ReadFromXML(DeserializationContext context)
		{
			// Reads the children of the current element: elemDepth is one level below it, so with
			// the element at depth 1 the filters are read at depth 2, and the loop breaks on the
			// closing tag back at depth 1. An empty element returns before any read.
			int elemDepth = context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					// Each child is read with its tag pushed on the error context; an unrecognised
					// tag adds a warning rather than stopping the read.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < elemDepth)
					break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
				return true;
			// Reached only for tags the base criteria did not claim. The three identifier tags are
			// read as whole nested objects through ReadCompatibleObject, and the remaining tags as
			// optional scalars.
			switch (context.XmlTextReader.Name)
			{
				case "object":
					this.Object = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "ltaId":
					this.LtaId = (MLTAID)XMLTools.ReadCompatibleObject(context, typeof(MLTAID));
					return true;
				case "transfer":
					this.Transfer = (MLTATransferID)XMLTools.ReadCompatibleObject(context, typeof(MLTATransferID));
					return true;
				case "type":
					this.Type = XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "minCreationDate":
					this.MinCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxCreationDate":
					this.MaxCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "minStartDate":
					this.MinStartDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxStartDate":
					this.MaxStartDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLTARequestSearchCriteria");
				
			// sdstype names the runtime class when it differs from defaultType, for example a
			// subclass of MLTARequestSearchCriteria written where the base class is declared.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// The order of these calls fixes the element order in the output, after all inherited
			// elements; the reader matches elements by name, so reading does not depend on this
			// order.
			XMLTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
			XMLTools.WriteMessageInElement(this.LtaId, context, "ltaId", typeof(MLTAID));
			XMLTools.WriteMessageInElement(this.Transfer, context, "transfer", typeof(MLTATransferID));
			XMLTools.WriteOptionalStringInElement(this.Type, context, "type");
			XMLTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
			XMLTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");
			XMLTools.WriteOptionalDateTimeInElement(this.MinStartDate, context, "minStartDate");
			XMLTools.WriteOptionalDateTimeInElement(this.MaxStartDate, context, "maxStartDate");
		}
		#endregion
		
		#region JSON Methods
		/// <summary>
		/// Writes a bare object with no property name, for positions such as an array element or a
		/// top-level value; the overload below writes a named property instead.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
	
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLTARequestSearchCriteria");
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType()))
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
			JSONTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
			JSONTools.WriteMessageInElement(this.LtaId, context, "ltaId", typeof(MLTAID));
			JSONTools.WriteMessageInElement(this.Transfer, context, "transfer", typeof(MLTATransferID));
			JSONTools.WriteOptionalStringInElement(this.Type, context, "type");
			JSONTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
			JSONTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");
			JSONTools.WriteOptionalDateTimeInElement(this.MinStartDate, context, "minStartDate");
			JSONTools.WriteOptionalDateTimeInElement(this.MaxStartDate, context, "maxStartDate");
		}
		
		public override void ReadFromJSON(DeserializationContext context)
		{
			// Walks tokens up to the closing brace; each property is either read by
			// ReadFromJSONElem or skipped together with its value, and the reader then advances to
			// the next token.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "object":
					// The three identifier properties step from the name onto the value before the
					// nested object is read, while type and the dates are read by helpers called
					// on the property name itself.
					context.JsonTextReader.Read();
					this.Object = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "ltaId":
					context.JsonTextReader.Read();
					this.LtaId = (MLTAID)JSONTools.ReadCompatibleObject(context, typeof(MLTAID));
					return true;
				case "transfer":
					context.JsonTextReader.Read();
					this.Transfer = (MLTATransferID)JSONTools.ReadCompatibleObject(context, typeof(MLTATransferID));
					return true;
				case "type":
					this.Type = JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "minCreationDate":
					this.MinCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxCreationDate":
					this.MaxCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "minStartDate":
					this.MinStartDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxStartDate":
					this.MaxStartDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				default:
					return false;
			}
		}
		#endregion
	}
}
