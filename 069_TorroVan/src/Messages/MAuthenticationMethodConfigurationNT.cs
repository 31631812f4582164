/*
 * Adds one Domain string to the base method configuration and reads and writes it in XML and JSON,
 * with the same dispatch as the other method configurations. The readers try base names before
 * domain, and the writers emit the base fields before domain. Domain goes through the Mandatory
 * helpers in both formats.
 */
namespace TorroVan.Messages
{
	using System;
	using TorroVan.LowLevel;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	
	[System.Serializable]
	public class MAuthenticationMethodConfigurationNT : MAuthenticationMethodConfigurationBase
	{
		public System.String Domain;
		
		public MAuthenticationMethodConfigurationNT()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Inherited fields are copied by the base copy constructor, then Domain; the string is
		/// shared, and strings are immutable.
		/// </summary>
		public MAuthenticationMethodConfigurationNT(MAuthenticationMethodConfigurationNT toCopy):base(toCopy)
		{
			Domain = toCopy.Domain;
		}
		
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		
		void InitializeSpecificFields()
		{
		}
		
		/// <summary>
		/// Reads the children one level below the current element. A self-closing element returns
		/// at once because it has no end tag for the loop to stop on, and each unknown child logs a
		/// warning under its own tag name.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int rootDepth = (context.XmlTextReader.Depth + 1);
			if (context.XmlTextReader.IsEmptyElement)
				return ;
			while (true)
			{
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == rootDepth) & (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!(ReadFromXMLElem(context)))
					{
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else
				{
					if (context.XmlTextReader.Depth < rootDepth)
						break;
				}
			}
		}
		
		/// <summary>
		/// True when the base or the domain case consumed the element; the base is asked first.
		/// </summary>
		override protected bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch (context.XmlTextReader.Name)
			{
				case "domain":
				{
					Domain = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				default:
				{
					return false;
				}
			}
		}
		
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if ((rootTagOverride != null))
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthenticationMethodConfigurationNT");
			}
			// Adds sdstype only when defaultType is given and is not exactly this runtime type,
			// for example a base-typed slot that holds an NT instance.
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		override protected void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(Domain, context, "domain");
		}
		
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Writes a property name first, so it must run inside an enclosing JSON object; the other
		/// overload writes the object alone.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if ((rootTagOverride != null))
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthenticationMethodConfigurationNT");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		override protected void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(Domain, context, "domain");
		}
		
		/// <summary>
		/// Stops at this object's EndObject. An unknown property is skipped together with its whole
		/// value, so nested EndObject tokens never end the loop early.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject))
			{
				if ((
							(context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) 
							&& (!(ReadFromJSONElem(context)))))
				{
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		override protected bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			// On the PropertyName token this is called on, Value holds the key.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "domain":
				{
					Domain = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				default:
				{
					return false;
				}
			}
		}
	}
}
