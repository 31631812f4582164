/*
 * Adds a DisplayMode string to the object usage report and serializes it after every field
 * inherited from MDCObjectUsageReport. The constants name four display codes and ALL_DISPLAYMODE
 * gathers them, but the shown code reads and writes DisplayMode as any string without checking it
 * against that list. Reading and writing follow the base pattern. The public methods handle the
 * enclosing element or object, and the *Elem overrides chain to the base before handling
 * displayMode.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;

	[Serializable]
	public partial class MDCObjectProgressionUsageReport : MDCObjectUsageReport
	{
		# region Constants

		public static readonly string DISPLAYMODE_DAILY = "D";
		public static readonly string DISPLAYMODE_WEEKLY = "W";
		public static readonly string DISPLAYMODE_MONTHLY = "M";
		public static readonly string DISPLAYMODE_YEARLY = "Y";
		/// <summary>
		/// Holds the four codes in daily, weekly, monthly, yearly order.
		/// </summary>
		public static readonly string[] ALL_DISPLAYMODE = new string[] { DISPLAYMODE_DAILY, DISPLAYMODE_WEEKLY, DISPLAYMODE_MONTHLY, DISPLAYMODE_YEARLY };

		# endregion

		# region Members

		/// <summary>
		/// Null after construction, since InitializeSpecificFields sets nothing; it stays null
		/// unless assigned or read.
		/// </summary>
		public string DisplayMode;

		# endregion

		# region Constructors

		public MDCObjectProgressionUsageReport()
			: base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy constructor copies the inherited dates and codes before DisplayMode is
		/// copied here.
		/// </summary>
		public MDCObjectProgressionUsageReport(MDCObjectProgressionUsageReport toCopy) : base(toCopy)
		{
			this.DisplayMode = toCopy.DisplayMode;
		}

		# endregion

		# region Methods

		override public void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		# region private

		private void InitializeSpecificFields()
		{
		}

		# endregion

		# region XML

		override public void ReadFromXML(DeserializationContext context)
		{
			int depth = context.XmlTextReader.Depth + 1;
			// Self-closing elements have no children or end tag, so returning here keeps the
			// reader from running on into sibling nodes.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth) 
					break;
			}
		}


		override protected bool ReadFromXMLElem(DeserializationContext context)
		{
			// Inherited tags such as beginDate are tried first; only a name the base chain does
			// not claim falls through to displayMode.
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
				case "displayMode" :
					DisplayMode = XMLTools.ReadOptionalStringInElement(context);
					return true;

				default : return false;
			}
		}


		override public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else 
				context.XmlTextWriter.WriteStartElement("MDCObjectProgressionUsageReport");
			
			// For example, sdstype appears when a MDCObjectProgressionUsageReport is written where
			// the caller expects MDCObjectUsageReport.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		override protected void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteOptionalStringInElement(DisplayMode, context, "displayMode");
		}

		# endregion 

		# region JSON

		override public void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}


		override public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else 
				context.JsonTextWriter.WritePropertyName("MDCObjectProgressionUsageReport");
			context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}


		override protected void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteOptionalStringInElement(DisplayMode, context, "displayMode");
		}


		override public void ReadFromJSON(DeserializationContext context)
		{
			// The loop runs until this object's EndObject; nested objects are consumed by the
			// element readers or by Skip, so their EndObject tokens never end the loop early.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}


		override protected bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "displayMode" :
					DisplayMode = JSONTools.ReadOptionalStringInElement(context);
					return true;

				default : return false;
			}
		}


		# endregion 

		# endregion 
	}
}
