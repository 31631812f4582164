using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// MStringSearchCriteria
	/// </summary>
	[System.Serializable]
	public class MStringSearchCriteria : IMessage
	{
		/// <summary>
		/// Short operator codes sent on the wire. They must match what the other side parses.
		/// </summary>
		public static readonly string OPERATOR_EQUALS = "eq";
		public static readonly string OPERATOR_STARTS_WITH = "sw";
		public static readonly string OPERATOR_ENDS_WITH = "ew";
		public static readonly string OPERATOR_CONTAINS = "cs";
		public static readonly string OPERATOR_IS_BEFORE = "lt";
		public static readonly string OPERATOR_IS_AFTER = "gt";
		/// <summary>
		/// Between-style comparisons are the only operator code here that suggests a second bound,
		/// held in Value2.
		/// </summary>
		public static readonly string OPERATOR_IS_BETWEEN = "in";
		/// <summary>
		/// Lists every code in declaration order. A new operator must be added here as well as
		/// declared above.
		/// </summary>
		public static readonly string[] ALL_OPERATOR = {OPERATOR_EQUALS, OPERATOR_STARTS_WITH, OPERATOR_ENDS_WITH, OPERATOR_CONTAINS, OPERATOR_IS_BEFORE, OPERATOR_IS_AFTER, OPERATOR_IS_BETWEEN};

		#region Public fields -------------------------------------------------
		/// <summary>
		/// One of the operator codes above. Nothing here checks that the value is in the list.
		/// </summary>
		public string Operator;

		/// <summary>
		/// Optional in both formats, so it can be null.
		/// </summary>
		public string Value1;

		/// <summary>
		/// Optional and may stay null for single-value operators.
		/// </summary>
		public string Value2;

		#endregion

		#region Constructors and instance initialization ----------------------
		public MStringSearchCriteria()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// All fields are immutable strings, so a shallow copy is enough.
		/// </summary>
		public MStringSearchCriteria(MStringSearchCriteria toCopy)
		{
			Operator = toCopy.Operator;
			Value1 = toCopy.Value1;
			Value2 = toCopy.Value2;
		}


		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		#endregion

		#region Message serialization -----------------------------------------
		/// <summary>
		/// Read a plugin message from an XML reader
		/// </summary>
		/// <param name="context">XML reading context</param>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Children of this element are one level below the current reader position.
			int elementNestingLevel = context.XmlTextReader.Depth + 1;

			// A self-closing element keeps all fields as they were and returns.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			do
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == elementNestingLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						// An unrecognised child gives a warning and is passed over.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < elementNestingLevel)
				{
					break;
				}
			}
			while(true);
		}

		/// <summary>
		/// Read an element
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <returns>true if one element was read from XML</returns>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) 
		{
    		switch (context.XmlTextReader.Name) 
    		{
    			case "operator":
    				// The operator is read as mandatory, while both values are read as optional.
    				Operator = XMLTools.ReadMandatoryStringInElement(context);
    				return true;

    			case "value1":
    				Value1 = XMLTools.ReadOptionalStringInElement(context);
    				return true;

    			case "value2":
    				Value2 = XMLTools.ReadOptionalStringInElement(context);
    				return true;

			}
			return false;
		}


		/// <summary>
		/// Write a plugin message to an XML writer
		/// </summary>
		/// <param name="context">XML writing context</param>
		/// <param name="rootTagOverride">null tag gives a default root tag</param>
		/// <param name="defaultType">pass null for explicit type serialization in the element</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				// The default root element is named after the class.
				context.XmlTextWriter.WriteStartElement("MStringSearchCriteria");
			}

			// Type information is emitted only when this runtime type differs from the caller's
			// default.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write members of this class into XML
        /// </summary>
        /// <param name="context">XML writing context</param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
        	// Same field order and tag names as the JSON writer and the readers.
        	XMLTools.WriteMandatoryStringInElement(Operator, context, "operator");
        	XMLTools.WriteOptionalStringInElement(Value1, context, "value1");
        	XMLTools.WriteOptionalStringInElement(Value2, context, "value2");
        }

        /// <summary>
        /// Write the message to a JSON writer
        /// </summary>
        /// <param name="context">JSON writing context</param>
		/// <param name="defaultType">pass null for explicit type serialization in the element</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
			// Unnamed object form for positions that take no property name.
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write the message to a JSON writer
        /// </summary>
        /// <param name="context">JSON writing context</param>
		/// <param name="rootTagOverride">null tag gives a default root tag</param>
		/// <param name="defaultType">pass null for explicit type serialization in the element</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			if (rootTagOverride != null)
			{
				// The override names the JSON property that holds this object.
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MStringSearchCriteria");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write members of the class to JSON
        /// </summary>
        /// <param name="context">JSON writing context</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
			JSONTools.WriteMandatoryStringInElement(Operator, context, "operator");
			JSONTools.WriteOptionalStringInElement(Value1, context, "value1");
			JSONTools.WriteOptionalStringInElement(Value2, context, "value2");
        }

        /// <summary>
        /// Read a message from a JSON reader where the value of type has already been read
        /// </summary>
        /// <param name="context">JSON reading context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
			// The loop stops at this object's EndObject, leaving it as the current token for the
			// caller.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// Skip consumes both the unknown name and its value.
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
        }
        
		/// <summary>
		/// Read an element
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <returns>true if one element was read from JSON</returns>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
        	// The token is a PropertyName here, so Value is the property's name.
        	switch (context.JsonTextReader.Value.ToString())
        	{
    			case "operator":
    				Operator = JSONTools.ReadMandatoryStringInElement(context);
    				return true;

    			case "value1":
    				Value1 = JSONTools.ReadOptionalStringInElement(context);
    				return true;

    			case "value2":
    				Value2 = JSONTools.ReadOptionalStringInElement(context);
    				return true;

			}
			return false;
        }
        #endregion
	}
}
