/*
 * Carries an index model definition plus one MCode value, and converts it to and from XML and
 * JSON. It inherits every field of MIndexModelData and adds only Code. The public read and write
 * methods walk the element or object and pass each child tag or property to the protected Elem
 * methods. Each Elem method defers to the base class first, so inherited entries are handled or
 * written before "code".
 */
using ZalmeZa.Tools;
using System;
using System.Linq;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
	public class MIndexModelCreateData : MIndexModelData
	{
		public MIndexModelCreateData() : base ()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copies Code by creating an instance of the runtime type of toCopy.Code, passing
        /// toCopy.Code as the single constructor argument, so an MCode subclass stays that
        /// subclass. That type needs a public constructor that accepts the source object, or
        /// Activator throws. A null Code stays null.
        /// </summary>
        public MIndexModelCreateData(MIndexModelCreateData toCopy) : base(toCopy)
        {
			this.Code = toCopy.Code != null ? (MCode)(Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code)) : null;
		}

		public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public MCode Code;

        public override void ReadFromXML(DeserializationContext context)
        {
            XmlTextReader reader = context.XmlTextReader;
			// Direct children sit one level deeper than the current element. Only elements at
			// exactly that depth are dispatched, and deeper nodes a tag reader leaves unread are
			// passed over. The loop ends when the reader climbs back above that depth, at this
			// element's end tag.
			int startingDepth = reader.Depth + 1;

			// A self-closing element has no children and no end tag for the loop to stop on.
			if (reader.IsEmptyElement)
			{
				return;
			}

			while (true)
			{
				reader.Read();

				if (reader.Depth == startingDepth && reader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(reader.Name);
					// Virtual dispatch reaches the most derived ReadFromXMLElem. An unrecognized
					// tag only adds a warning, and reading goes on.
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (reader.Depth < startingDepth)
				{
					break;
				}
			}
		}

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            else
            {
                switch (context.XmlTextReader.Name)
                {
					case "code":
					{
						this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
				}
            }

            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MIndexModelCreateData");
			}

			// sdstype is written only when the caller's expected type differs from the runtime
			// class, for example an MIndexModelCreateData written where MIndexModelData is
			// expected.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			this.WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
		XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
		}

        /// <summary>
        /// This overload writes an unnamed object, as used for array items. The next overload first
        /// writes a property name, for nesting under a key.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
				
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MIndexModelCreateData");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
				
			context.JsonTextWriter.WriteEndObject();
		}

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
		JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
		}

        public override void ReadFromJSON(DeserializationContext context)
        {
			// Loops until the EndObject that closes this object. When no Elem method accepts a
			// property name, Skip passes over that property's whole value, and each pass then
			// advances one token.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName && !ReadFromJSONElem(context))
				{
					context.JsonTextReader.Skip();
				}
				
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			else
			{
				switch (context.JsonTextReader.Value.ToString())
				{
					case "code":
					{
						// Moves from the property name onto its value before reading the MCode
						// object.
						context.JsonTextReader.Read();
						this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
						return true;
					}
				}
			}

			return false;
		}
		
    }
}
