/*
 * Holds a position as two integers, PositionX and PositionY, and converts it to and from XML and
 * JSON. It implements IMessage directly instead of deriving from another message class, so its
 * Elem methods make no base call and handle only these two fields. The methods are virtual, so a
 * subclass can override them to add its own fields. Both values are mandatory ints: they are
 * always written, and they are 0 until set or read.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages
{
	[Serializable]
	/// <summary>
	/// Data structure describing a position
	/// </summary>
	public class MWFLayoutInfo : IMessage
	{

		public Int32 PositionX;

		public Int32 PositionY;


		#region constructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public MWFLayoutInfo() : base()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Copy constructor
		/// </summary>
		public MWFLayoutInfo(MWFLayoutInfo toCopy) : base()
		{
			PositionX = toCopy.PositionX;
			PositionY = toCopy.PositionY;
		}

		#endregion //constructors



		

		#region initialisation methods


		/// <summary>
		/// Initialization of all datamembers of the class
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
			
		}

		#endregion //methods



		#region XML de-serialization


        public virtual void ReadFromXML(DeserializationContext context)
        {
            // For example, if the MWFLayoutInfo element is at depth 0, curDepth is 1. Its
            // positionX and positionY children are dispatched, and the root's end tag at depth 0
            // stops the loop, leaving the reader on that end tag.
            int curDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;	//no data to read 
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else
                    if (context.XmlTextReader.Depth < curDepth)
                        break;
            }
        }

		/// <summary>
		/// Only positionX and positionY are claimed here. Any other child tag returns false and
		/// makes ReadFromXML log the unknown-tag warning.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name) {				
				case "positionX":
					PositionX = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				case "positionY":
					PositionY = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				default:
					return false;
			}
		}

		#endregion //XML de-serialization

		#region XML serialization

		/// <summary>
		/// Writes the element under rootTagOverride or, when that is null, under MWFLayoutInfo.
		/// sdstype is added only for a runtime subclass of the given defaultType.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Start tag
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFLayoutInfo");

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			// Write all elements
			WriteToXMLElem(context);
			// End tag
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryIntInElement(PositionX, context,"positionX");
			XMLTools.WriteMandatoryIntInElement(PositionY, context,"positionY");
		}

    	#endregion //XML serialization
        

		#region JSON serialization

		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			// Write all elements
			WriteToJSONElem(context);
			// End tag
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes a property name and then the object, so this overload fits only where the writer
		/// is inside an enclosing object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Start tag
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFLayoutInfo");

			context.JsonTextWriter.WriteStartObject();

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			// Write all elements
			WriteToJSONElem(context);
			// End tag
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryIntInElement(PositionX, context,"positionX");
			JSONTools.WriteMandatoryIntInElement(PositionY, context,"positionY");
		}

		#endregion //JSON serialization

		#region JSON de-serialization

		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// A coordinate whose property is absent keeps its current value, because only
			// properties present in the input are dispatched. Unknown properties are skipped
			// together with their values.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) &&
					(!ReadFromJSONElem(context)))
						context.JsonTextReader.Skip();

				context.JsonTextReader.Read(); //read next element
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString()) {				
				case "positionX":
					PositionX = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				case "positionY":
					PositionY = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				default:
					return false;
			}
		}
		#endregion //JSON de-serialization
	}	
}
