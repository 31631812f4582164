/*
 * Holds a decision action: a list of condition entries plus a result variable name, a decision
 * type and a default decision, and moves it to and from XML and JSON. Each reader and writer calls
 * the MAction base first, so inherited fields are handled before the ones declared here. Each
 * format has an outer method that walks or opens the element and an Elem method that handles
 * single fields by name. Conditions are serialized through MActionDecisionCondition's own methods,
 * nested inside a conditions element or array. Unknown XML tags become warnings in the context's
 * error bag, and unknown JSON properties are skipped with their values.
 */
using System;
using System.Linq;
using System.Xml;
using System.Collections.Generic;
using System.Collections;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using ZalmeZa;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// Action to make a decision
	/// </summary>
	[Serializable()]
	public class MActionDecision : MAction
	{
		/// <summary>
		/// These three strings go through the optional string helpers in both formats, and nothing
		/// in this class checks their values, so a new object keeps them null until a matching tag
		/// or property is read.
		/// </summary>
		public string ResultVariableName;
		public string DecisionType;
		public string DefaultDecision;
		/// <summary>
		/// List of possible decisions from a condition
		/// </summary>
		public IList<MActionDecisionCondition> Conditions = new List<MActionDecisionCondition>();

		/// <summary>
		/// The type-specific step is empty, so Conditions starts as the empty list from its field
		/// initializer and the three strings start null.
		/// </summary>
		public MActionDecision()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The new List gives the copy its own list, so adding or removing entries does not touch
		/// the source, but the MActionDecisionCondition objects inside are the same instances as in
		/// toCopy.
		/// </summary>
		public MActionDecision(MActionDecision toCopy) : base(toCopy as MAction)
		{
			this.Conditions = new List<MActionDecisionCondition>(toCopy.Conditions);
			this.ResultVariableName = toCopy.ResultVariableName;
			this.DecisionType = toCopy.DecisionType;
			this.DefaultDecision = toCopy.DefaultDecision;
		}

        /// <summary>
        /// Runs the base reset, then the empty type-specific step, so this override assigns none of
        /// the fields declared in this class.
        /// </summary>
        public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}


        private void InitializeSpecificFields()
		{
		}

        /// <summary>
        /// Expects the reader on this object's start element. For example, if that element is at
        /// depth 2, its children at depth 3 are dispatched one by one, grandchildren at depth 4
        /// fall through both branches and are passed over, and the end tag back at depth 2 stops
        /// the loop with the reader left on it. A self-closing element returns at once with no
        /// fields changed.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
		{
			//check if an element is empty
			if (context.XmlTextReader.IsEmptyElement) return;

			//jump into subelements
			int loopDepthRef = context.XmlTextReader.Depth + 1;
			while (true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == loopDepthRef)
				{
					if (context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
						// The tag name is pushed so any entry raised while reading this child,
						// including the unknown-tag warning, is filed under it; the matching pop
						// keeps the stack balanced for the next sibling.
						context.ErrorBag.PushContext(context.XmlTextReader.Name);

						if (!this.ReadFromXMLElem(context))
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

						context.ErrorBag.PopContext();
					}
				}
				//while not reaching end of parent element
				else if (context.XmlTextReader.Depth < loopDepthRef)
					break;
			}
		}

		/// <summary>
		/// The MAction base gets the first chance to claim the tag; only names it rejects reach the
		/// switch, and a false result makes ReadFromXML log an unknown-tag warning.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if ( base.ReadFromXMLElem(context) )
				return true;

			var reader = context.XmlTextReader;
			switch( reader.Name )
			{
				case "conditions":
					// The helper receives this object's own Conditions list, not a new one,
					// together with the expected child tag and item type.
					ListTools<MActionDecisionCondition>.ReadListInElement(Conditions,context,"condition",typeof(MActionDecisionCondition));
					break;
				case "resultVariableName":
					ResultVariableName = XMLTools.ReadOptionalStringInElement( context );
					break;
				case "decisionType":
					DecisionType = XMLTools.ReadOptionalStringInElement( context );
					break;
				case "defaultDecision":
					DefaultDecision = XMLTools.ReadOptionalStringInElement( context );
					break;
				default:
					return false;
			}
			return true;
		}

        /// <summary>
        /// Without an override the element takes the class name. The sdstype attribute is written
        /// only when a default type is given and differs from the runtime type, as when a derived
        /// action is stored where MActionDecision is expected. It must precede WriteToXMLElem
        /// because XmlWriter refuses attributes once child content has begun.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //check name override
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionDecision");

            if (defaultType != null)
                if (!defaultType.Equals(GetType()))
                    context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// The conditions wrapper is always written, even for an empty list. Each entry gets
			// MActionDecisionCondition as its default type, so a plain condition carries no
			// sdstype attribute.
			context.XmlTextWriter.WriteStartElement("conditions");
				foreach( var element in Conditions )
					element.WriteToXML(context, "condition", typeof(MActionDecisionCondition));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteOptionalStringInElement(ResultVariableName,context, "resultVariableName");
			XMLTools.WriteOptionalStringInElement(DecisionType,context, "decisionType");
			XMLTools.WriteOptionalStringInElement(DefaultDecision,context, "defaultDecision");
		}

        /// <summary>
        /// Writes this action as an unnamed object, the form that fits array items; when needed,
        /// sdstype is written as the first property, ahead of all fields.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null)
                if (!defaultType.Equals(GetType()))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(GetType().Name);
                }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The property name is written before the object, so this overload only fits while the
        /// writer is inside an enclosing object; JSON writers reject a property name anywhere else.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			//check name override
			if( rootTagOverride != null )
			   context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
			   context.JsonTextWriter.WritePropertyName("MActionDecision");

            context.JsonTextWriter.WriteStartObject();

			if( defaultType != null )
				//compare types
				if( !defaultType.Equals(this.GetType()) )
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(GetType().Name);
				}

            this.WriteToJSONElem(context);
				context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			context.JsonTextWriter.WritePropertyName("conditions");
			context.JsonTextWriter.WriteStartArray();
				// The unnamed overload is used because each condition is an array item; an empty
				// list gives an empty array.
				foreach( var element in Conditions )
					element.WriteToJSON(context, typeof(MActionDecisionCondition));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteOptionalStringInElement(ResultVariableName,context, "resultVariableName");
			JSONTools.WriteOptionalStringInElement(DecisionType,context, "decisionType");
			JSONTools.WriteOptionalStringInElement(DefaultDecision,context, "defaultDecision");
		}

        /// <summary>
        /// Walks properties until the reader lands on an EndObject. For an unknown name, Skip moves
        /// past the property's whole value, so a nested object under that key cannot end the loop
        /// early. Because the loop stops at the first EndObject it reaches, each field reader must
        /// leave the reader on the last token of its value.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if ( !this.ReadFromJSONElem(context) )
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if( base.ReadFromJSONElem(context) )
				return true;

			// ReadFromJSON only calls this on a PropertyName token, so Value holds the property
			// name being matched.
			string jsonReaderValue = context.JsonTextReader.Value.ToString();

			switch (jsonReaderValue)
			{
				case "conditions":
					ListTools<MActionDecisionCondition>.ReadListInJsonElement(Conditions,context,"condition",typeof(MActionDecisionCondition));
					break;
				case "resultVariableName":
					ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
					break;
				case "decisionType":
					DecisionType = JSONTools.ReadOptionalStringInElement(context);
					break;
				case "defaultDecision":
					DefaultDecision = JSONTools.ReadOptionalStringInElement(context);
					break;
				default:
					return false;
			}
			return true;
		}
    }
}
