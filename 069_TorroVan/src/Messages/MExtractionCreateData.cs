// TorroVan.API/Messages/MExtractionCreateData.cs
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message with no fields; it writes an element or object that is empty apart from an optional
	/// sdstype marker, and reading only consumes and reports its content. It is the item type of
	/// MExtractionList.
	/// </summary>
	[Serializable]
	public class MExtractionCreateData : IMessage
	{

		// constructors
		public MExtractionCreateData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// With no fields there is nothing to copy, so the new instance matches a default one.
		/// </summary>
		public MExtractionCreateData(MExtractionCreateData toCopy)
		{
		}

		// initialize
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		// serializers/desrializers
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Even with no fields, the loop walks to this element's end tag, leaving the caller's
			// reader where it would be for any other message.
			var depth = context.XmlTextReader.Depth + 1;
			// This is the usual case, since WriteToXML writes no children and XmlWriter closes an
			// element with no content as a self-closing tag.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while (true)
			{
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						// Every child element lands here, since ReadFromXMLElem recognizes none.
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
						
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < depth)
				{
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// The switch has no cases, so every name returns false.
			switch (context.XmlTextReader.Name)
			{
			}
			return false;
		}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{

			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else
			{
				context.XmlTextWriter.WriteStartElement("MExtractionCreateData");
			}
			if ((defaultType != null) && !defaultType.Equals(GetType()))
			{
				// This attribute is the only content this message can write, for example for a
				// subclass instance written as an extraction list item.
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Nothing to write here; a subclass can override this to add children inside the element
		/// opened by WriteToXML.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
		}

    // json serializers
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

         context.JsonTextWriter.WriteStartObject();
         if ((defaultType != null) && !defaultType.Equals(GetType()))
         {
             context.JsonTextWriter.WritePropertyName("sdstype");
             context.JsonTextWriter.WriteValue(GetType().Name);
         }
         WriteToJSONElem(context);
         context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
        if (rootTagOverride != null)
        {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else
        {
            context.JsonTextWriter.WritePropertyName("MExtractionCreateData");
        }
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && !defaultType.Equals(GetType()))
        {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
    }

		/// <summary>
		/// Nothing to write, so the object holds at most the sdstype property.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
    {
    }

    // json deserializers
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Every property is unknown here, so each is skipped with its value until the EndObject is
        // reached.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                 context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // With no cases, every property returns false and is skipped by the caller.
            switch(context.JsonTextReader.Value.ToString())
            {
            }
            return false;
        }
    }
}
