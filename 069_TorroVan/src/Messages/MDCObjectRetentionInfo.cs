/*
 * Holds six retention dates on top of the fields of MDCObjectRetentionData and moves them to and
 * from XML and JSON. Each format splits the work the same way. A public entry method walks the
 * nodes or tokens of one object and hands each child name to a protected per-element method. That
 * method first lets the base class claim the name and only then tries its own six names. Writing
 * mirrors this: the base class writes its elements before the six dates, with the three
 * non-nullable dates going through the mandatory helpers and the three nullable ones through the
 * optional helpers.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	#pragma warning disable 1591

	[System.SerializableAttribute()]
	public class MDCObjectRetentionInfo : MDCObjectRetentionData
	{	
		/// <summary>
		/// Non-nullable, so an instance that never read this element holds default(DateTime),
		/// 0001-01-01 00:00:00, because InitializeSpecificFields assigns nothing.
		/// </summary>
		public System.DateTime RetMinStart;
		public System.DateTime RetMinEnd;
		/// <summary>
		/// Nullable pair: null is a legal state here, read and written with the optional date
		/// helpers, unlike the RetMin pair above.
		/// </summary>
		public System.Nullable<System.DateTime> RetVerStart;
		public System.Nullable<System.DateTime> RetVerEnd;
		public System.DateTime PossibleRetEnd;
		public System.Nullable<System.DateTime> RealRetEnd;

		public MDCObjectRetentionInfo() : base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The base copy constructor copies the inherited fields first; DateTime and
		/// Nullable&lt;DateTime&gt; are structs, so these six assignments leave the copy sharing no
		/// state with toCopy for these fields.
		/// </summary>
		public MDCObjectRetentionInfo(MDCObjectRetentionInfo toCopy) : base(toCopy)
		{
			RetMinStart = toCopy.RetMinStart;
			RetMinEnd = toCopy.RetMinEnd;
			RetVerStart = toCopy.RetVerStart;
			RetVerEnd = toCopy.RetVerEnd;
			PossibleRetEnd = toCopy.PossibleRetEnd;
			RealRetEnd = toCopy.RealRetEnd;
		}

		/// <summary>
		/// Resets the base fields first, then runs this class's hook; the hook has an empty body,
		/// so the six dates keep whatever values they already had.
		/// </summary>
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
			// Child elements sit one level deeper than the element the reader is on at entry; e.g.
			// a start tag at depth 2 gives children at depth 3, and its end tag back at depth 2
			// stops the loop.
			int wholeMessageLevel = context.XmlTextReader.Depth+1;

			// if no content, return
			if (context.XmlTextReader.IsEmptyElement == true)
				return;

			// An empty element has no separate end tag, which is why it is turned away above: this
			// loop stops only on reaching a node shallower than the children.
			while(true) // should end through return or break
			{
				context.XmlTextReader.Read();
				// Only elements directly under this one are dispatched; text, whitespace and
				// anything nested deeper, including the inner content of an unknown tag, fall
				// through and are read past.
				if (context.XmlTextReader.Depth == wholeMessageLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) 
				{
					// The tag name is pushed so that any entry added while reading this child, the
					// unknown-tag warning included, is recorded under that name; the pop keeps
					// push and pop balanced for every child.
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
			// The base class gets first claim, so a name it handles never reaches this switch.
			if (base.ReadFromXMLElem(context)) return true;
			switch(context.XmlTextReader.Name)
			{
				case "retMinStart":
					RetMinStart = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "retMinEnd":
					RetMinEnd = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "retVerStart":
					RetVerStart = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "retVerEnd":
					RetVerEnd = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "possibleRetEnd":
					PossibleRetEnd = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "realRetEnd":
					RealRetEnd = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
			}
			return false;
		}

		public override void WriteToXML (SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectRetentionInfo");
			// The type name is written only when the caller's expected type differs from the
			// runtime type; passing null or exactly this type leaves the attribute out.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base elements come first, then the six dates in a fixed order; the reader matches by
			// name, so incoming order does not matter.
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryDateTimeInElement(RetMinStart, context, "retMinStart");
			XMLTools.WriteMandatoryDateTimeInElement(RetMinEnd, context, "retMinEnd");
			XMLTools.WriteOptionalDateTimeInElement(RetVerStart, context, "retVerStart");
			XMLTools.WriteOptionalDateTimeInElement(RetVerEnd, context, "retVerEnd");
			XMLTools.WriteMandatoryDateTimeInElement(PossibleRetEnd, context, "possibleRetEnd");
			XMLTools.WriteOptionalDateTimeInElement(RealRetEnd, context, "realRetEnd");
		}

		//
		// Json methods
		//

		public override void WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			// Overload for a value with no property name before it, such as an array element; the
			// overload below writes the property name first.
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
				context.JsonTextWriter.WritePropertyName("MDCObjectRetentionInfo");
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
			JSONTools.WriteMandatoryDateTimeInElement(RetMinStart, context, "retMinStart");
			JSONTools.WriteMandatoryDateTimeInElement(RetMinEnd, context, "retMinEnd");
			JSONTools.WriteOptionalDateTimeInElement(RetVerStart, context, "retVerStart");
			JSONTools.WriteOptionalDateTimeInElement(RetVerEnd, context, "retVerEnd");
			JSONTools.WriteMandatoryDateTimeInElement(PossibleRetEnd, context, "possibleRetEnd");
			JSONTools.WriteOptionalDateTimeInElement(RealRetEnd, context, "realRetEnd");
		}

		public override void ReadFromJSON (DeserializationContext context)
		{
			// Runs until the EndObject closing this object. On a name not claimed here, Skip moves
			// past that property's value, nested objects or arrays included, and Read then
			// advances to the next token.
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
			// Same base-first order as the XML path; the switch keys on the property name held in
			// Value, which the loop above only reaches on a PropertyName token.
			if (base.ReadFromJSONElem(context)) return true;
			switch(context.JsonTextReader.Value.ToString())
			{
				case "retMinStart":
					RetMinStart = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "retMinEnd":
					RetMinEnd = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "retVerStart":
					RetVerStart = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "retVerEnd":
					RetVerEnd = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "possibleRetEnd":
					PossibleRetEnd = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "realRetEnd":
					RealRetEnd = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
			}
			return false;
		}
	}
	#pragma warning restore 1591
}
