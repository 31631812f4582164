// TorroVan.API/Messages/MExternalTableListValuesEntriesData.cs
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{

	/// <summary>
	/// Message wrapping a list of code-and-label entries, written as an 'entries' element with one
	/// 'entry' element per item in XML and as an 'entries' array in JSON.
	/// </summary>
	[Serializable]
	public class MExternalTableListValuesEntriesData : IMessage
	{

		/// <summary>
		/// Starts empty, so writing a fresh instance yields an empty entries wrapper or array, and
		/// reading has a list to hand to ListTools.
		/// </summary>
		public IList<MExternalTableListValueEntryData> Entries = new List<MExternalTableListValueEntryData>();

		// constructors
		public MExternalTableListValuesEntriesData()
		{
			InitializeSpecificFields();
		}

		public MExternalTableListValuesEntriesData(MExternalTableListValuesEntriesData toCopy)
		{
			// Each entry is copied too, so changing an entry of the copy leaves the source alone.
			Entries = new List<MExternalTableListValueEntryData>();
			// Example: copying a source whose entries are [A, null] gives a new list holding a
			// fresh copy of A, built through A's runtime type, followed by null.
			foreach (MExternalTableListValueEntryData entry in toCopy.Entries)
				Entries.Add(entry != null ? (MExternalTableListValueEntryData)Activator.CreateInstance(entry.GetType(), new object[] { entry }) : null);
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
			// The entries wrapper is a child at depth + 1; the entry elements inside it are a
			// level deeper and are read by ListTools, not by this loop.
			var depth = context.XmlTextReader.Depth + 1;
			// An empty self-closing element leaves Entries as it was, since nothing is read.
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
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
						
					// Popped for every child, known or unknown, keeping the context stack
					// balanced.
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
				case "entries": // type: List
					// 'entry' is the expected item tag and MExternalTableListValueEntryData the
					// item type; both must match what WriteToXMLElem writes.
					ListTools<MExternalTableListValueEntryData>.ReadListInElement(Entries, context, "entry", typeof(MExternalTableListValueEntryData));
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
				context.XmlTextWriter.WriteStartElement("MExternalTableListValuesEntriesData");
			}
			if ((defaultType != null) && !defaultType.Equals(GetType()))
			{
				// Written only when the caller expects another type here; a plain instance carries
				// no attribute.
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Written even for an empty list, giving one wrapper element with no items.
			context.XmlTextWriter.WriteStartElement("entries");
			foreach (var tmp in Entries)
			{
				// Each item is named 'entry' and told its expected type, so only subclass items
				// gain an sdstype attribute.
				tmp.WriteToXML(context, "entry", typeof(MExternalTableListValueEntryData));
			}
			context.XmlTextWriter.WriteEndElement ();
		}

    // json serializers
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

         // Same object shape as the named overload below, without the leading property name.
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
            // The name must come before WriteStartObject, because the object is the value of this
            // property.
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else
        {
            context.JsonTextWriter.WritePropertyName("MExternalTableListValuesEntriesData");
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
			context.JsonTextWriter.WritePropertyName("entries");
			context.JsonTextWriter.WriteStartArray();
			// Items are written in list order, so the order of Entries is the order of the array.
			foreach (var tmp in Entries)
			{
				tmp.WriteToJSON(context, typeof(MExternalTableListValueEntryData));
			}
			context.JsonTextWriter.WriteEndArray();
    }

    // json deserializers
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Relies on the reader being inside this object on entry, and ends on its EndObject.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                 // Runs after every token, including after a handled or skipped property, so each
                 // handler must end on the last token of its value.
                 context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value holds the property name, as only PropertyName tokens reach this method.
            switch(context.JsonTextReader.Value.ToString())
            {

                case "entries": // type: List
                    // The item tag 'entry' is still passed, although the JSON writer above emits
                    // unnamed array items.
                    ListTools<MExternalTableListValueEntryData>.ReadListInJsonElement(Entries, context, "entry", typeof(MExternalTableListValueEntryData));
                    return true;
            }
            return false;
        }
    }
}
