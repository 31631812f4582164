/*
 * Extends MBarcodeBaseReconciliationData with a print text and an image container, and carries
 * them through the same XML and JSON read and write path as the other messages here. Each
 * per-element step asks the base class first and only then checks its own names "text" and "data".
 * Each write step emits the base fields before its own, so both sets appear inside one element or
 * object. The copy constructor lets the base copy its part first, then copies Text and clones
 * Data.
 */
namespace TorroVan.Messages
{
    // Class: TorroVan.Messages.MBarcodeReconciliationData (MBarcodeReconciliationData)
    using System;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;

    [Serializable]
    public class MBarcodeReconciliationData : MBarcodeBaseReconciliationData
    {
        // Text that is associated to the BRAROZO code
        public string Text;

        // Image container associated to the BRAROZO code
        public MBinaryContentCreateData Data;



        // constructor
        public MBarcodeReconciliationData()
        {
            // initialize fields
            InitializeSpecificFields();
        }
        // constructor
        public MBarcodeReconciliationData(MBarcodeReconciliationData toCopy) : base(toCopy)
        {
            // copy fields
            this.Text = toCopy.Text;
            // Data is cloned through its runtime type's constructor that takes an instance of that
            // type, so a subclass of MBinaryContentCreateData is copied as that subclass; a null
            // Data stays null.
            this.Data = null == toCopy.Data ? null : (MBinaryContentCreateData)Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data);

        }

        /// <summary>
        /// base.Initialize runs first, so the base's set-up happens before this class's own step,
        /// which has no statements.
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
        /// Same walk as in MBarcodeInfo: the reader starts on this element's start tag, each direct
        /// child element is dispatched by name, and an unknown tag logs a warning under its own
        /// name.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {

            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag; returning keeps the reader on
            // it.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            bool found;
            //read until empty (Depth change and in an element)
            while (context.XmlTextReader.Read())
            {

                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    found = this.ReadFromXMLElem(context);
                    if (!found)
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // A node above child depth is this element's end tag, which ends the message.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            // The base is asked first, so if it handles an element called "text" or "data" the
            // cases below never see that name.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "text":
                    // Text is read with the mandatory string helper here, whereas
                    // MBarcodeSearchCriteria reads its Text with the optional one.
                    this.Text = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "data":
                    this.Data = (MBinaryContentCreateData)XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;

            }
            return false;
        }


        /// <summary>
        /// The default element name is this class's own, not the base's; sdstype is added only when
        /// the runtime type differs from a non-null defaultType.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MBarcodeReconciliationData");
            }

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields are written first, then Text and Data, all inside the element opened by
            // WriteToXML.
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(this.Text, context, "text");
            XMLTools.WriteMessageInElement(this.Data, context, "data", typeof(MBinaryContentCreateData));

        }


        /// <summary>
        /// Writes an unnamed object, for use where a value is expected.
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
        /// Writes rootTagOverride or the class name as a property name, so an enclosing object must
        /// already be open.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MBarcodeReconciliationData");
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
            JSONTools.WriteMandatoryStringInElement(this.Text, context, "text");
            JSONTools.WriteMessageInElement(this.Data, context, "data", typeof(MBinaryContentCreateData));

        }

        /// <summary>
        /// Loops until an EndObject token; unknown properties are dropped with Skip, which passes
        /// over their whole value.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Base names win here as in the XML path.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString())
            {
                case "text":
                    // Entered on the property name token; only the message field "data" advances
                    // onto its value first.
                    this.Text = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "data":
                    context.JsonTextReader.Read();
                    this.Data = (MBinaryContentCreateData)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;

            }
            return false;
        }

    }
}
