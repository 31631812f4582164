/*
 * Holds two MValueChangeInfo values, Type and Decoration, plus a list of MLocalizedValueChangeInfo
 * labels, and converts them to and from XML and JSON. Public entry points write the element or
 * object and any type tag. Protected per-field methods then write or read each field under its
 * wire name: "type", "decoration" or "labels". Nested values go through XMLTools and JSONTools as
 * compatible objects of the declared type. List entries go through ListTools with the item tag
 * "label".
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
	public class MDCObjectBasePropertiesLogInfo : LowLevel.IMessage
	{
		/// <summary>
		/// The field name Type only hides System.Type in expressions. In parameter declarations
		/// such as Type defaultType below, Type still means System.Type, because a type position
		/// looks up only types. Type alone inside a method body means this field.
		/// </summary>
		public MValueChangeInfo Type;
		public MValueChangeInfo Decoration;
		public IList<MLocalizedValueChangeInfo> Labels=new List<MLocalizedValueChangeInfo>();

		public MDCObjectBasePropertiesLogInfo()
		{
			InitializeSpecificFields();
		}

		public MDCObjectBasePropertiesLogInfo(MDCObjectBasePropertiesLogInfo toCopy)
		{
			// Each nested value is rebuilt with its runtime type's constructor that takes the
			// source instance, so a derived type survives the copy; null stays null.
			Type=toCopy.Type!=null ? (MValueChangeInfo) Activator.CreateInstance(toCopy.Type.GetType(), toCopy.Type):null;
			Decoration=toCopy.Decoration!=null ? (MValueChangeInfo) Activator.CreateInstance(toCopy.Decoration.GetType(), toCopy.Decoration):null;
			// The copy gets its own list with the same entries, so list changes on one side do not
			// reach the other.
			Labels=new List<MLocalizedValueChangeInfo>(toCopy.Labels);
		}

		/// <summary>
		/// InitializeSpecificFields is empty, so this leaves every field as it is. Labels gets its
		/// empty list from the field initializer, not from here.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		void InitializeSpecificFields()
		{
		}

		public virtual void ReadFromXML(LowLevel.DeserializationContext context)
		{
			// initialDepth is the depth of direct children. Example: with this element at depth 2,
			// children such as type are dispatched at depth 3. Their contents at depth 4 and
			// deeper are not dispatched, and the end tag back at depth 2 ends the loop.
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
						// The child's tag name is pushed as context before its handler runs and
						// popped afterwards. This returns the context to this element's level
						// before the next sibling.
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
				case "type":
					Type=(MValueChangeInfo) XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
					return true;

				case "decoration":
					Decoration=(MValueChangeInfo) XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
					return true;

				case "labels":
					ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Labels,context, "label",typeof(MLocalizedValueChangeInfo));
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
				context.XmlTextWriter.WriteStartElement("MDCObjectBasePropertiesLogInfo");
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
			XMLTools.WriteMessageInElement(Type,context,"type",typeof(MValueChangeInfo));
			XMLTools.WriteMessageInElement(Decoration,context,"decoration",typeof(MValueChangeInfo));
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedValueChangeInfo item in Labels)
			{
				item.WriteToXML(context,"label",typeof(MLocalizedValueChangeInfo));
			}
			context.XmlTextWriter.WriteEndElement();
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
				context.JsonTextWriter.WritePropertyName("MDCObjectBasePropertiesLogInfo");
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
			JSONTools.WriteMessageInElement(Type,context,"type",typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Decoration,context,"decoration",typeof(MValueChangeInfo));
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedValueChangeInfo item in Labels)
			{
				item.WriteToJSON(context,typeof(MLocalizedValueChangeInfo));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType!=JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
				{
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
				case "type":
					// Moves off the property name onto the value token, which ReadCompatibleObject
					// then reads. The labels case passes the reader while it is still on the name.
					context.JsonTextReader.Read();
					Type=(MValueChangeInfo) JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
					return true;

				case "decoration":
					context.JsonTextReader.Read();
					Decoration=(MValueChangeInfo) JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
					return true;

				case "labels":
					ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Labels,context, "label",typeof(MLocalizedValueChangeInfo));
					return true;

				default:
					return false;
			}
		}
	}

}
#pragma warning restore 109
