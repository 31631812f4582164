/*
 * Holds the top-level settings, which are a default method object typed as MCode, an external flag
 * and password, and a list of IP strings, and moves them to and from XML and JSON. The readers
 * walk direct children or properties and dispatch them by name to ReadFromXMLElem or
 * ReadFromJSONElem. The writers open an element or object, add sdstype when the runtime type
 * differs from the declared one, and write the four fields. The class has no base, so its members
 * are virtual rather than overrides.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Collections.Generic;
	using TorroVan.LowLevel;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	
	[System.Serializable]
	public class MAuthenticationMethodConfigurationMain : IMessage
	{
		public MCode DefaultMethod;
		
		public System.Boolean ExternalEnabled;
		
		public System.String ExternalPassword;
		
		/// <summary>
		/// Created at construction, so a new instance holds an empty list, not null; the readers
		/// fill this same list instance.
		/// </summary>
		public System.Collections.Generic.IList<string> ExternalIPs = new System.Collections.Generic.List<string>();
		
		public MAuthenticationMethodConfigurationMain()
		{
			InitializeSpecificFields();
		}
		
		public MAuthenticationMethodConfigurationMain(MAuthenticationMethodConfigurationMain toCopy)
		{
			// Deep-copies DefaultMethod by calling a constructor of its runtime type that accepts
			// the instance. Activator throws MissingMethodException if that type has no such
			// constructor.
			DefaultMethod = ((toCopy.DefaultMethod == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.DefaultMethod.GetType(), toCopy.DefaultMethod))));
			ExternalEnabled = toCopy.ExternalEnabled;
			ExternalPassword = toCopy.ExternalPassword;
			// A new list, so adding to or removing from either instance's ExternalIPs leaves the
			// other unchanged. The immutable strings themselves are shared.
			ExternalIPs = new List<string>(toCopy.ExternalIPs);
		}
		
		virtual public void Initialize()
		{
			InitializeSpecificFields();
		}
		
		void InitializeSpecificFields()
		{
		}
		
		/// <summary>
		/// Same child-walking loop as the method configurations: children sit at rootDepth, a
		/// self-closing root returns at once, and each unknown tag logs a warning under its own
		/// name.
		/// </summary>
		virtual public void ReadFromXML(DeserializationContext context)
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
		
		virtual protected bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "defaultMethod":
				{
					// The helper gets MCode as the expected type and its result is cast; a result
					// of any other type would raise InvalidCastException.
					DefaultMethod = ((MCode)(XMLTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
				}
				case "externalEnabled":
				{
					ExternalEnabled = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				}
				case "externalPassword":
				{
					ExternalPassword = XMLTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "externalIPs":
				{
					// Item elements are named externalIP, matching the writer below.
					XMLTools.ReadStringListInElement(ExternalIPs, context, "externalIP");
					return true;
				}
				default:
				{
					return false;
				}
			}
		}
		
		virtual public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if ((rootTagOverride != null))
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthenticationMethodConfigurationMain");
			}
			if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		virtual protected void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(DefaultMethod, context, "defaultMethod", typeof(MCode));
			XMLTools.WriteMandatoryBoolInElement(ExternalEnabled, context, "externalEnabled");
			XMLTools.WriteOptionalStringInElement(ExternalPassword, context, "externalPassword");
			// The wrapper is always written, so an empty list still produces <externalIPs />; each
			// entry becomes one externalIP child.
			context.XmlTextWriter.WriteStartElement("externalIPs");
			foreach (string elem in ExternalIPs)
			{
				XMLTools.WriteMandatoryStringInElement(elem, context, "externalIP");
			}
			context.XmlTextWriter.WriteEndElement();
		}
		
		virtual public void WriteToJSON(SerializationContext context, Type defaultType)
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
		
		virtual public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if ((rootTagOverride != null))
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthenticationMethodConfigurationMain");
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
		
		virtual protected void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(DefaultMethod, context, "defaultMethod", typeof(MCode));
			JSONTools.WriteMandatoryBoolInElement(ExternalEnabled, context, "externalEnabled");
			JSONTools.WriteOptionalStringInElement(ExternalPassword, context, "externalPassword");
			context.JsonTextWriter.WritePropertyName("externalIPs");
			context.JsonTextWriter.WriteStartArray();
			// Null entries are left out of the JSON array, so ["a", null, "b"] writes ["a","b"],
			// while the XML writer passes every entry to the Mandatory helper.
			foreach (string elem in ExternalIPs)
			{
				if ((elem != null))
				{
					context.JsonTextWriter.WriteValue(elem);
				}
			}
			context.JsonTextWriter.WriteEndArray();
		}
		
		virtual public void ReadFromJSON(DeserializationContext context)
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
		
		virtual protected bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "defaultMethod":
				{
					// Only this case advances the reader itself, from the property name onto its
					// value, before ReadCompatibleObject reads the object.
					context.JsonTextReader.Read();
					DefaultMethod = ((MCode)(JSONTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
				}
				case "externalEnabled":
				{
					ExternalEnabled = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				}
				case "externalPassword":
				{
					ExternalPassword = JSONTools.ReadOptionalStringInElement(context);
					return true;
				}
				case "externalIPs":
				{
					JSONTools.ReadStringListInElement(ExternalIPs, context, "externalIP");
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
