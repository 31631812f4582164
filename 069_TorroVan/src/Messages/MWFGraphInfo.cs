/*
 * Extends the graph creation data inherited from MWFGraphCreateData with an Id, a Version, a
 * CreationDate and a polymorphic State, and converts the whole object to and from XML and JSON. In
 * each format a public method handles the enclosing tag or object, and an Elem method handles the
 * fields. Every Elem method calls its base version first, so inherited fields are written before
 * these four, and on reading the base class gets the first chance to claim each name. Readers
 * dispatch by element or property name, so the order of fields in the input does not matter.
 */
using System;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	/// <summary>
	/// Class describing a graph with information on its state
	/// </summary>
	public class MWFGraphInfo : MWFGraphCreateData
	{

		public Int64 Id;

		public Int32 Version;

		public DateTime CreationDate;

		public MState State;


		#region constructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public MWFGraphInfo() : base()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Copy constructor
		/// </summary>
		public MWFGraphInfo(MWFGraphInfo toCopy) : base(toCopy)
		{
			Id = toCopy.Id;
			Version = toCopy.Version;
			CreationDate = toCopy.CreationDate;
			// State is cloned through the constructor of its runtime type, found by
			// Activator.CreateInstance, so an MState subclass keeps its class and the two objects
			// share no state. That type needs a public constructor taking one instance of itself,
			// or a MissingMethodException is thrown. A null State stays null.
			if (toCopy.State != null) State = (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State);
		}

		#endregion //constructors



		#region initialisation methods


		/// <summary>
		/// Initialization of all datamembers of the class
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}


		private void InitializeSpecificFields()
		{
			
		}

		#endregion //methods



		#region XML de-serialization


        public override void ReadFromXML(DeserializationContext context)
        {
            // Children of the current element sit one level deeper: with the element at depth 2,
            // curDepth is 3. Deeper nodes, such as the inside of a child or of an unknown child,
            // match neither test and are passed over. The first node shallower than curDepth, the
            // parent's end tag, ends the loop.
            int curDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so without this return the first Read would
            // move onto the following node and consume it before the depth test stopped the loop.
            if (context.XmlTextReader.IsEmptyElement)
                return;	//no data to read 
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Any entry logged while reading this child, including the unknown-tag warning
                    // below, is tied to its tag name. The pop keeps the context stack balanced for
                    // the next child.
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
		/// Returns true when the element was claimed, first by the base class and otherwise by one
		/// of the four tags here. A false result makes ReadFromXML log a warning.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name) {				
				case "id":
					Id = XMLTools.ReadMandatoryLongInElement(context);
					return true;
				case "version":
					Version = XMLTools.ReadMandatoryIntInElement(context);
					return true;
				case "creationDate":
					CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "state":
					State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				default:
					return false;
			}
		}

		#endregion //XML de-serialization

		#region XML serialization

		/// <summary>
		/// A null rootTagOverride falls back to the class name. The sdstype attribute has to be
		/// written before WriteToXMLElem, because an XmlWriter accepts attributes only before an
		/// element's content.
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Start tag
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFGraphInfo");

			// Add "sdstype" attribute if type of instance is different from the default known type
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			// Write all elements
			WriteToXMLElem(context);
			// End tag
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);

			XMLTools.WriteMandatoryLongInElement(Id, context,"id");
			XMLTools.WriteMandatoryIntInElement(Version, context,"version");
			XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context,"creationDate");
			XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
		}

    	#endregion //XML serialization
        

		#region JSON serialization

		/// <summary>
		/// Writes an unnamed object for places such as array items, where no property name may
		/// precede it. The other overload writes a name first.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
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

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Start tag
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFGraphInfo");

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

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);

			JSONTools.WriteMandatoryLongInElement(Id, context,"id");
			JSONTools.WriteMandatoryIntInElement(Version, context,"version");
			JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context,"creationDate");
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
		}

		#endregion //JSON serialization

		#region JSON de-serialization

		/// <summary>
		/// Expects the reader inside this object and returns with it on the closing EndObject.
		/// Unknown properties are skipped together with their whole value, with no warning, unlike
		/// the XML reader. The Read at the end of each pass moves to the next token, so every
		/// handler must leave the reader on the last token of the value it consumed.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) &&
					(!ReadFromJSONElem(context)))
						context.JsonTextReader.Skip();

				context.JsonTextReader.Read(); //read next element
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
			// Value holds the property name here, because ReadFromJSON calls this method only on a
			// PropertyName token.
			switch (context.JsonTextReader.Value.ToString()) {				
				case "id":
					Id = JSONTools.ReadMandatoryLongInElement(context);
					return true;
				case "version":
					Version = JSONTools.ReadMandatoryIntInElement(context);
					return true;
				case "creationDate":
					CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "state":
					// An object value needs one Read to step from the property name onto the value
					// before ReadCompatibleObject is called. The primitive readers above are
					// called while still on the name.
					context.JsonTextReader.Read();
					State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				default:
					return false;
			}
		}
		#endregion //JSON de-serialization
	}	
}
