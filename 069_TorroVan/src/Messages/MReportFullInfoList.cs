/*
 * Wraps a list of MReportFullInfo reports as a message of its own and converts it to and from XML
 * and JSON. In XML the reports sit inside a "reportList" element, each written as a "report"
 * element. In JSON they form the "reportList" array of objects that carry no names. Reading
 * follows the same two-level pattern as the report classes: a public loop over one object's
 * children, and a protected method that recognises "reportList" and passes ReportList to ListTools
 * with the item name and type.
 */
namespace TorroVan.Messages
{
	using global::System;
    using System.Collections.Generic;

	[System.Serializable]
	public class MReportFullInfoList : TorroVan.LowLevel.IMessage
	{
		/// <summary>
		/// Starts as an empty List because the ListTools readers are given this list rather than
		/// returning one, so it must exist before reading.
		/// </summary>
		public IList<MReportFullInfo> ReportList = new List<MReportFullInfo>();

		public MReportFullInfoList()
		{
			InitializeSpecificFields();
		}

		public MReportFullInfoList(MReportFullInfoList toCopy)
		{
			// The list is new, and it holds copies of the source's reports.
			this.ReportList = new List<MReportFullInfo>();
			foreach (MReportFullInfo entry in toCopy.ReportList)
				this.ReportList.Add(entry != null ? (MReportFullInfo)Activator.CreateInstance(entry.GetType(), new object[] { entry }) : null);
		}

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
			// Reading an empty element this way would move the reader past it onto the following
			// nodes.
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

		/// <summary>
		/// There is no base class to defer to, so "reportList" is the only recognised name; any
		/// other child gets the warning in ReadFromXML.
		/// </summary>
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "reportList":
					ZalmeZa.Tools.ListTools<MReportFullInfo>.ReadListInElement(ReportList, context, "report", typeof(MReportFullInfo));
					return true;
			}
			return false;
		}

		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement((String)rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MReportFullInfoList");
			if (defaultType != null && defaultType != this.GetType())
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// The wrapper element is written even when ReportList is empty, which gives an empty
			// reportList element.
			context.XmlTextWriter.WriteStartElement("reportList");
			foreach (var item in ReportList)
			{
				// Passing MReportFullInfo as the default type means only items of a subclass get
				// an sdstype attribute.
				item.WriteToXML(context, "report", typeof(MReportFullInfo));
			}
			context.XmlTextWriter.WriteEndElement();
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

		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, String rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName((String)rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MReportFullInfoList");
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
			context.JsonTextWriter.WritePropertyName("reportList");
			context.JsonTextWriter.WriteStartArray();
			foreach (var item in ReportList)
			{
				// Array items use the overload without a property name, because values inside a
				// JSON array have none.
				item.WriteToJSON(context, typeof(MReportFullInfo));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					bool unknownTag = !ReadFromJSONElem(context);
					// Skip moves past the unknown property's whole value, so nothing inside it is
					// read as a property of this list.
					if (unknownTag) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "reportList":
					// Unlike the nested object reads in the report classes, the reader is not
					// advanced here. ListTools receives it still on the "reportList" name, along
					// with the item name and type.
					ZalmeZa.Tools.ListTools<MReportFullInfo>.ReadListInJsonElement(ReportList, context, "report", typeof(MReportFullInfo));
					return true;
			}
			return false;
		}
	}
}
