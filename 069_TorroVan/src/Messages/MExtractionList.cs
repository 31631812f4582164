// TorroVan.API/Messages/MExtractionList.cs
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{

	/// <summary>
	/// Message holding a list of MExtractionCreateData items, written as an 'extractions' element
	/// or property with one item per extraction.
	/// </summary>
	[Serializable]
	public class MExtractionList : IMessage
	{

		/// <summary>
		/// Starts empty, so a freshly built list still writes an empty extractions wrapper.
		/// </summary>
		public IList<MExtractionCreateData> Extractions = new List<MExtractionCreateData>();

		// constructors
		public MExtractionList()
		{
			InitializeSpecificFields();
		}

		public MExtractionList(MExtractionList toCopy)
		{
			// Only the list is new; its items are the same objects as the source's, unlike the
			// entries copy in MExternalTableListValuesEntriesData, which copies each item.
			Extractions = new List<MExtractionCreateData>(toCopy.Extractions);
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
			// Example: with this element at depth 1, the extractions wrapper is matched at depth
			// 2, and its extraction items at depth 3 are left to ListTools.
			var depth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no end tag to wait for, so Extractions keeps its current
			// items.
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
						// An unknown child is reported but not fatal; its nested nodes are then
						// passed over by the depth check.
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
			switch (context.XmlTextReader.Name)
			{
				case "extractions": // type: List
					// Items are expected under the tag 'extraction', matching the name
					// WriteToXMLElem uses.
					ListTools<MExtractionCreateData>.ReadListInElement(Extractions, context, "extraction", typeof(MExtractionCreateData));
					return true;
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
				context.XmlTextWriter.WriteStartElement("MExtractionList");
			}
			if ((defaultType != null) && !defaultType.Equals(GetType()))
			{
				// A subclass of MExtractionList written where MExtractionList is expected gets its
				// class name here.
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Written even when Extractions is empty, so the element always has exactly one
			// extractions child.
			context.XmlTextWriter.WriteStartElement("extractions");
			foreach (var tmp in Extractions)
			{
				// Each item gets the tag 'extraction' and the expected type MExtractionCreateData;
				// as those items have no fields, each comes out as an empty element unless it is a
				// subclass.
				tmp.WriteToXML(context, "extraction", typeof(MExtractionCreateData));
			}
			context.XmlTextWriter.WriteEndElement ();
		}

    // json serializers
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

         // Writes the object without a leading name, for use as an array item or a standalone
         // value.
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
            // Uses the caller's property name, or the class name when none is given, before
            // opening the object.
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else
        {
            context.JsonTextWriter.WritePropertyName("MExtractionList");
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

		protected virtual void WriteToJSONElem(SerializationContext context)
    {
			context.JsonTextWriter.WritePropertyName("extractions");
			context.JsonTextWriter.WriteStartArray();
			// Items become unnamed objects in the array, each empty unless it carries sdstype.
			foreach (var tmp in Extractions)
			{
				tmp.WriteToJSON(context, typeof(MExtractionCreateData));
			}
			context.JsonTextWriter.WriteEndArray();
    }

    // json deserializers
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Expects the reader inside the object and returns with it on the object's EndObject.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                 // Advances after every token; handlers must end on their value's last token, so
                 // the next token is the following property or the EndObject.
                 context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Only 'extractions' is recognized; any other property name returns false and is
            // skipped with its value.
            switch(context.JsonTextReader.Value.ToString())
            {

                case "extractions": // type: List
                    ListTools<MExtractionCreateData>.ReadListInJsonElement(Extractions, context, "extraction", typeof(MExtractionCreateData));
                    return true;
            }
            return false;
        }
    }
}
