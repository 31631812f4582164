/*
 * Defines a task search filter: a list of MState values, three MCode references, creation and end
 * date ranges and a priority, each paired with a Show flag. The copy constructor copies the list
 * and clones each MCode. The XML and JSON paths read and write every field by name after the base
 * fields. Reading walks child elements by depth in XML and runs to EndObject in JSON, with the
 * base class claiming names first. computeSimplifiedCopy returns null when no criterion is set,
 * and otherwise a copy holding only the criteria without the Show flags.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{

	[Serializable()]
	public class MDCObjectSearchFilterOnTask : MDCObjectSearchFilterBase
	{
		/// <summary>
		/// Set to a new list at construction and by the copy constructor; the readers are passed
		/// this list rather than assigning one.
		/// </summary>
		public IList<MState> States = new List<MState>();

		/// <summary>
		/// Show flags are serialized alongside each criterion but take no part in the test in
		/// computeSimplifiedCopy.
		/// </summary>
		public bool ShowStates = false;

		public MCode Basket = null;

		public bool ShowBasket = false;

		public MCode CreateUser = null;

		public bool ShowCreateUser = false;

		public MCode Operator = null;

		public bool ShowOperator = false;

		/// <summary>
		/// Each date bound and Priority is nullable; computeSimplifiedCopy treats all of them being
		/// null, with the other criteria empty, as no criterion.
		/// </summary>
		public DateTime? MinCreationDate = null;

		public DateTime? MaxCreationDate = null;

		public bool ShowCreationDate = false;

		public DateTime? MinEndDate = null;

		public DateTime? MaxEndDate = null;

		public bool ShowEndDate = false;

		public int? Priority = null;

		public bool ShowPriority = false;

		public MDCObjectSearchFilterOnTask()
			:base()
		{
			InitializeSpecificFields();
		}


		public MDCObjectSearchFilterOnTask(MDCObjectSearchFilterOnTask toCopy)
			: base(toCopy)
		{
			// A new list with the same MState objects: adding to or removing from either list
			// leaves the other unchanged, but the states themselves are shared.
			States = new List<MState>(toCopy.States);
			ShowStates = toCopy.ShowStates;
			// Each MCode is cloned through a constructor of its runtime type taking the source,
			// keeping subclasses; a type lacking one throws MissingMethodException.
			if (toCopy.Basket != null) Basket = (MCode)System.Activator.CreateInstance(toCopy.Basket.GetType(), toCopy.Basket);
			else Basket = null;
			ShowBasket = toCopy.ShowBasket;
			if (toCopy.CreateUser != null) CreateUser = (MCode)System.Activator.CreateInstance(toCopy.CreateUser.GetType(), toCopy.CreateUser);
			else CreateUser = null;
			ShowCreateUser = toCopy.ShowCreateUser;
			if (toCopy.Operator != null) Operator = (MCode)System.Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator);
			else Operator = null;
			ShowOperator = toCopy.ShowOperator;
			// Nullable DateTime and int are value types, so plain assignment copies them.
			MinCreationDate = toCopy.MinCreationDate;
			MaxCreationDate = toCopy.MaxCreationDate;
			ShowCreationDate = toCopy.ShowCreationDate;
			MinEndDate = toCopy.MinEndDate;
			MaxEndDate = toCopy.MaxEndDate;
			ShowEndDate = toCopy.ShowEndDate;
			Priority = toCopy.Priority;
			ShowPriority = toCopy.ShowPriority;
		}

		/// <summary>
		/// InitializeSpecificFields has an empty body, so Initialize resets only what the base
		/// class resets; the fields declared here keep their values.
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
			// Reader must be on this object's start tag; only elements one level below it are
			// dispatched, and the loop ends at its end tag.
			int rootDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// A tag neither the base nor the switch knows is recorded as a warning under
					// the pushed tag name, and its content is passed over.
					if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			string name = context.XmlTextReader.Name;
	
			// Tags are matched by name, so the elements may come in any order; a repeated scalar
			// tag overwrites the earlier value.
			switch (name)
			{
				case "states":
					// States are read from "state" items with MState as the expected type, into
					// the list object already held.
					ListTools<MState>.ReadListInElement(States, context, "state", typeof(MState));
					return true;
				case "showStates":
					ShowStates = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "basket":
					Basket = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "showBasket":
					ShowBasket = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "createUser":
					CreateUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "showCreateUser":
					ShowCreateUser = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "operator":
					Operator = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "showOperator":
					ShowOperator = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "minCreationDate":
					MinCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxCreationDate":
					MaxCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "showCreationDate":
					ShowCreationDate = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "minEndDate":
					MinEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxEndDate":
					MaxEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "showEndDate":
					ShowEndDate = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "priority":
					Priority = XMLTools.ReadOptionalIntInElement(context);
					return true;
				case "showPriority":
					ShowPriority = (bool)XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				default:
					return false;
			}
		}


		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnTask");
			if (defaultType != null && !defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);    
			WriteToXMLElem(context);    
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// The states wrapper is written even when the list is empty, so a reader always meets
			// a "states" element.
			context.XmlTextWriter.WriteStartElement("states");
			foreach (MState child in States)
			{
				// Each item is written under the "state" tag, the same name the reader at "states"
				// is given.
				child.WriteToXML(context, "state", typeof(MState));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryBoolInElement(ShowStates, context, "showStates"); 
			XMLTools.WriteMessageInElement(Basket, context, "basket", typeof(MCode));
			XMLTools.WriteMandatoryBoolInElement(ShowBasket, context, "showBasket"); 
			XMLTools.WriteMessageInElement(CreateUser, context, "createUser", typeof(MCode));
			XMLTools.WriteMandatoryBoolInElement(ShowCreateUser, context, "showCreateUser"); 
			XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
			XMLTools.WriteMandatoryBoolInElement(ShowOperator, context, "showOperator"); 
			XMLTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
			XMLTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
			XMLTools.WriteMandatoryBoolInElement(ShowCreationDate, context, "showCreationDate"); 
			XMLTools.WriteOptionalDateTimeInElement(MinEndDate, context, "minEndDate");
			XMLTools.WriteOptionalDateTimeInElement(MaxEndDate, context, "maxEndDate");
			XMLTools.WriteMandatoryBoolInElement(ShowEndDate, context, "showEndDate"); 
			XMLTools.WriteOptionalIntInElement(Priority, context, "priority");
			XMLTools.WriteMandatoryBoolInElement(ShowPriority, context, "showPriority"); 
		}

		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) 
			{ 
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}       
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			// This overload writes the property name first, the class name unless rootTagOverride
			// is given, so the object becomes a named property of the enclosing JSON object.
			if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
			else context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnTask");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType())) 
			{ 
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			// States go out as a JSON array whose items are bare objects, written through the
			// overload without a root tag.
			context.JsonTextWriter.WritePropertyName("states");
			context.JsonTextWriter.WriteStartArray();
			foreach (MState child in this.States)
			{
				child.WriteToJSON(context, typeof(MState));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryBoolInElement(ShowStates, context, "showStates"); 
			JSONTools.WriteMessageInElement(Basket, context, "basket", typeof(MCode));
			JSONTools.WriteMandatoryBoolInElement(ShowBasket, context, "showBasket"); 
			JSONTools.WriteMessageInElement(CreateUser, context, "createUser", typeof(MCode));
			JSONTools.WriteMandatoryBoolInElement(ShowCreateUser, context, "showCreateUser"); 
			JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
			JSONTools.WriteMandatoryBoolInElement(ShowOperator, context, "showOperator"); 
			JSONTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
			JSONTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
			JSONTools.WriteMandatoryBoolInElement(ShowCreationDate, context, "showCreationDate"); 
			JSONTools.WriteOptionalDateTimeInElement(MinEndDate, context, "minEndDate");
			JSONTools.WriteOptionalDateTimeInElement(MaxEndDate, context, "maxEndDate");
			JSONTools.WriteMandatoryBoolInElement(ShowEndDate, context, "showEndDate"); 
			JSONTools.WriteOptionalIntInElement(Priority, context, "priority");
			JSONTools.WriteMandatoryBoolInElement(ShowPriority, context, "showPriority"); 
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			// Runs until this object's EndObject; an unclaimed property is skipped with its whole
			// value, so the loop's Read lands on the token after it.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}

		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			string name = context.JsonTextReader.Value.ToString();
	
			switch (name)
			{
				case "states":
					// The states case hands the reader over still on the property name, as the
					// bool, date and int cases do; only the MCode cases advance first.
					ListTools<MState>.ReadListInJsonElement(States, context, "state", typeof(MState));
					return true;
				case "showStates":
					ShowStates = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "basket":
					// Moves from the "basket" property name onto its value, which
					// ReadCompatibleObject then reads as an MCode.
					context.JsonTextReader.Read();
					Basket = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "showBasket":
					ShowBasket = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "createUser":
					context.JsonTextReader.Read();
					CreateUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "showCreateUser":
					ShowCreateUser = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "operator":
					context.JsonTextReader.Read();
					Operator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "showOperator":
					ShowOperator = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "minCreationDate":
					MinCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxCreationDate":
					MaxCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "showCreationDate":
					ShowCreationDate = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "minEndDate":
					MinEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "maxEndDate":
					MaxEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "showEndDate":
					ShowEndDate = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "priority":
					Priority = JSONTools.ReadOptionalIntInElement(context);
					return true;
				case "showPriority":
					ShowPriority = (bool)JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				default:
					return false;
			}
		}

		public override MDCObjectSearchFilterBase computeSimplifiedCopy()
		{
			// Null is returned when no criterion is set: States empty and all three MCode fields,
			// Priority and the four date bounds null; the Show flags do not count.
			if (States.Count == 0 && CreateUser == null && Operator == null && Priority == null && Basket == null && MinCreationDate == null && MaxCreationDate == null && MinEndDate == null && MaxEndDate == null) return null;
			// The copy shares this object's States list and MCode instances rather than cloning
			// them, and its Show flags keep their false initial values. E.g. a filter with only
			// MaxEndDate set and ShowEndDate true yields a copy with that MaxEndDate and
			// ShowEndDate false.
			var copy = new MDCObjectSearchFilterOnTask();
			copy.States = States;
			copy.CreateUser = CreateUser;
			copy.Operator = Operator;
			copy.Basket = Basket;
			copy.Priority = Priority;
			copy.MinCreationDate = MinCreationDate;
			copy.MaxCreationDate = MaxCreationDate;
			copy.MinEndDate = MinEndDate;
			copy.MaxEndDate = MaxEndDate;
			return copy;
		}

	}
}
