using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Linq;
using ZalmeZa.Tools;



namespace TorroVan.Messages
{
	/// <summary>
	/// Message to signify that a user is using a index card. Have a look into mask design documentation.
	/// </summary>
	[System.Serializable]
	public class MLTAIndexField : IMessage

	{

		/// <summary>
		/// This may be null. Writing a null Code is delegated to WriteMessageInElement.
		/// </summary>
		public TorroVan.Messages.MCode Code;

		public System.String Value;

		/// <summary>
		/// Constructor that initializes stucture and fills standard parameters
		/// </summary>
		public MLTAIndexField()
		{
			InitializeSpecificFields(); // Set Default Values
		}

		/// <summary>
		/// Copy constructor - perform a deep copy
		/// </summary>
		public MLTAIndexField(MLTAIndexField toCopy)
		{
			// The copy is made through the runtime type, so MCode subclasses are kept. That type
			// needs a public constructor taking one instance of itself.
			if(toCopy.Code != null) this.Code = (TorroVan.Messages.MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), new System.Object[]{toCopy.Code});
			else this.Code = null;
			// Strings are immutable, so sharing the reference is enough.
			this.Value = toCopy.Value;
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

			// A self-closing tag has no end tag. Returning early stops the loop from reading into
			// the next sibling.
			if(context.XmlTextReader.IsEmptyElement) return;

			while(true)
			{
				context.XmlTextReader.Read();

				// Only direct child elements are treated as fields.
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
				case "code":
					// The cast throws if the object read is neither MCode nor a subclass of it.
					Code = (TorroVan.Messages.MCode)XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));
					return true;
				case "value":
					// Value is read as an optional string, unlike the mandatory strings of the
					// package and the id.
					Value = XMLTools.ReadOptionalStringInElement(context);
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
			else context.XmlTextWriter.WriteStartElement("MLTAIndexField");

			// The type attribute is emitted only when defaultType is set and differs from the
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
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(TorroVan.Messages.MCode));
			// Value uses the optional writer, to match the optional reader above.
			XMLTools.WriteOptionalStringInElement(Value, context, "value");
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
			else context.JsonTextWriter.WritePropertyName("MLTAIndexField");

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
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(TorroVan.Messages.MCode));
			// This matches the optional JSON reader for value.
			JSONTools.WriteOptionalStringInElement(Value, context, "value");
		}

		/// <summary>
		/// Read values from a JSON stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject){
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
					// An unrecognised key has its entire value skipped before the loop advances.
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
			switch(context.JsonTextReader.Value.ToString())
			{
				case "code":
					// The reader is advanced from the key onto the start of the code object before
					// the object is read.
					context.JsonTextReader.Read();
					Code = (TorroVan.Messages.MCode)JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));
					return true;
				case "value":
					Value = JSONTools.ReadOptionalStringInElement(context);
					return true;
			}

			return false;
		}
	} // class MLTAIndexField

} // namespace TorroVan::Messages
