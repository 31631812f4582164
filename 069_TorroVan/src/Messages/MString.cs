using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// MString
	/// </summary>
	[System.Serializable]
	public class MString : IMessage
	{
		#region Public fields -------------------------------------------------
		/// <summary>
		/// The only field. It is written through the mandatory string helpers in both formats.
		/// </summary>
		public string Value;

		#endregion

		#region Constructors and instance initialization ----------------------
		public MString()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Strings are immutable, so copying the reference gives an independent copy.
		/// </summary>
		public MString(MString toCopy)
		{
			Value = toCopy.Value;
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
			// Children of this element are one level deeper than the current reader position.
			int elementNestingLevel = context.XmlTextReader.Depth + 1;

			// A self-closing element has no end tag to stop the loop, so it is handled here.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			do
			{
				context.XmlTextReader.Read();

				// Only direct child elements are dispatched. Other nodes at that depth, and deeper
				// nodes, are passed over.
				if (context.XmlTextReader.Depth == elementNestingLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag name is pushed so that any error from reading the value is tied to
					// it.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						// An unknown tag is only a warning, so extra fields from other senders are
						// tolerated.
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
    			case "value":
    				// The tag is "value", lower case. The writer below uses the same name.
    				Value = XMLTools.ReadMandatoryStringInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MString");
			}

			// The sdstype attribute is added only when this runtime type differs from the expected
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
        	XMLTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        /// <summary>
        /// Write the message to a JSON writer
        /// </summary>
        /// <param name="context">JSON writing context</param>
		/// <param name="defaultType">pass null for explicit type serialization in the element</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
			// Unnamed object form, used where the caller has already written a name or none is
			// needed.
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
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				// The default property name is the class name when no override is given.
				context.JsonTextWriter.WritePropertyName("MString");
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
			JSONTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        /// <summary>
        /// Read a message from a JSON reader where the value of type has already been read
        /// </summary>
        /// <param name="context">JSON reading context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
			// The reader is expected inside the object already. The loop ends on its EndObject.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// An unknown property is skipped with its value, so no part of it is taken
						// as a field.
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
        	// Matched case-sensitively against the name that WriteToJSONElem uses.
        	switch (context.JsonTextReader.Value.ToString())
        	{
    			case "value":
    				Value = JSONTools.ReadMandatoryStringInElement(context);
    				return true;

			}
			return false;
        }
        #endregion

		
	}
}
