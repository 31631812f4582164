/*
 * Extends MRetentionDefinitionUpdateData with an MCode and two int values, and adds them to both
 * the XML and JSON forms. Every per-field method calls its base version first. Writers emit the
 * inherited fields before these three, and readers try this class's names only after the base
 * switch has declined them. The public entry points repeat the base shape with this class's own
 * default tag name, and construction, copying and Initialize also run the base step before their
 * own.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MRetentionDefinitionCreateData : MRetentionDefinitionUpdateData
	{
		public MCode					Code;
		public 							int	RetMinDuration;
		public 							int	RetVerDuration;


        public 							MRetentionDefinitionCreateData()
		{
			InitializeSpecificFields();
		}
		
		
		/// <summary>
		/// base(toCopy) runs first and copies the inherited Labels, Descriptions and Action; the
		/// two ints below are plain value copies.
		/// </summary>
		public 							MRetentionDefinitionCreateData(MRetentionDefinitionCreateData toCopy): base(toCopy)
		{
			
			Code                                 = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[]{toCopy.Code})
				: null;
			RetMinDuration		                      = toCopy.RetMinDuration;
			RetVerDuration		                      = toCopy.RetVerDuration;
		}

		/// <summary>
		/// Calls the base first, so inherited fields are set up before this class's own. Each class
		/// keeps its own private InitializeSpecificFields, so neither hides the other.
		/// </summary>
		public override void				Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		
		
		private void					InitializeSpecificFields()
		{
		}
		
		public override void				ReadFromXML(DeserializationContext context)
		{
			int                 limitDepth         = context.XmlTextReader.Depth+1;
			if (true == context.XmlTextReader.IsEmptyElement)
				return;

			while (true)
			{
				context.XmlTextReader.Read();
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
		
		protected override bool 			ReadFromXMLElem(DeserializationContext context)
		{
            // Base names are tried first, so a labels, descriptions or action tag never reaches
            // this switch, and a new field here must not reuse one of those names.
            if (true == base.ReadFromXMLElem(context))
                return true;

			switch(context.XmlTextReader.Name)
			{
				case "code": 	Code	= (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				// If the element is absent, this case never runs and the int keeps its previous
				// value, which is 0 for a new instance.
				case "retMinDuration":		RetMinDuration	= XMLTools.ReadMandatoryIntInElement(context); return true;
				case "retVerDuration":		RetVerDuration	= XMLTools.ReadMandatoryIntInElement(context); return true;

			}

			return false;
		}
	

		public override void				WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MRetentionDefinitionCreateData");

			// With defaultType typeof(MRetentionDefinitionUpdateData), an instance of this class
			// gets sdstype="MRetentionDefinitionCreateData", which is Type.Name without its
			// namespace. When defaultType equals its own type, no attribute is written.
			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
					context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);


			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void			WriteToXMLElem(SerializationContext context)
		{
			// The resulting element order is labels, descriptions, action, code, retMinDuration,
			// retVerDuration. Reading matches by name, so input may use any order.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMandatoryIntInElement(RetMinDuration, context, "retMinDuration");
			XMLTools.WriteMandatoryIntInElement(RetVerDuration, context, "retVerDuration");
		}

		public override void 			WriteToJSON(SerializationContext context, System.Type defaultType)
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

		public override void				WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MRetentionDefinitionCreateData");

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
		
		protected override void			WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMandatoryIntInElement(RetMinDuration, context, "retMinDuration");
			JSONTools.WriteMandatoryIntInElement(RetVerDuration, context, "retVerDuration");
		}

		public override void				ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (JsonToken.PropertyName == context.JsonTextReader.TokenType)
					if (false == ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected override bool 			ReadFromJSONElem(DeserializationContext context)
		{
            if (true == base.ReadFromJSONElem(context))
                return true;

			switch(context.JsonTextReader.Value.ToString())
			{
				case "code":	context.JsonTextReader.Read(); Code     = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
				case "retMinDuration":		RetMinDuration	= JSONTools.ReadMandatoryIntInElement(context); return true;
				case "retVerDuration":		RetVerDuration	= JSONTools.ReadMandatoryIntInElement(context); return true;

			}

			return false;
		}
	}
}
