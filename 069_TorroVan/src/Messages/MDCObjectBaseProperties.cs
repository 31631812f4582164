/*
 * Holds an object's type code, an optional decoration string and a list of localized labels, and
 * converts them to and from XML and JSON. The public WriteTo and ReadFrom methods frame the
 * element or object and hand each field to the protected per-field methods, which call the shared
 * XMLTools, JSONTools and ListTools helpers. Reading matches children by name, so their order in
 * the input does not matter. Each name written here must equal the name its read case expects.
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
	public class MDCObjectBaseProperties : LowLevel.IMessage
	{
		public MCode ObjectType;
		public string Decoration;
		/// <summary>
		/// Starts as an empty list so the write loops can run without a null check. Setting it to
		/// null would make those loops throw.
		/// </summary>
		public IList<MLocalizedDescription> Labels=new List<MLocalizedDescription>();

		public MDCObjectBaseProperties()
		{
			InitializeSpecificFields();
		}

		public MDCObjectBaseProperties(MDCObjectBaseProperties toCopy)
		{
			// Activator.CreateInstance calls the runtime type's constructor that takes the source
			// object, so a subclass of MCode stays a subclass in the copy. If the type has no such
			// constructor, the copy throws.
			ObjectType=toCopy.ObjectType!=null ? (MCode) Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType):null;
			Decoration=toCopy.Decoration;
			// The copy gets a new list with the same elements, so adding or removing labels on one
			// side leaves the other alone. A null source list throws.
			Labels=new List<MLocalizedDescription>(toCopy.Labels);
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
				case "objectType":
					ObjectType=(MCode) XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;

				case "decoration":
					Decoration=XMLTools.ReadOptionalStringInElement(context);
					return true;

				case "labels":
					ListTools<MLocalizedDescription>.ReadListInElement(Labels,context, "label",typeof(MLocalizedDescription));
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
				context.XmlTextWriter.WriteStartElement("MDCObjectBaseProperties");
			}
			if  (defaultType!=null && !defaultType.Equals(GetType()) )
			{
				context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
		{
			XMLTools.WriteMessageInElement(ObjectType,context,"objectType",typeof(MCode));
			XMLTools.WriteOptionalStringInElement(Decoration,context,"decoration");
			// The wrapper element is written even when Labels is empty, so the output has an empty
			// labels element rather than none.
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedDescription item in Labels)
			{
				item.WriteToXML(context,"label",typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
		}


		/// <summary>
		/// Writes a bare object with no property name; WriteToJSONElem uses this form for each
		/// label in the array. The overload below first writes a property name, for an object
		/// nested under a key.
		/// </summary>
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
				context.JsonTextWriter.WritePropertyName("MDCObjectBaseProperties");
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
			JSONTools.WriteMessageInElement(ObjectType,context,"objectType",typeof(MCode));
			JSONTools.WriteOptionalStringInElement(Decoration,context,"decoration");
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedDescription item in Labels)
			{
				item.WriteToJSON(context,typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			// The reader must start inside this object, not on its closing brace. Each field
			// handler has to leave the reader on the last token of its value, so that the Read
			// below reaches the next property instead of stepping into a nested value.
			while (context.JsonTextReader.TokenType!=JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
				{
					// Skip on a property name moves past that property's whole value. An unknown
					// key is therefore dropped without the warning the XML path records.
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
				case "objectType":
					// Steps from the property name onto the value before the object reader takes
					// over.
					context.JsonTextReader.Read();
					ObjectType=(MCode) JSONTools.ReadCompatibleObject(context,typeof(MCode));
					return true;

				case "decoration":
					Decoration=JSONTools.ReadOptionalStringInElement(context);
					return true;

				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels,context, "label",typeof(MLocalizedDescription));
					return true;

				default:
					return false;
			}
		}
	}

}
#pragma warning restore 109
