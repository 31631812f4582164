using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using ZalmeZa.Tools;



namespace TorroVan.Messages
{
	/// <summary>
	/// Message to signify that a user is using a index card. Have a look into mask design documentation.
	/// </summary>
	[System.Serializable]
	public class MLTAIndexCard : IMessage

	{

		/// <summary>
		/// Groups keeps the document order of the group entries.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MLTAIndexGroup> Groups = new System.Collections.Generic.List<TorroVan.Messages.MLTAIndexGroup>();

		/// <summary>
		/// Constructor that initializes stucture and fills standard parameters
		/// </summary>
		public MLTAIndexCard()
		{
			InitializeSpecificFields(); // Set Default Values
		}

		/// <summary>
		/// Copy constructor - perform a deep copy
		/// </summary>
		public MLTAIndexCard(MLTAIndexCard toCopy)
		{
			// A new list is built, and it holds copies of the source's groups.
			this.Groups = new System.Collections.Generic.List<TorroVan.Messages.MLTAIndexGroup>();
			foreach (TorroVan.Messages.MLTAIndexGroup entry in toCopy.Groups)
				this.Groups.Add(entry != null ? (TorroVan.Messages.MLTAIndexGroup)Activator.CreateInstance(entry.GetType(), new object[] { entry }) : null);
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

			// A self-closing tag has no end tag to stop on. Returning here keeps the reader from
			// consuming the siblings that follow.
			if(context.XmlTextReader.IsEmptyElement) return;

			while(true)
			{
				context.XmlTextReader.Read();

				// Only elements one level below this one count as fields. Anything else at that
				// depth, or deeper, is passed over.
				if(context.XmlTextReader.Depth == attributeNestingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// Context push and pop are paired, so warnings carry the tag path.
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
				case "groups":
					// Groups are appended to the existing list. Reading into a filled instance
					// keeps the old entries.
					ListTools<TorroVan.Messages.MLTAIndexGroup>.ReadListInElement(Groups, context, "group", typeof(TorroVan.Messages.MLTAIndexGroup));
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
			else context.XmlTextWriter.WriteStartElement("MLTAIndexCard");

			// With a null defaultType no type attribute is written at all.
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
			// The groups wrapper is always written, even when empty, so readers see an explicit
			// empty list.
			context.XmlTextWriter.WriteStartElement("groups");
			foreach(TorroVan.Messages.MLTAIndexGroup item in Groups)
			{
				// A null entry in Groups throws here.
				item.WriteToXML(context, "group", typeof(TorroVan.Messages.MLTAIndexGroup));

			}
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes all values to a JSON stream
		/// </summary>
		/// <param name="context">Serialization context</param>
		/// <param name="defaultType">Type that will be assumed as standard, if not set all types will be marked</param>
		public virtual void WriteToJSON(LowLevel.SerializationContext context, System.Type defaultType)
		{
			// Bare-object form for array elements. The property name is written by the caller, if
			// there is one.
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
			else context.JsonTextWriter.WritePropertyName("MLTAIndexCard");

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
			// The property is always written, so an empty card serialises as an empty array, never
			// as a missing key.
			context.JsonTextWriter.WritePropertyName("groups");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MLTAIndexGroup item in Groups)
			{
				item.WriteToJSON(context, typeof(TorroVan.Messages.MLTAIndexGroup));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		/// <summary>
		/// Read values from a JSON stream
		/// </summary>
		/// <param name="context">Deserialization context</param>
		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject){
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
					// The whole value of an unknown property is skipped, and reading continues
					// with the next key.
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
				case "groups":
					// As in XML, groups are appended, not replaced.
					ListTools<TorroVan.Messages.MLTAIndexGroup>.ReadListInJsonElement(Groups, context, "group", typeof(TorroVan.Messages.MLTAIndexGroup));
					return true;
			}

			return false;
		}
	} // class MLTAIndexCard

} // namespace TorroVan::Messages
