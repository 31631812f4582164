/*
 * Extends MBarcodeBaseReconciliationData with one image container, Data, and reads and writes it
 * alongside the base fields in XML and JSON. Unlike MBarcodeReconciliationData it has no Text
 * field of its own. A "text" element or property is therefore handled only if the base recognises
 * it; otherwise XML logs an unknown-tag warning and JSON skips the value. The per-element methods
 * defer to the base first, and the writers emit the base fields before Data.
 */
namespace TorroVan.Messages
{
    // Class: TorroVan.Messages.MBarcodeReconciliationDataWithRecognition (MBarcodeReconciliationDataWithRecognition)
    using System;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;

    [Serializable]
    public class MBarcodeReconciliationDataWithRecognition : MBarcodeBaseReconciliationData
    {
        // Image container associated to the BRAROZO code
        public MBinaryContentCreateData Data;



        // constructor
        public MBarcodeReconciliationDataWithRecognition()
        {
            // initialize fields
            InitializeSpecificFields();
        }
        // constructor
        public MBarcodeReconciliationDataWithRecognition(MBarcodeReconciliationDataWithRecognition toCopy) : base(toCopy)
        {
            // copy fields
            this.Data = null == toCopy.Data ? null : (MBinaryContentCreateData)Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data);

        }

        /// <summary>
        /// Chains to the base before its own step, which has no statements, so the base decides
        /// what Initialize resets.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            // initialize fields
            this.InitializeSpecificFields();
        }


        void InitializeSpecificFields()
        {
            // initialize fields

        }
        /// <summary>
        /// Expects the reader on this element's start tag and stops on its end tag; each direct
        /// child element goes through ReadFromXMLElem.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {

            int depth = context.XmlTextReader.Depth + 1;
            // An empty element has no end tag to stop on, so it returns before reading.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            bool found;
            //read until empty (Depth change and in an element)
            while (context.XmlTextReader.Read())
            {

                // Only elements one level below this one are fields; deeper nodes belong to a
                // child being read and are passed over here.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    found = this.ReadFromXMLElem(context);
                    if (!found)
                    {
                        // Reached for any child that neither the base nor "data" claims.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // Reaching a shallower node means this element's end tag has been read.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            // Asking the base first lets its field names take priority over "data".
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "data":
                    // The result is cast to MBinaryContentCreateData, so the object read has to be
                    // that type or a subclass.
                    this.Data = (MBinaryContentCreateData)XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;

            }
            return false;
        }


        /// <summary>
        /// With a null rootTagOverride the element is named after this class.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MBarcodeReconciliationDataWithRecognition");
            }

            // The concrete type name is written only when it differs from a non-null defaultType.
            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields come first, then Data.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(this.Data, context, "data", typeof(MBinaryContentCreateData));

        }


        /// <summary>
        /// Writes an unnamed object, so it suits array elements and the top level.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Needs an open enclosing object, because it writes a property name before the object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MBarcodeReconciliationDataWithRecognition");
            }

            context.JsonTextWriter.WriteStartObject();

            if (null != defaultType && !defaultType.Equals(this.GetType()))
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
            JSONTools.WriteMessageInElement(this.Data, context, "data", typeof(MBinaryContentCreateData));

        }

        /// <summary>
        /// Walks properties until the reader stands on EndObject, leaving it there for the caller.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // An unrecognised property's whole value is skipped, with no entry in the
                        // ErrorBag.
                        context.JsonTextReader.Skip();
                    }
                }
                // Advances after every token, so a handler must stop on the last token of its
                // value.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Returns true when either the base or this class consumed the property.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString())
            {
                // Read moves from the property name onto the value before the nested message is
                // read.
                case "data":
                    context.JsonTextReader.Read();
                    this.Data = (MBinaryContentCreateData)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;

            }
            // False makes ReadFromJSON skip this property's value.
            return false;
        }

    }
}
