using System;
using System.Collections;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{

		[Serializable]
	public class MAccessControlListData : IMessage
	{
		/// <summary>
		/// Default constructor. Initializes all fields to default values.
		/// </summary>
		public MAccessControlListData () 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy-constructor. Makes a deep copy of a MAccessControlListData object.
		/// </summary>
		public MAccessControlListData(MAccessControlListData toCopy)
		{
			this.Labels = new System.Collections.Generic.List<TorroVan.Messages.MLocalizedLabel>(toCopy.Labels);
			this.Descriptions = new System.Collections.Generic.List<TorroVan.Messages.MLocalizedDescription>(toCopy.Descriptions);
			this.Roles = new System.Collections.Generic.List<TorroVan.Messages.MAccessControlListRole>(toCopy.Roles);
			this.Entries = new System.Collections.Generic.List<TorroVan.Messages.MAccessControlListEntryData>(toCopy.Entries);
		}

		/// <summary>
		/// Virtual initialization method. You can redefine this method for specific initializations.
		/// </summary>
		public virtual void Initialize () 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// The default initialization method for specific fields of this class.
		/// </summary>
		private void InitializeSpecificFields () 
		{
		}


		/// <summary>
		/// The field labels
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MLocalizedLabel> Labels = new System.Collections.Generic.List<TorroVan.Messages.MLocalizedLabel>();

		/// <summary>
		/// The field descriptions
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MLocalizedDescription> Descriptions = new System.Collections.Generic.List<TorroVan.Messages.MLocalizedDescription>();

		/// <summary>
		/// The field roles
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MAccessControlListRole> Roles = new System.Collections.Generic.List<TorroVan.Messages.MAccessControlListRole>();

		/// <summary>
		/// The field entries
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MAccessControlListEntryData> Entries = new System.Collections.Generic.List<TorroVan.Messages.MAccessControlListEntryData>();

		/// <summary>
		/// Read the object from a XML file
		/// </summary>
		/// <param name="context">the data container</param>	
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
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
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
			
			

			case "labels":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MLocalizedLabel>.ReadListInElement(this.Labels, context, "label", typeof(TorroVan.Messages.MLocalizedLabel));
				return true;
				
			
			case "descriptions":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MLocalizedDescription>.ReadListInElement(this.Descriptions, context, "description", typeof(TorroVan.Messages.MLocalizedDescription));
				return true;
				
			
			case "roles":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MAccessControlListRole>.ReadListInElement(this.Roles, context, "role", typeof(TorroVan.Messages.MAccessControlListRole));
				return true;
				
			
			case "entries":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MAccessControlListEntryData>.ReadListInElement(this.Entries, context, "entry", typeof(TorroVan.Messages.MAccessControlListEntryData));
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
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAccessControlListData");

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
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// FIELD LABELS END

			context.XmlTextWriter.WriteStartElement("labels");
			foreach (TorroVan.Messages.MLocalizedLabel item in this.Labels)
			{
				item.WriteToXML(context, "label", typeof(TorroVan.Messages.MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			// FIELD DESCRIPTIONS END

			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (TorroVan.Messages.MLocalizedDescription item in this.Descriptions)
			{
				item.WriteToXML(context, "description", typeof(TorroVan.Messages.MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			// FIELD ROLES END

			context.XmlTextWriter.WriteStartElement("roles");
			foreach (TorroVan.Messages.MAccessControlListRole item in this.Roles)
			{
				item.WriteToXML(context, "role", typeof(TorroVan.Messages.MAccessControlListRole));
			}
			context.XmlTextWriter.WriteEndElement();
			// FIELD ENTRIES END

			context.XmlTextWriter.WriteStartElement("entries");
			foreach (TorroVan.Messages.MAccessControlListEntryData item in this.Entries)
			{
				item.WriteToXML(context, "entry", typeof(TorroVan.Messages.MAccessControlListEntryData));
			}
			context.XmlTextWriter.WriteEndElement();

		}

		/// <summary>
		/// Write the object into a JSON file
		/// </summary>
		/// <param name="context">the data container</param>	
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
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
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MAccessControlListData");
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
		protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			
			context.JsonTextWriter.WritePropertyName("labels");
			{
				context.JsonTextWriter.WriteStartArray();
				foreach (TorroVan.Messages.MLocalizedLabel item in this.Labels)
				{
					item.WriteToJSON(context,  typeof(TorroVan.Messages.MLocalizedLabel));
				}
				context.JsonTextWriter.WriteEndArray();
			}
			
			context.JsonTextWriter.WritePropertyName("descriptions");
			{
				context.JsonTextWriter.WriteStartArray();
				foreach (TorroVan.Messages.MLocalizedDescription item in this.Descriptions)
				{
					item.WriteToJSON(context,  typeof(TorroVan.Messages.MLocalizedDescription));
				}
				context.JsonTextWriter.WriteEndArray();
			}
			
			context.JsonTextWriter.WritePropertyName("roles");
			{
				context.JsonTextWriter.WriteStartArray();
				foreach (TorroVan.Messages.MAccessControlListRole item in this.Roles)
				{
					item.WriteToJSON(context,  typeof(TorroVan.Messages.MAccessControlListRole));
				}
				context.JsonTextWriter.WriteEndArray();
			}
			
			context.JsonTextWriter.WritePropertyName("entries");
			{
				context.JsonTextWriter.WriteStartArray();
				foreach (TorroVan.Messages.MAccessControlListEntryData item in this.Entries)
				{
					item.WriteToJSON(context,  typeof(TorroVan.Messages.MAccessControlListEntryData));
				}
				context.JsonTextWriter.WriteEndArray();
			}
		}

		/// <summary>
		/// Read the object from a JSON file
		/// </summary>
		/// <param name="context">the data container</param>	
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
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
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
			
			

			case "labels":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MLocalizedLabel>.ReadListInJsonElement(this.Labels, context, "label", typeof(TorroVan.Messages.MLocalizedLabel));
				return true;
				
			
			case "descriptions":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MLocalizedDescription>.ReadListInJsonElement(this.Descriptions, context, "description", typeof(TorroVan.Messages.MLocalizedDescription));
				return true;
				
			
			case "roles":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MAccessControlListRole>.ReadListInJsonElement(this.Roles, context, "role", typeof(TorroVan.Messages.MAccessControlListRole));
				return true;
				
			
			case "entries":
				ZalmeZa.Tools.ListTools<TorroVan.Messages.MAccessControlListEntryData>.ReadListInJsonElement(this.Entries, context, "entry", typeof(TorroVan.Messages.MAccessControlListEntryData));
				return true;
				
			
			}

			return false;
		}
	}
}
