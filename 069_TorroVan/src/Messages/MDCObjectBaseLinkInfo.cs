/*
 * Carries one integer direction and converts it to and from XML and JSON, using the reader and
 * writer held in the serialization contexts. Writing opens an element or object under a root name,
 * may add a runtime-type tag, and passes the field to WriteToXMLElem or WriteToJSONElem. Reading
 * loops over child elements or properties and sends each one by name to ReadFromXMLElem or
 * ReadFromJSONElem. Subclasses extend the format by overriding these per-field methods. The wire
 * name "direction" must be the same in all four of them.
 */
#pragma warning disable 109

namespace TorroVan.Messages
{
	#region Using Directives

using System;
using System.Xml;
using System.Xml.Serialization;
using Newtonsoft.Json;
using ZalmeZa.Tools;

#endregion

	[Serializable]
	public class MDCObjectBaseLinkInfo : LowLevel.IMessage
	{
		/// <summary>
		/// These are the values meant for Direction. Nothing in this class checks Direction against
		/// them, and a new instance holds 0, which matches neither.
		/// </summary>
		public static readonly int DIRECTION_INCOMING = 1;
		public static readonly int DIRECTION_OUTGOING = 2;

		public int Direction;

		public MDCObjectBaseLinkInfo()
		{
			InitializeSpecificFields();
		}

		public MDCObjectBaseLinkInfo(MDCObjectBaseLinkInfo toCopy)
		{
			Direction=toCopy.Direction;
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
			// Direct children sit one level deeper than the current element. The loop handles
			// nodes at exactly this depth and ignores deeper ones. It stops when the reader climbs
			// back to the element's own end tag, which is one level shallower.
			int initialDepth=context.XmlTextReader.Depth+1;
			// A self-closing element has no children and no end tag to wait for.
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
						// An unknown child only produces a warning. Its contents are deeper than
						// initialDepth, so the loop passes over them.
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
				case "direction":
					Direction=XMLTools.ReadMandatoryIntInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MDCObjectBaseLinkInfo");
			}
			// Example: a subclass written where defaultType is MDCObjectBaseLinkInfo gets sdstype
			// set to the subclass name. A null defaultType, or one that matches the runtime type
			// exactly, writes no attribute.
			if  (defaultType!=null && !defaultType.Equals(GetType()) )
			{
				context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
		{
			XMLTools.WriteMandatoryIntInElement(Direction,context,"direction");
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
				context.JsonTextWriter.WritePropertyName("MDCObjectBaseLinkInfo");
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
			JSONTools.WriteMandatoryIntInElement(Direction,context,"direction");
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
				case "direction":
					Direction=JSONTools.ReadMandatoryIntInElement(context);
					return true;

				default:
					return false;
			}
		}
	}

}
#pragma warning restore 109
