// TorroVan.API/Messages/MExternalTableListValueEntryData.cs
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message pairing a code with a single label string, using the same XML and JSON read and
	/// write pattern; it is the item type of the entries list in
	/// MExternalTableListValuesEntriesData.
	/// </summary>
	[Serializable]
	public class MExternalTableListValueEntryData : IMessage
	{

		public MCode Code;

		/// <summary>
		/// Label is read and written with the optional string helpers, unlike the type string of
		/// MExternalTableListValueData, which uses the mandatory ones.
		/// </summary>
		public string Label;

		// constructors
		public MExternalTableListValueEntryData()
		{
			InitializeSpecificFields();
		}

		public MExternalTableListValueEntryData(MExternalTableListValueEntryData toCopy)
		{
			// Code is rebuilt through its runtime type's constructor that takes the source, so the
			// copy does not share the MCode object; a null Code stays null.
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			// Strings are immutable, so sharing the reference is enough.
			Label = toCopy.Label;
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
			// Example: an entry element inside an entries list at depth d has its code and label
			// children matched at d + 1.
			var depth = context.XmlTextReader.Depth + 1;
			// An entry written as a self-closing tag returns here with both fields unchanged.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while (true)
			{
				// Nodes deeper than the child level, such as the contents of an unknown tag, match
				// neither branch and are passed over.
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
						
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < depth)
				{
					// Reached on this element's own end tag, which stays the current node for the
					// caller.
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Only 'code' and 'label' are known; any other child name returns false and is logged
			// as a warning by ReadFromXML.
			switch (context.XmlTextReader.Name)
			{
				case "code": // type: MCode
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "label": // type: String
					Label = XMLTools.ReadOptionalStringInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MExternalTableListValueEntryData");
			}
			if ((defaultType != null) && !defaultType.Equals(GetType()))
			{
				// A subclass of this entry written where the plain type is expected, such as
				// inside an entries list, is tagged with its class name.
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			// The reading side matches these by name, so their order here is not required by
			// ReadFromXMLElem.
			XMLTools.WriteOptionalStringInElement (Label, context, "label"); // type: string
		}

    // json serializers
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

         // Used for the items of the JSON entries array, which are unnamed objects.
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
            context.JsonTextWriter.WritePropertyName("MExternalTableListValueEntryData");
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
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteOptionalStringInElement (Label, context, "label");
    }

    // json deserializers
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Must be entered with the reader inside the object; it returns with the reader on this
        // object's EndObject.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            // Unknown properties are skipped with their values; the Read below runs on every pass,
            // since only the inner if belongs to this one.
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                 context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch(context.JsonTextReader.Value.ToString())
            {

                case "code": // type: MCode
                    // The code case advances to the value itself, while the label case calls the
                    // string helper still positioned on the property name.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "label": // type: String
                    Label = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
