/*
 * Bundles localized labels, localized descriptions and an index model code, and converts them to
 * and from XML and JSON. Writers emit labels, then descriptions, then indexModel, each list inside
 * its own wrapper element or array. Readers dispatch on the child name, so the three can arrive in
 * any order, and any that are missing keep their current values. The protected per-field methods
 * are the extension points. Each wire name appears once in a writer and once in the matching read
 * case.
 */
#pragma warning disable 109

namespace TorroVan.Messages
{
	#region Using Directives

using System;
using System.Xml;
using System.Collections.Generic;
using System.Xml.Serialization;
using Newtonsoft.Json;
using ZalmeZa.Tools;

#endregion

	[Serializable]
	public class MDCObjectClassUpdateData : LowLevel.IMessage
	{
		/// <summary>
		/// Both lists start empty. The readers are handed these list objects and never assign the
		/// fields, so any entries read must land in these same lists.
		/// </summary>
		public IList<MLocalizedLabel> Labels=new List<MLocalizedLabel>();
		public IList<MLocalizedDescription> Descriptions=new List<MLocalizedDescription>();
		public MCode IndexModel;

		public MDCObjectClassUpdateData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Unlike the default constructor, this one does not call InitializeSpecificFields; since
		/// that method is empty, the result is the same.
		/// </summary>
		public MDCObjectClassUpdateData(MDCObjectClassUpdateData toCopy)
		{
			Labels=new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions=new List<MLocalizedDescription>(toCopy.Descriptions);
			// Built with the runtime type's constructor that takes the source MCode, so the copy
			// keeps the exact subclass. That constructor has to exist.
			IndexModel=toCopy.IndexModel!=null ? (MCode) Activator.CreateInstance(toCopy.IndexModel.GetType(), toCopy.IndexModel):null;
		}

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		void InitializeSpecificFields()
		{
		}

		public virtual void ReadFromXML(LowLevel.DeserializationContext context)
		{
			int initialDepth=context.XmlTextReader.Depth+1;
			// An empty element has no end tag. Without this return, the loop's first Read would
			// move the reader one node past the element before it noticed the lower depth.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth==initialDepth)
				{
					if (context.XmlTextReader.NodeType==XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						if (!ReadFromXMLElem(context))
						{
							// A tag this class does not know is reported as a warning and its
							// content is passed over, so input with extra elements still loads.
							context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning,"Unknown tag read");
						}
						context.ErrorBag.PopContext();
					}
				}
				else if (context.XmlTextReader.Depth<initialDepth)
				{
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInElement(Labels,context, "label",typeof(MLocalizedLabel));
					return true;

				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions,context, "description",typeof(MLocalizedDescription));
					return true;

				case "indexModel":
					IndexModel=(MCode) XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;

				default:
					return false;
			}
		}

		public virtual void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride!=null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDCObjectClassUpdateData");
			}
			// The sdstype attribute appears only when a declared type is given and the object is
			// of a different type, so the output names the actual class.
			if  (defaultType!=null && !defaultType.Equals(GetType()) )
			{
				context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
		{
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedLabel item in Labels)
			{
				item.WriteToXML(context,"label",typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			// Example: one label and no descriptions write a labels element with a single label
			// child, then an empty descriptions element, then indexModel.
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (MLocalizedDescription item in Descriptions)
			{
				item.WriteToXML(context,"description",typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(IndexModel,context,"indexModel",typeof(MCode));
		}


		public virtual void WriteToJSON(LowLevel.SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if  (defaultType!=null && !defaultType.Equals(GetType()) )
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void WriteToJSON(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride!=null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDCObjectClassUpdateData");
			}
			context.JsonTextWriter.WriteStartObject();
			if  (defaultType!=null && !defaultType.Equals(GetType()) )
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(LowLevel.SerializationContext context)
		{
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedLabel item in Labels)
			{
				item.WriteToJSON(context,typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedDescription item in Descriptions)
			{
				item.WriteToJSON(context,typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(IndexModel,context,"indexModel",typeof(MCode));
		}

		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType!=JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
				{
					// A false return means the name was not recognized. Skip then consumes its
					// value, so the Read below lands on the next property or the closing brace.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(LowLevel.DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels,context, "label",typeof(MLocalizedLabel));
					return true;

				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions,context, "description",typeof(MLocalizedDescription));
					return true;

				case "indexModel":
					// Only indexModel steps off the property name here before reading; the list
					// reads get the reader while it is still on the name.
					context.JsonTextReader.Read();
					IndexModel=(MCode) JSONTools.ReadCompatibleObject(context,typeof(MCode));
					return true;

				default:
					return false;
			}
		}
	}

}
#pragma warning restore 109
