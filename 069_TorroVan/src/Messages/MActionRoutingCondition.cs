/*
 * Holds one routing condition, with XML and JSON reading and writing: a field code, an operator
 * string, a list of accepted values and the name of the target arc. It implements IMessage
 * directly, so its virtual methods have no base call and serve as the base for any subclass.
 * Writers emit the field code, operand, values and arc name in that order, and readers accept the
 * fields in any order by name. Values go inside a values wrapper, as value elements in XML and as
 * a string array in JSON.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Condition on a Field that hold a value.
	/// </summary>
	[Serializable]
	public class MActionRoutingCondition : IMessage
	{
		/// <summary>
		/// Specifies the field the condition applies to.
		/// </summary>
		public MCode FieldName;
		/// <summary>
		/// Specifies the param operator.
		/// </summary>
		public string Operand;
		/// <summary>
		/// Contains a list of strings. If several strings are included, there is an BOOLEAN-OR enforced.
		/// </summary>
		public System.Collections.Generic.IList<string> Values = new System.Collections.Generic.List<string>();
		/// <summary>
		/// Specifies a simple logicalName of the target Arc.
		/// </summary>
		public string ArcName;

		/// <summary>
		/// Values is already an empty list from its initializer; FieldName, Operand and ArcName
		/// start as null.
		/// </summary>
		public MActionRoutingCondition()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// FieldName becomes a new code of the same runtime type through its one-argument
		/// constructor, and Values becomes a new list, so adding or removing values on the copy
		/// leaves the source untouched. A null Values in the source makes the List constructor
		/// throw ArgumentNullException.
		/// </summary>
		public MActionRoutingCondition(MActionRoutingCondition toCopy)
		{
			FieldName = toCopy.FieldName == null ? null : (MCode) System.Activator.CreateInstance(toCopy.FieldName.GetType(), new object[] {toCopy.FieldName});
			Operand = toCopy.Operand;
			Values = new System.Collections.Generic.List<string>(toCopy.Values);
			ArcName = toCopy.ArcName;
		}

		#region Initialization & cloning

		/// <summary>
		/// Virtual so that a subclass can add its own setup; here it only calls the empty field
		/// setup, which leaves every field unchanged.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		#endregion

		#region XML serialization

		/// <summary>
		/// Reads the direct child elements of the condition element until its end tag; an empty
		/// element returns at once and leaves the fields untouched.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int depth = context.XmlTextReader.Depth + 1;

			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < depth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// With no base class, this switch is the only lookup; returning false makes ReadFromXML
		/// log an unknown-tag warning.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "fieldName":
					FieldName = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "operand":
					Operand = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "values":
					// Reads the value children of the values element into the existing Values
					// list.
					XMLTools.ReadStringListInElement(Values, context, "value");
					return true;
				case "arcName":
					ArcName = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MActionRoutingCondition");
			}

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// FieldName is written with MCode as the default type, so a subclass code gets an
			// sdstype attribute.
			XMLTools.WriteMessageInElement(FieldName, context, "fieldName", typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(Operand, context, "operand");

			// The values wrapper is always written, empty when Values has no entries, and each
			// entry goes in its own value element.
			context.XmlTextWriter.WriteStartElement("values");
			
			foreach (string e in Values)
			{
				XMLTools.WriteMandatoryStringInElement(e, context, "value");
			}

			context.XmlTextWriter.WriteEndElement();

			XMLTools.WriteMandatoryStringInElement(ArcName, context, "arcName");
		}

		#endregion
		
		#region JSON serialization		

		/// <summary>
		/// Writes the condition as an unnamed object, the form MActionRouting uses for each item of
		/// its conditions array.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType = null)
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

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MActionRoutingCondition");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(FieldName, context, "fieldName", typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(Operand, context, "operand");

			context.JsonTextWriter.WritePropertyName("values");
			context.JsonTextWriter.WriteStartArray();
			
			foreach (string e in Values)
			{
				// Null entries are left out of the JSON array, so a list such as ["a", null, "b"]
				// is written as two values and reads back with two entries.
				if (e != null)
				{
					context.JsonTextWriter.WriteValue(e);
				}
			}

			context.JsonTextWriter.WriteEndArray();

			JSONTools.WriteMandatoryStringInElement(ArcName, context, "arcName");
		}

		/// <summary>
		/// Stops at this condition's EndObject; an unknown property has its whole value skipped.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "fieldName":
					// Moves from the property name onto the code's value, so ReadCompatibleObject
					// starts at the object itself.
					context.JsonTextReader.Read();
					FieldName = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "operand":
					Operand = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "values":
					// Reads the values array into the existing Values list.
					JSONTools.ReadStringListInElement(Values, context, "value");
					return true;
				case "arcName":
					ArcName = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		#endregion
	}
}
