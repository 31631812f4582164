/*
 * Holds two MCode values and a DateTime, and converts them to and from XML and JSON. Each format
 * has a public entry point that opens the element or object, adds an sdstype marker when needed,
 * and then calls a protected per-field method. The readers walk the children and pass each name to
 * a switch, which returns false for names it doesn't know. The per-field methods are virtual, so a
 * subclass can add cases and fields while reusing these loops.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MReservationInfo : IMessage
	{
		public MCode					Dcobject;
		public MCode					User;
		public System.DateTime			Date;
        public 							MReservationInfo()
		{
			InitializeSpecificFields();
		}
		
		
		public 							MReservationInfo(MReservationInfo toCopy)
		{
			
			// Activator.CreateInstance calls the constructor of the field's runtime type that
			// takes the source object as its single argument, so an MCode subclass comes back as
			// that subclass. A null field stays null, and a type without such a constructor makes
			// the call throw MissingMethodException.
			Dcobject                             = toCopy.Dcobject != null ? (MCode)Activator.CreateInstance(toCopy.Dcobject.GetType(), new object[]{toCopy.Dcobject})
				: null;
			User                                 = toCopy.User != null ? (MCode)Activator.CreateInstance(toCopy.User.GetType(), new object[]{toCopy.User})
				: null;
			Date		                              = toCopy.Date;
		}

		public virtual void				Initialize()
		{
			InitializeSpecificFields();
		}
		
		
		private void					InitializeSpecificFields()
		{
		}
		
		public virtual void				ReadFromXML(DeserializationContext context)
		{
			// Direct children sit one level below the current element. If the reader is on this
			// element at depth 2, the fields are elements at depth 3, and the closing tag at depth
			// 2 ends the loop.
			int                 limitDepth         = context.XmlTextReader.Depth+1;
			// A self-closing element has no end tag, so without this return the loop would read
			// past it into the following nodes.
			if (true == context.XmlTextReader.IsEmptyElement)
				return;

			while (true)
			{
				context.XmlTextReader.Read();
				// Only elements exactly at limitDepth are dispatched. Text nodes, and anything
				// inside an unknown child, are not elements at that depth, so later reads pass
				// over them.
				if (true == ((context.XmlTextReader.Depth == limitDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (false == ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (true == (context.XmlTextReader.Depth < limitDepth))
					break;
			}
		}
		
		protected virtual bool 			ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "dcobject": 	Dcobject	= (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				case "user": 	User	= (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				case "date":		Date	= XMLTools.ReadMandatoryDateTimeInElement(context); return true;

			}

			return false;
		}
	

		public virtual void				WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MReservationInfo");

			// The runtime class name is written only when it differs from the type the caller
			// expects. It must come before WriteToXMLElem, because an XmlWriter refuses attributes
			// once child content has started.
			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
					context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);


			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void			WriteToXMLElem(SerializationContext context)
		{

			XMLTools.WriteMessageInElement(Dcobject, context, "dcobject", typeof(MCode));
			XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
			XMLTools.WriteMandatoryDateTimeInElement(Date, context, "date");
		}

		public virtual void 			WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(GetType().Name);
				}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void				WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MReservationInfo");

			context.JsonTextWriter.WriteStartObject();

			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(GetType().Name);
				}


			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void			WriteToJSONElem(SerializationContext context)
		{

			JSONTools.WriteMessageInElement(Dcobject, context, "dcobject", typeof(MCode));
			JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
			JSONTools.WriteMandatoryDateTimeInElement(Date, context, "date");
		}

		public virtual void				ReadFromJSON(DeserializationContext context)
		{
			// The loop ends at the first EndObject token it reaches, so a handler that left part
			// of a nested object unread would end this object early.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (JsonToken.PropertyName == context.JsonTextReader.TokenType)
					if (false == ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool 			ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
				// Object-valued fields move the reader from the property name onto the value
				// before the helper runs, while the date case hands the reader over still on the
				// name.
				case "dcobject":	context.JsonTextReader.Read(); Dcobject     = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				case "user":	context.JsonTextReader.Read(); User     = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				case "date":		Date	= JSONTools.ReadMandatoryDateTimeInElement(context); return true;

			}

			return false;
		}
	}
}
