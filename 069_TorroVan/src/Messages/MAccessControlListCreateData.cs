using System;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
		[Serializable]
	public class MAccessControlListCreateData : MAccessControlListData
	{
		/// <summary>
		/// Default constructor. Initializes all fields to default values.
		/// </summary>
		public MAccessControlListCreateData () 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy-constructor. Makes a deep copy of a MAccessControlListCreateData object.
		/// </summary>
		public MAccessControlListCreateData(MAccessControlListCreateData toCopy): base(toCopy)
		{
			this.Code = toCopy.Code != null ? (TorroVan.Messages.MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[]{toCopy.Code}) : null;
		}

		/// <summary>
		/// Virtual initialization method. You can redefine this method for specific initializations.
		/// </summary>
		public override void Initialize () 
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		/// <summary>
		/// The default initialization method for specific fields of this class.
		/// </summary>
		private void InitializeSpecificFields () 
		{
		}


		/// <summary>
		/// The field code
		/// </summary>
		public TorroVan.Messages.MCode Code;

		/// <summary>
		/// Read the object from a XML file
		/// </summary>
		/// <param name="context">the data container</param>	
		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			int initialDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return;

			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initialDepth)
					break;
			}
		}

		/// <summary>
		/// Read a XML Element. This method is virtual and can be overriden to allwo specific tags in the XML.
		/// </summary>
		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if(base.ReadFromXMLElem(context))
				return true;

			switch (context.XmlTextReader.Name)
			{
			
			

			case "code":
				this.Code = (TorroVan.Messages.MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));
				return true;
				
			}

			return false;
		}

		/// <summary>
		/// Write the object into a XML file
		/// </summary>
		/// <param name="context">the data container</param>	
		/// <param name="rootTagOverride">an overriden tag name. If set to null, the default tag for the object is used, e.g. MStandardEntity.</param>	
		/// <param name="defaultType">the default type</param>	
		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAccessControlListCreateData");

			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Write a XML Element. This method is virtual and can be overriden to allwo specific tags in the XML.
		/// </summary>
		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToXMLElem(context);

			// FIELD CODE END

			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(TorroVan.Messages.MCode));


		}

		/// <summary>
		/// Write the object into a JSON file
		/// </summary>
		/// <param name="context">the data container</param>	
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Write the object into a JSON file
		/// </summary>
		/// <param name="context">the data container</param>	
		/// <param name="rootTagOverride">an overriden tag name. If set to null, the default tag for the object is used.</param>	
		/// <param name="defaultType">the default type</param>	
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MAccessControlListCreateData");
			context.JsonTextWriter.WriteStartObject();

			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Write a JSON Element. This method is virtual and can be overriden to allwo specific tags in the JSON.
		/// </summary>
		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToJSONElem(context);
			
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(TorroVan.Messages.MCode));
		}

		/// <summary>
		/// Read the object from a JSON file
		/// </summary>
		/// <param name="context">the data container</param>	
		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Read a JSON Element. This method is virtual and can be overriden to allwo specific tags in the JSON.
		/// </summary>
		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;

			switch (context.JsonTextReader.Value.ToString())
			{
			
			

			case "code":
				context.JsonTextReader.Read();
				this.Code = (TorroVan.Messages.MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));
				return true;
				
			}

			return false;
		}
	}
}
