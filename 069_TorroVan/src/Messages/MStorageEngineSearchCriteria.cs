using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// MStorageEngineSearchCriteria
	/// </summary>
	[System.Serializable]
	public class MStorageEngineSearchCriteria : MSearchCriteria
	{
		#region Public fields -------------------------------------------------
		/// <summary>
		/// Search filter on the engine code. A null value is read and written through the optional
		/// string helpers.
		/// </summary>
		public string CodeContaining;

		/// <summary>
		/// Nullable so that an absent filter can be told apart from an explicit false.
		/// </summary>
		public bool? SupportsNoRetentionDefinition;

		/// <summary>
		/// Cloned through its runtime type in the copy constructor, unlike the plain fields.
		/// </summary>
		public MCode SupportsRetentionDefinition;

		#endregion

		#region Constructors and instance initialization ----------------------
		public MStorageEngineSearchCriteria()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// The base copy constructor copies the inherited criteria first. The nested code gets a
		/// new instance of its own runtime type, which must have a copy constructor.
		/// </summary>
		public MStorageEngineSearchCriteria(MStorageEngineSearchCriteria toCopy) : base(toCopy)
		{
			CodeContaining = toCopy.CodeContaining;
			SupportsNoRetentionDefinition = toCopy.SupportsNoRetentionDefinition;
			SupportsRetentionDefinition = toCopy.SupportsRetentionDefinition != null ? (MCode)Activator.CreateInstance(toCopy.SupportsRetentionDefinition.GetType(), toCopy.SupportsRetentionDefinition) : null;
		}


		/// <summary>
		/// The base runs first, so a field that both levels set ends with this class's value.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();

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
		public override void ReadFromXML(DeserializationContext context)
		{
			// Same child-depth scan as the base, so inherited and own tags are read in one pass.
			int elementNestingLevel = context.XmlTextReader.Depth + 1;

			// A self-closing element is returned from at once, leaving every field as it was.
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
						// A tag known to neither the base nor this class is reported as a warning,
						// and reading goes on.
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
		protected override bool ReadFromXMLElem(DeserializationContext context) 
		{
			// Inherited tags are tried first. A tag here with the same name as a base tag would
			// never be reached.
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}

    		switch (context.XmlTextReader.Name) 
    		{
    			case "codeContaining":
    				CodeContaining = XMLTools.ReadOptionalStringInElement(context);
    				return true;

    			case "supportsNoRetentionDefinition":
    				// An optional bool can come back null, which keeps the filter unset.
    				SupportsNoRetentionDefinition = XMLTools.ReadOptionalBoolInElement(context);
    				return true;

    			case "supportsRetentionDefinition":
    				// The reader's nested type handling decides the concrete code type, which may
    				// be a subclass of MCode.
    				SupportsRetentionDefinition = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				// The default root tag is this class's name, not the base name, so readers can
				// tell the two apart.
				context.XmlTextWriter.WriteStartElement("MStorageEngineSearchCriteria");
			}

			// The type is tagged only when it differs from the type the reader expects.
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
        protected override void WriteToXMLElem(SerializationContext context)
        {
        	// Inherited elements come before this class's own ones in the output.
        	base.WriteToXMLElem(context);	// write all inherited properties first
        	XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
        	XMLTools.WriteOptionalBoolInElement(SupportsNoRetentionDefinition, context, "supportsNoRetentionDefinition");
        	XMLTools.WriteMessageInElement(SupportsRetentionDefinition, context, "supportsRetentionDefinition", typeof(MCode));
        }

        /// <summary>
        /// Write the message to a JSON writer
        /// </summary>
        /// <param name="context">JSON writing context</param>
		/// <param name="defaultType">pass null for explicit type serialization in the element</param>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
			// Writes an unnamed object, for use where no property name is wanted, such as in an
			// array.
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			if (rootTagOverride != null)
			{
				// The root tag override becomes the JSON property name.
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MStorageEngineSearchCriteria");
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
        protected override void WriteToJSONElem(SerializationContext context)
        {
        	// Inherited properties come before this class's own ones in the output.
        	base.WriteToJSONElem(context);	// write all inherited properties first
			JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			JSONTools.WriteOptionalBoolInElement(SupportsNoRetentionDefinition, context, "supportsNoRetentionDefinition");
			JSONTools.WriteMessageInElement(SupportsRetentionDefinition, context, "supportsRetentionDefinition", typeof(MCode));
        }

        /// <summary>
        /// Read a message from a JSON reader where the value of type has already been read
        /// </summary>
        /// <param name="context">JSON reading context</param>
        public override void ReadFromJSON(DeserializationContext context)
        {
			// The loop stops at this object's EndObject. Nested objects are consumed by the
			// helpers or by Skip, so their end tokens do not stop it early.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// Skipping consumes the unknown property's value as well as its name.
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
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
        	// Inherited properties take precedence over this class's cases below.
        	if (base.ReadFromJSONElem(context))	// first read all inherited properties
        	{
        		return true;
        	}

        	switch (context.JsonTextReader.Value.ToString())
        	{
    			case "codeContaining":
    				CodeContaining = JSONTools.ReadOptionalStringInElement(context);
    				return true;

    			case "supportsNoRetentionDefinition":
    				SupportsNoRetentionDefinition = JSONTools.ReadOptionalBoolInElement(context);
    				return true;

    			case "supportsRetentionDefinition":
    				// Nested message values need the reader on the value token. The string and
    				// bool helpers are handed the reader on the property name.
    				context.JsonTextReader.Read();
    				SupportsRetentionDefinition = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
    				return true;

			}
			return false;
        }
        #endregion
  
	}
}
