/*
 * Holds one condition of a decision action, an evaluation expression paired with the decision it
 * leads to, and moves it to and from XML and JSON. It implements IMessage directly instead of
 * deriving from MAction, so its Elem methods handle only their own two fields and call no base.
 * Both fields use the mandatory string helpers in each format. A decision action writes each
 * condition with a condition tag in XML and with the unnamed overload inside its conditions array
 * in JSON.
 */
using System;
using System.Linq;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// Condition of a decision action
	/// </summary>
	[Serializable()]
    public class MActionDecisionCondition :IMessage
	{
			/// <summary>
			/// Both strings start null. Unlike the optional strings of the owning decision action,
			/// they are read and written with the mandatory helpers.
			/// </summary>
			public string EvaluationExpression;
			public string Decision;
	
		
		
		#region Constructors
		
		public MActionDecisionCondition()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Only the two strings are copied; strings are immutable, so the copy shares no changeable
		/// state with toCopy.
		/// </summary>
		public MActionDecisionCondition(MActionDecisionCondition toCopy)
		{
			
			EvaluationExpression = toCopy.EvaluationExpression;
			Decision = toCopy.Decision;
		}
		#endregion Constructors
		
		
		#region Basic methods
		
		/// <summary>
		/// Virtual so a derived condition can extend the reset; here it only runs the empty
		/// type-specific step.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		#endregion Basic methods
		
		#region Specific fields initialization
		
		private void InitializeSpecificFields()
		{
		}
		#endregion Specific fields initialization
		
		#region Serialization
	
		
		/// <summary>
		/// Uses the same depth-driven walk as the action readers: only direct children of the start
		/// element are dispatched, deeper nodes are passed over, and the first node shallower than
		/// the children, this element's end tag, ends the loop. A self-closing condition element
		/// returns at once and leaves both fields as they were.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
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
		/// With no base class to consult, any name other than the two below returns false
		/// immediately and turns into a warning in ReadFromXML.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			var reader = context.XmlTextReader;
			switch (reader.Name)
			{
				case "evaluationExpression":
			EvaluationExpression = XMLTools.ReadMandatoryStringInElement(context);
			break;
		case "decision":
			Decision = XMLTools.ReadMandatoryStringInElement(context);
			break;
				default:
					return false;
			}
						return true;
		}
		
       
		
		/// <summary>
		/// A decision action passes this class as defaultType, so a plain condition is written
		/// without sdstype; only a derived condition type gets the attribute, written before any
		/// child element.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			//check name override
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MActionDecisionCondition");
			
			if (defaultType != null)
				//compare types
				if (!defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryStringInElement(EvaluationExpression,context, "evaluationExpression");
			XMLTools.WriteMandatoryStringInElement(Decision,context, "decision");
		}
       
		
		/// <summary>
		/// Unnamed object form, which the owning action uses for each entry of its conditions
		/// array.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
            context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null)
				//compare types
				if (!defaultType.Equals(this.GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(this.GetType().Name);
				}

			this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Named form: the property name comes first, so the writer must already be inside an open
		/// object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			//check name override
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MActionDecisionCondition");

			context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null)
				//compare types
				if (!defaultType.Equals(this.GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(this.GetType().Name);
				}

			this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryStringInElement(EvaluationExpression,context, "evaluationExpression");
			JSONTools.WriteMandatoryStringInElement(Decision,context, "decision");
		}
           
		
		/// <summary>
		/// Unknown properties are skipped together with their whole value. Reading ends at the
		/// first EndObject the loop reaches, which is this object's own end as long as each field
		/// reader stops on its value's last token.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!this.ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// Value.ToString needs a token that carries a value; the PropertyName check in
			// ReadFromJSON makes that hold here.
			string jsonReaderValue = context.JsonTextReader.Value.ToString();
			switch (jsonReaderValue )
			{
				case "evaluationExpression":
			EvaluationExpression = JSONTools.ReadMandatoryStringInElement(context);
			break;
		case "decision":
			Decision = JSONTools.ReadMandatoryStringInElement(context);
			break;
				default:
					return false;
			}
            return true;
		}
		#endregion Serialization 
	}
	
}
