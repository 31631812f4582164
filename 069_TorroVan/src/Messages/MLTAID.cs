using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Linq;
using ZalmeZa.Tools;



namespace TorroVan.Messages
{
	/// <summary>
	/// Id of a mask. Have a look into mask design documentation.
	/// </summary>
	[System.Serializable]
	public class MLTAID : IMessage

	{

		/// <summary>
		/// Equality and hashing are based only on this value.
		/// </summary>
		public System.String Id;

		/// <summary>
		/// Constructor that initializes stucture and fills standard parameters
		/// </summary>
		public MLTAID()
		{
			InitializeSpecificFields(); // Set Default Values
		}

		/// <summary>
		/// Copy constructor - perform a deep copy
		/// </summary>
		public MLTAID(MLTAID toCopy)
		{
			// Strings are immutable, so copying the reference is enough for independence.
			this.Id = toCopy.Id;
		}

		/// <summary>
		/// Set standard parameters
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Fills all fields with their default values
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Read values from a XML stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			int attributeNestingDepth = context.XmlTextReader.Depth + 1;

			// A self-closing tag has no end tag. Without this return, the loop would read past the
			// element.
			if(context.XmlTextReader.IsEmptyElement) return;

			while(true)
			{
				context.XmlTextReader.Read();

				// Only direct children are dispatched. Deeper nodes are left to the field readers.
				if(context.XmlTextReader.Depth == attributeNestingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");

					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < attributeNestingDepth)
					break;
			}

		}

		/// <summary>
		/// Read values that are specific for this type of Message from a XML stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "id":
					Id = XMLTools.ReadMandatoryStringInElement(context);
					return true;
			}

			return false;
		}

		/// <summary>
		/// Writes all values to an XML stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="rootTagOverride">Overrides the standard root tag. If set to null ignored.</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToXML(LowLevel.SerializationContext context, System.String rootTagOverride, System.Type defaultType)
		{

			if(rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MLTAID");

			// The type attribute appears only when a defaultType is passed and differs from the
			// runtime type.
			if((defaultType != null && (this.GetType() != defaultType))) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Write values that are specific for this type of Message to a XML stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
		{
			XMLTools.WriteMandatoryStringInElement(Id, context, "id");
		}

		/// <summary>
		/// Writes all values to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToJSON(LowLevel.SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if((defaultType != null && (this.GetType() != defaultType))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes all values to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="rootTagOverride">Overrides the standard root tag. If set to null ignored.</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToJSON(LowLevel.SerializationContext context, System.String rootTagOverride, System.Type defaultType)
		{
			if(rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else context.JsonTextWriter.WritePropertyName("MLTAID");

			context.JsonTextWriter.WriteStartObject();

			if((defaultType != null && (this.GetType() != defaultType))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Write values that are specific for this type of Message to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		protected virtual void WriteToJSONElem(LowLevel.SerializationContext context)
		{
			JSONTools.WriteMandatoryStringInElement(Id, context, "id");
		}

		/// <summary>
		/// Read values from a JSON stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			// The loop ends on this object's EndObject, because the field reader consumes nested
			// values whole.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject){
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
					if(!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Read values that are specific for this type of Message from a JSON stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		protected virtual bool ReadFromJSONElem(LowLevel.DeserializationContext context)
		{
			// Value is the property name here. Unknown names return false and their value is
			// skipped.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "id":
					Id = JSONTools.ReadMandatoryStringInElement(context);
					return true;
			}

			return false;
		}

    /// <summary>
    /// This is a shorthand constructor that sets only Id, without calling InitializeSpecificFields.
    /// </summary>
    public MLTAID(string id)
    {
      Id = id;
    }
    public override bool Equals(object obj)
    {
      // An exact type match is required, so an instance of a subclass never equals an MLTAID, in
      // either direction.
      if (obj == null || GetType() != obj.GetType())
      {
        return false;
      }
      MLTAID maskId = (MLTAID)obj;
      // The comparison is ordinal and case-sensitive. Two instances whose Id is null are equal.
      return Id == maskId.Id;
    }

    /// <summary>
    /// A constant result keeps hashing consistent with Equals for every Id, null included. All
    /// instances share one hash bucket, so dictionary and set lookups scan linearly.
    /// </summary>
    public override int GetHashCode()
    {
      return 0;
    }
  } // class MLTAID

} // namespace TorroVan::Messages
