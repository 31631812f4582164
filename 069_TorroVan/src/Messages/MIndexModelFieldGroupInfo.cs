/*
 * Holds one group of index model fields plus a hidden flag, on top of the inherited form field
 * group data, and serializes it to XML and JSON. Fields is written as a wrapper element or an
 * array of per-field entries and read back through ListTools. GetFieldDefinition looks up a field
 * inside this group only. MIndexModelData keeps these groups in its Groups list and searches their
 * Fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZalmeZa.Tools;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
	public class MIndexModelFieldGroupInfo : MFormFieldGroupInfo
	{
		public MIndexModelFieldGroupInfo() : base ()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Fields becomes a new list that references the same field objects. The copy's list can
        /// change on its own, but the field entries are shared.
        /// </summary>
        public MIndexModelFieldGroupInfo(MIndexModelFieldGroupInfo toCopy) : base(toCopy)
        {
			this.Fields = new List<MIndexModelFieldInfo>(toCopy.Fields);
			this.Hidden = toCopy.Hidden;
		}

		public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public IList<MIndexModelFieldInfo> Fields = new List<MIndexModelFieldInfo>();
        public bool Hidden;

        public override void ReadFromXML(DeserializationContext context)
        {
            XmlTextReader reader = context.XmlTextReader;
			// Direct child elements are handed to ReadFromXMLElem, and unknown ones add a warning.
			// The loop stops when the reader returns above the children's depth, at this element's
			// end tag.
			int startingDepth = reader.Depth + 1;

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
            // Inherited MFormFieldGroupInfo tags are handled first, and only the rest reach the
            // switch.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            else
            {
                switch (context.XmlTextReader.Name)
                {
					case "fields":
                    {
                        // Fills Fields from "field" children with MIndexModelFieldInfo as the
                        // default type, the same shape the writer below produces.
                        ListTools<MIndexModelFieldInfo>.ReadListInElement(this.Fields, context, "field", typeof(MIndexModelFieldInfo));
                        return true;
                    }
					case "hidden":
					{
						this.Hidden = XMLTools.ReadMandatoryBoolInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MIndexModelFieldGroupInfo");
			}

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
			// Fields are written inside a "fields" wrapper before "hidden", one "field" element
			// each in list order. Subclass entries carry sdstype because the default type is
			// passed.
			context.XmlTextWriter.WriteStartElement("fields");
			foreach (var current in this.Fields)
			{
				current.WriteToXML(context, "field", typeof(MIndexModelFieldInfo));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryBoolInElement(this.Hidden, context, "hidden");
		}

        /// <summary>
        /// Writes an unnamed object for use as an array item. The overload below writes a property
        /// name first.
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
				context.JsonTextWriter.WritePropertyName("MIndexModelFieldGroupInfo");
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
			// JSON writes Fields as an array of unnamed objects under "fields", followed by the
			// hidden flag.
			context.JsonTextWriter.WritePropertyName("fields");
			context.JsonTextWriter.WriteStartArray();
			foreach (var current in this.Fields)
			{
				current.WriteToJSON(context, typeof(MIndexModelFieldInfo));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryBoolInElement(this.Hidden, context, "hidden");
		}

        public override void ReadFromJSON(DeserializationContext context)
        {
			// Consumes properties until this object's EndObject. Unrecognized properties have
			// their full value skipped, then the reader moves one token on.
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
					case "fields":
                    {
                        ListTools<MIndexModelFieldInfo>.ReadListInJsonElement(this.Fields, context, "field", typeof(MIndexModelFieldInfo));
                        return true;
                    }
					case "hidden":
					{
						this.Hidden = JSONTools.ReadMandatoryBoolInElement(context);
						return true;
					}
				}
			}

			return false;
		}
		
        /// <summary>
        /// Looks only within this group's Fields, comparing the Code values with ==, and returns
        /// the first match. With no match or an empty list, it throws BadAPIUsageServiceException.
        /// </summary>
        public MIndexModelFieldInfo GetFieldDefinition(MCode fieldName)
        {
			foreach (MIndexModelFieldInfo current in this.Fields)
			{
				if (fieldName.Code == current.Code.Code)
				{
					return current;
				}
			}

			throw new BadAPIUsageServiceException("Unknown field");
		}		 
    }
}
