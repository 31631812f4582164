/*
 * Describes an object usage report over an optional date range with two MCode values, objectType
 * and indexModel, on top of the fields of MStatReport. It writes those fields to XML and JSON
 * after the inherited ones. It reads them back by tag or property name, deferring first to
 * MStatReport for names it inherits. The MCode members are written with MCode as the expected type
 * and read back through ReadCompatibleObject with that same type.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;


	[Serializable]
	public partial class MDCObjectUsageReport : MStatReport
	{
		# region Members

		/// <summary>
		/// Nullable, so a missing bound stays distinct from any real date; the optional-date
		/// helpers read and write both.
		/// </summary>
		public DateTime? BeginDate;
		public DateTime? EndDate;
		public MCode ObjectType;
		public MCode IndexModel;

		# endregion

		# region Constructors

		public MDCObjectUsageReport() : base()
		{
			InitializeSpecificFields();
		}

		public MDCObjectUsageReport(MDCObjectUsageReport toCopy) : base(toCopy)
		{
			// DateTime? is a value type, so plain assignment copies it.
			this.BeginDate = toCopy.BeginDate;
			this.EndDate = toCopy.EndDate;
			// Each MCode is cloned by calling a constructor of its runtime type with the original
			// as the single argument, so a subclass instance stays that subclass; the type needs
			// such a public constructor or CreateInstance throws MissingMethodException. Null
			// stays null.
			this.ObjectType = toCopy.ObjectType != null ? (MCode)System.Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType) : null;
			this.IndexModel = toCopy.IndexModel != null ? (MCode)System.Activator.CreateInstance(toCopy.IndexModel.GetType(), toCopy.IndexModel) : null;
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
			// An empty element carries no fields, so all four members keep their current values.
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
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
				case "beginDate" :
					BeginDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;

				case "endDate" :
					EndDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;

				case "objectType" :
					// The result is cast to MCode, so an object of any other type raises
					// InvalidCastException; null passes through.
					ObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;

				case "indexModel" :
					IndexModel = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;

				default : return false;
			}
		}


		override public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else 
				context.XmlTextWriter.WriteStartElement("MDCObjectUsageReport");
			
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}


		override protected void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteOptionalDateTimeInElement(BeginDate, context, "beginDate");
			XMLTools.WriteOptionalDateTimeInElement(EndDate, context, "endDate");
			// The expected type typeof(MCode) matches the type passed to ReadCompatibleObject when
			// reading.
			XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
			XMLTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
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
				context.JsonTextWriter.WritePropertyName("MDCObjectUsageReport");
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
			// Property order follows the XML writer: beginDate, endDate, objectType, indexModel.
			JSONTools.WriteOptionalDateTimeInElement(BeginDate, context, "beginDate");
			JSONTools.WriteOptionalDateTimeInElement(EndDate, context, "endDate");
			JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
			JSONTools.WriteMessageInElement(IndexModel, context, "indexModel", typeof(MCode));
		}


		override public void ReadFromJSON(DeserializationContext context)
		{
			// Ends on this object's EndObject token; unknown properties are passed over with Skip
			// so their nested values cannot stop the loop early.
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
			// Only names that MStatReport's reader rejected reach this switch.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "beginDate" :
					BeginDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;

				case "endDate" :
					EndDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;

				case "objectType" :
					// Unlike the date cases, the reader is moved from the property name onto the
					// value token before ReadCompatibleObject is called.
					context.JsonTextReader.Read();
					ObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;

				case "indexModel" :
					context.JsonTextReader.Read();
					IndexModel = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;

				default : return false;
			}
		}


		# endregion 

		# endregion 
	}
}
