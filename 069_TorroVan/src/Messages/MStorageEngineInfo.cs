using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// MStorageEngineInfo
	/// </summary>
	[System.Serializable]
	public class MStorageEngineInfo : IMessage
	{
		#region Public fields -------------------------------------------------
		/// <summary>
		/// Cloned by the copy constructor through its runtime type, so a subclass instance stays a
		/// subclass in the copy.
		/// </summary>
		public MCode Code;

		public MState State;

		public bool SupportsRetention;

		public bool SupportsNoRetention;

		#endregion

		#region Constructors and instance initialization ----------------------
		/// <summary>
		/// Builds an empty message. Every field keeps its language default until it is read or
		/// assigned.
		/// </summary>
		public MStorageEngineInfo()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Makes a deep copy of the nested messages. Each nested runtime type needs a public
		/// constructor that takes an instance of itself, or Activator.CreateInstance throws. A null
		/// member stays null.
		/// </summary>
		public MStorageEngineInfo(MStorageEngineInfo toCopy)
		{
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
			// Plain bools are copied by value, so the copy shares no state with the source.
			SupportsRetention = toCopy.SupportsRetention;
			SupportsNoRetention = toCopy.SupportsNoRetention;
		}


		/// <summary>
		/// Virtual so that subclasses can chain their own field setup after the base setup.
		/// </summary>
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
			// Direct children sit one level below the element the reader is on now. Only nodes at
			// exactly that depth are handled as fields. Deeper nodes are passed over by this loop,
			// so a helper that does not consume its own subtree does no harm.
			int elementNestingLevel = context.XmlTextReader.Depth + 1;

			// A self-closing element has no children and no end tag. Reading on would walk into
			// the parent's siblings.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			do
			{
				context.XmlTextReader.Read();

				// Text, comments and whitespace at child depth fail the element test and are
				// passed over.
				if (context.XmlTextReader.Depth == elementNestingLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The context is pushed before dispatch and popped after it, so any warning or
					// error raised while reading the child carries that child's tag name.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
					{
						// An unrecognised child only adds a warning and reading goes on. Newer
						// senders with extra tags therefore do not break this reader.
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
    		// Tag names are matched case-sensitively. Each tag must match the name the writer uses
    		// below, or round trips lose the field.
    		switch (context.XmlTextReader.Name) 
    		{
    			case "code":
    				Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
    				return true;

    			case "state":
    				State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
    				return true;

    			case "supportsRetention":
    				SupportsRetention = XMLTools.ReadMandatoryBoolInElement(context);
    				return true;

    			case "supportsNoRetention":
    				SupportsNoRetention = XMLTools.ReadMandatoryBoolInElement(context);
    				return true;

			}
			// Returning false lets the caller log the tag, and lets a subclass try its own tags
			// first.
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
				context.XmlTextWriter.WriteStartElement("MStorageEngineInfo");
			}

			// The sdstype attribute is written only when a default type is given and this
			// instance's runtime type differs from it. With a null default type, no attribute is
			// written.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			// The child elements are written in the same order as the JSON properties.
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write members of this class into XML
        /// </summary>
        /// <param name="context">XML writing context</param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
        	XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
        	XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
        	XMLTools.WriteMandatoryBoolInElement(SupportsRetention, context, "supportsRetention");
        	XMLTools.WriteMandatoryBoolInElement(SupportsNoRetention, context, "supportsNoRetention");
        }

        /// <summary>
        /// Write the message to a JSON writer
        /// </summary>
        /// <param name="context">JSON writing context</param>
		/// <param name="defaultType">pass null for explicit type serialization in the element</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
			// This overload is for an unnamed object, such as an array item or the root value. The
			// other overload writes a property name first.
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
				// In JSON the root tag becomes the property name that holds the object.
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MStorageEngineInfo");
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
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
			JSONTools.WriteMandatoryBoolInElement(SupportsRetention, context, "supportsRetention");
			JSONTools.WriteMandatoryBoolInElement(SupportsNoRetention, context, "supportsNoRetention");
        }

        /// <summary>
        /// Read a message from a JSON reader where the value of type has already been read
        /// </summary>
        /// <param name="context">JSON reading context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
			// The caller has already advanced past the opening of the object. The loop ends on
			// this object's EndObject, and that token is left as the current token.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						// Skip passes over an unknown property together with its whole value, so
						// nested objects or arrays in it are not read as fields of this message.
						context.JsonTextReader.Skip();
					}
				}

				// Moves to the next token after each handled property, whether it was skipped or
				// read.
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
        	// Value is the property name only while the token is a PropertyName. ReadFromJSON
        	// checks this before calling here.
        	switch (context.JsonTextReader.Value.ToString())
        	{
    			case "code":
    				// Nested messages need the reader moved onto their value first. The bool
    				// helpers below are called with the reader still on the property name.
    				context.JsonTextReader.Read();
    				Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
    				return true;

    			case "state":
    				context.JsonTextReader.Read();
    				State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
    				return true;

    			case "supportsRetention":
    				SupportsRetention = JSONTools.ReadMandatoryBoolInElement(context);
    				return true;

    			case "supportsNoRetention":
    				SupportsNoRetention = JSONTools.ReadMandatoryBoolInElement(context);
    				return true;

			}
			return false;
        }
        #endregion

		
	}
}
