/*
 * Adds an MState value on top of MRetentionDefinitionCreateData, so the full set is the update
 * fields, the create fields and this state. Each per-field writer and reader defers to both base
 * classes in turn before handling state, and the entry points only change the default tag name.
 * The copy constructor reaches the root class through two base(toCopy) calls before copying State.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MRetentionDefinitionInfo : MRetentionDefinitionCreateData
	{
		public MState					State;


        public 							MRetentionDefinitionInfo()
		{
			InitializeSpecificFields();
		}
		
		
		/// <summary>
		/// Both base copy constructors finish first, and then State is rebuilt through
		/// Activator.CreateInstance on its runtime type, with null kept as null.
		/// </summary>
		public 							MRetentionDefinitionInfo(MRetentionDefinitionInfo toCopy): base(toCopy)
		{
			
			State                                = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new object[]{toCopy.State})
				: null;
		}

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
				// The depth rule is the same as in the base types. With the reader on the root
				// element at depth 0, limitDepth is 1, and only depth-1 elements are dispatched.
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
            // The name check walks three levels: the UpdateData switch, then the CreateData
            // switch, then this one. As a result, state is matched only after all inherited names
            // have been tried.
            if (true == base.ReadFromXMLElem(context))
                return true;

			switch(context.XmlTextReader.Name)
			{
				case "state": 	State	= (MState)XMLTools.ReadCompatibleObject(context, typeof(MState)); return true;

			}

			return false;
		}
	

		public override void				WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MRetentionDefinitionInfo");

			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
					context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);


			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void			WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			// State comes last in the output, after every inherited field.
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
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
				context.JsonTextWriter.WritePropertyName("MRetentionDefinitionInfo");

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
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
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
				// The reader is moved onto the value before ReadCompatibleObject runs, as for the
				// inherited object fields. A missing state property leaves State null on a new
				// instance.
				case "state":	context.JsonTextReader.Read(); State     = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState)); return true;

			}

			return false;
		}
	}
}
