/*
 * A search filter node that combines a list of child filters under one integer operator, so
 * filters nest into a tree. Its XML and JSON code uses the same base-first element dispatch as the
 * other filter classes. Each child is written through its own writer with
 * MDCObjectSearchFilterBase as the expected type, so a child's concrete class travels as sdstype.
 * computeSimplifiedCopy walks the tree recursively, dropping children that simplify to null and
 * collapsing any group left with a single child.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Collections.Generic;

namespace TorroVan.Messages
{
	#pragma warning disable 1591


	[System.SerializableAttribute()]
	public class MDCObjectSearchFilterGroup : MDCObjectSearchFilterBase
	{	
		/// <summary>
		/// Values meant for Operator; nothing in this class checks Operator against them, and both
		/// readers accept any integer.
		/// </summary>
		public static readonly int OPERATOR_OR = 0;
		public static readonly int OPERATOR_AND = 1;
		public int Operator;
		/// <summary>
		/// Starts as an empty list, so a new group can be written or simplified with no null check;
		/// the XML and JSON readers are handed this same list instance.
		/// </summary>
		public IList<MDCObjectSearchFilterBase> Filters = new List<MDCObjectSearchFilterBase>();

		public MDCObjectSearchFilterGroup() : base()
		{
			InitializeSpecificFields();
		}

		public MDCObjectSearchFilterGroup(MDCObjectSearchFilterGroup toCopy) : base(toCopy)
		{
			Operator = toCopy.Operator;
			// A new list holding the same child references: adding or removing children on the
			// copy leaves toCopy's list alone, but the child filter objects themselves are shared.
			Filters = new List<MDCObjectSearchFilterBase>(toCopy.Filters);
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}


		//
		// XML methods
		//

		public override void ReadFromXML (DeserializationContext context)
		{
			int wholeMessageLevel = context.XmlTextReader.Depth+1;

			// if no content, return
			if (context.XmlTextReader.IsEmptyElement == true)
				return;

			while(true) // should end through return or break
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == wholeMessageLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (ReadFromXMLElem(context) == false)
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < wholeMessageLevel) // we have left the current tag
						break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context)) return true;
			switch(context.XmlTextReader.Name)
			{
				case "operator":
					Operator = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				case "filters":
					// The filters element wraps one filter element per child; the list helper is
					// given the base type as the expected one, matching what WriteToXMLElem
					// writes.
					ListTools<MDCObjectSearchFilterBase>.ReadListInElement(Filters, context, "filter", typeof(MDCObjectSearchFilterBase));
					return true;
			}
			return false;
		}

		public override void WriteToXML (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterGroup");
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryIntInElement(Operator, context, "operator");
			// The wrapper is written even when Filters is empty, giving an empty filters element.
			context.XmlTextWriter.WriteStartElement("filters");
			foreach(IMessage elem in Filters)
			{
				// Each child writes its own element named filter; a derived child adds sdstype
				// because its runtime type differs from MDCObjectSearchFilterBase.
				elem.WriteToXML(context, "filter", typeof(MDCObjectSearchFilterBase));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		//
		// Json methods
		//

		public override void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null) // in case we need to override the class name as it is known
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterGroup");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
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
			JSONTools.WriteMandatoryIntInElement(Operator, context, "operator");
			context.JsonTextWriter.WritePropertyName("filters");
			context.JsonTextWriter.WriteStartArray();
			foreach(IMessage elem in Filters)
			{
				// Uses the overload without a property name, because array entries have none.
				elem.WriteToJSON(context, typeof(MDCObjectSearchFilterBase));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON (DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) // check for end of current object
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					if (ReadFromJSONElem(context) == false)
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			switch(context.JsonTextReader.Value.ToString())
			{
				case "operator":
					Operator = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				case "filters":
					ListTools<MDCObjectSearchFilterBase>.ReadListInJsonElement(Filters, context, "filter", typeof(MDCObjectSearchFilterBase));
					return true;
			}
			return false;
		}

		/// <summary>
		/// Simplifies bottom-up: each child is simplified first, and only non-null results are
		/// kept.
		/// </summary>
		public override MDCObjectSearchFilterBase computeSimplifiedCopy()
		{
			List<MDCObjectSearchFilterBase> validFilters = new List<MDCObjectSearchFilterBase>(this.Filters.Count);
			MDCObjectSearchFilterBase newType = null;
			
			foreach (MDCObjectSearchFilterBase cur in this.Filters)
			{
				newType = null;
				newType = cur.computeSimplifiedCopy();
				if (newType != null)
					validFilters.Add(newType);
			}
			
			// With no surviving child the group reports null to its own parent, so an empty
			// subtree vanishes at every level above it.
			if (validFilters.Count == 0)
				return null;
			// A lone survivor is returned unwrapped and this group's Operator is dropped; e.g.
			// children [plain base filter, group holding one ACL filter] give null and that ACL
			// filter's simplified copy, so just the latter is returned.
			if (validFilters.Count == 1)
				return validFilters[0];

			// Two or more survivors go into a fresh group with the same Operator and the new list;
			// this group's own Filters list is not modified.
			MDCObjectSearchFilterGroup newFilter = new MDCObjectSearchFilterGroup()
			{
				Operator = this.Operator,
				Filters = validFilters
			};

			return newFilter;
		}
	}

	#pragma warning restore 1591
}
