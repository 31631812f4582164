// TorroVan.API/Messages/MExternalTableListValueData.cs
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{

	/// <summary>
	/// Message with a code, localized label and description lists and a type string, written to and
	/// read from XML and JSON by the methods below through its public fields.
	/// </summary>
	[Serializable]
	public class MExternalTableListValueData : IMessage
	{

		public MCode Code;

		/// <summary>
		/// Inside this class an expression such as Type = ... means this string field, while Type
		/// in a parameter or type position, as in the writers' defaultType, still resolves to
		/// System.Type.
		/// </summary>
		public string Type;

		/// <summary>
		/// Both lists start empty rather than null, so the writers can enumerate them on a fresh
		/// instance and the readers have a target list to hand to ListTools.
		/// </summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

		// constructors
		public MExternalTableListValueData()
		{
			InitializeSpecificFields();
		}

		public MExternalTableListValueData(MExternalTableListValueData toCopy)
		{
			// Code is recreated with its runtime type by passing the source to that type's
			// constructor, so a subclass of MCode stays a subclass in the copy; a null Code stays
			// null, and a type without such a constructor makes Activator.CreateInstance throw.
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			// The lists are new, but their elements are the same label and description objects as
			// the source's, so editing one in place shows in both copies.
			Labels = new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			Type = toCopy.Type;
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
			// Fields are child elements one level below this element; for example, if this element
			// is at depth 2, its fields are matched at depth 3 and the loop stops on its end tag
			// back at depth 2.
			var depth = context.XmlTextReader.Depth + 1;
			// A self-closing tag has no children and no end tag, so reading on would walk into the
			// nodes that follow it.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while (true)
			{
				// Each pass advances one node; anything deeper than the child depth, including the
				// contents of an unrecognised element, matches neither branch and is passed over.
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// The tag name is pushed before dispatch and popped after, so the warning
					// below is recorded while that name is the current context; push and pop must
					// stay paired.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
						
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < depth)
				{
					// Leaves the reader on this element's own end tag for the caller.
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Dispatch is by tag name alone, so fields may arrive in any order, and a repeated
			// code or type tag replaces the earlier value.
			switch (context.XmlTextReader.Name)
			{
				case "code": // type: MCode
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "labels": // type: List
					// The existing Labels list is handed over as the target, with 'label' as the
					// item tag; these names must match what WriteToXMLElem writes.
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions": // type: List
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
				case "type": // type: String
					Type = XMLTools.ReadMandatoryStringInElement(context);
					return true;
			}
			return false;
		}

		/// <summary>
		/// rootTagOverride lets a container name the element, as the lists below use 'label' and
		/// 'description'; without it the class name is used.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{

			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else
			{
				context.XmlTextWriter.WriteStartElement("MExternalTableListValueData");
			}
			// Example: a label written with defaultType MLocalizedLabel gets no attribute if it is
			// exactly that type, but a subclass instance gets sdstype with its class name; a null
			// defaultType never writes it. It must precede WriteToXMLElem, because XML attributes
			// cannot follow child content.
			if ((defaultType != null) && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			// The wrapper elements are written even for empty lists, giving an empty labels or
			// descriptions element.
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (var tmp in Labels)
			{
				tmp.WriteToXML(context, "label", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement ();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (var tmp in Descriptions)
			{
				tmp.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement ();
			XMLTools.WriteMandatoryStringInElement (Type, context, "type"); // type: string
		}

    // json serializers
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

         // Writes an unnamed object, the form used for array items such as the labels below.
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
        // This overload writes a property name first and then the object, for use as a property
        // value inside an enclosing object.
        if (rootTagOverride != null)
        {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else
        {
            context.JsonTextWriter.WritePropertyName("MExternalTableListValueData");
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
			context.JsonTextWriter.WritePropertyName("labels");
			// Unlike XML, JSON lists are arrays of unnamed objects; the item tag names are not
			// written.
			context.JsonTextWriter.WriteStartArray();
			foreach (var tmp in Labels)
			{
				tmp.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var tmp in Descriptions)
			{
				tmp.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryStringInElement (Type, context, "type");
    }

    // json deserializers
    public virtual void ReadFromJSON(DeserializationContext context)
    {
        // Expects the reader inside this object, past its StartObject, and returns with it on the
        // matching EndObject.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            // Only the inner if belongs to this one, so the Read below runs on every pass; an
            // unknown property is skipped together with its whole value.
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                 // Each handler must leave the reader on the last token of its value, or this Read
                 // lands inside the value and a nested EndObject ends the loop early.
                 context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value is the property name here, since ReadFromJSON only calls this on a
            // PropertyName token.
            switch(context.JsonTextReader.Value.ToString())
            {

                case "code": // type: MCode
                    // Moves from the property name onto its value before reading the code object;
                    // the other cases do not advance here.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "labels": // type: List
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions": // type: List
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "type": // type: String
                    Type = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
