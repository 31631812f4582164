using System;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// Settings for reconciling a barcode base: where its content comes from and which renditions
    /// to include.
    /// </summary>
    [Serializable]
    public class MBarcodeBaseReconciliationData : IMessage
    {
        /// The value of Source
        public static readonly string SOURCE_UPLOAD = "UPLOAD";
        public static readonly string SOURCE_IMPORT = "IMPORT";
        /// <summary>
        /// Lists every value this class defines for Source. Reading does not check Source against
        /// it, so any string read from the stream is kept.
        /// </summary>
        public static readonly string[] ALL_SOURCE = new string[] { SOURCE_UPLOAD, SOURCE_IMPORT };

        /// <summary>
        /// The source of building the barcode base
        /// </summary>
        public string Source;
        /// <summary>
        /// The options that dictate what should be included in the resulting MRenditionSpec which will be produced in the barcode base (if turned on, only latest version is added to barcode base)
        /// </summary>
        public MRenditionOptions RenditionOptions;

        public MBarcodeBaseReconciliationData(
        )
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Source is an immutable string and is shared. RenditionOptions is cloned so the two
        /// copies do not share option state.
        /// </summary>
        public MBarcodeBaseReconciliationData(MBarcodeBaseReconciliationData toCopy)
        {
            Source = toCopy.Source;
            // The clone uses the runtime type, so any subclass of MRenditionOptions needs a
            // constructor that takes its own type, or the copy throws.
            RenditionOptions = toCopy.RenditionOptions != null ? (MRenditionOptions)(Activator.CreateInstance(toCopy.RenditionOptions.GetType(), new object[] { toCopy.RenditionOptions })) : null;
        }

        /// <summary>
        /// Does not reset Source or RenditionOptions, since InitializeSpecificFields is empty.
        /// </summary>
        public virtual void Initialize()
        {

            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Reads the fields of this message from an XML stream of an old format (1.0 or 0.0)
        /// No need to handle elements that were already present in the message
        /// NOTE: remember to update the version in the versions file for new fields for message backwards compatibility
        /// </summary>
        /// <param name="context"></param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            /// DEPTH VALUE
            int nodeDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has nothing inside it and no end tag. Both fields keep their
            // current values.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            // LOOP TROUGH MEMBERS
            while (true)
            {
                context.XmlTextReader.Read();
                // Dispatches direct children only. Deeper nodes are consumed by the child readers.
                if (context.XmlTextReader.Depth == nodeDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);

                        if (!ReadFromXMLElem(context))
                        {
                            // Unknown tags only add a warning, so extra fields in newer streams
                            // are tolerated.
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < nodeDepth)
                {
                    // A lower depth means the end tag of this element has been reached.
                    break;
                }
            }
        }

        /// <summary> Read a single XML element for this message. 
        /// This function is called for every element in the current message (to allow for two-versions of the message to share the code) 
        /// </summary>
        /// <param name="context"></param>
        /// <returns>True if the element has been read correctly, false otherwise </returns>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "source":
                    // The value is taken as written. It is not validated against ALL_SOURCE.
                    Source = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "renditionOptions":
                    // The stream may name a subclass of MRenditionOptions, and that subclass is
                    // what gets stored.
                    RenditionOptions = (MRenditionOptions)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Writes all the fields in this message to the XML in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="rootTagOverride">The root tag to use instead of the default one, if not null.</param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MBarcodeBaseReconciliationData");

            // Write some attributes
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                // Marks a subclass instance so the reader can create the same type again.
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            // write all the members contents
            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes all the members in the XML in the current section
        /// </summary>
        /// <param name="context"></param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Source is always emitted through the mandatory-string helper. RenditionOptions may
            // be null and is passed to the message helper as is.
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Source, context, "source");
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.RenditionOptions, context, "renditionOptions", typeof(MRenditionOptions));
        }

        /// <summary>
        /// Writes all the fields in this message to the JSON in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Unnamed-object form, used for array items.
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            // write all the members contents
            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes all the fields in this message to the JSON in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="rootTagOverride">The root tag to use instead of the default one, if not null.</param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Named form. It is valid only where a property name is expected.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MBarcodeBaseReconciliationData");

            context.JsonTextWriter.WriteStartObject();

            // Write some attributes
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            // write all the members contents
            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes all the members in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Source, context, "source");
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.RenditionOptions, context, "renditionOptions", typeof(MRenditionOptions));
        }

        /// <summary>
        /// Reads all the members in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // A property that is not recognised is skipped whole, so the loop only ever
                    // stops at this object's EndObject.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Reads only this message elements in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        /// <returns>True if the element has been read correctly, false otherwise</returns>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "source":
                    // Any string is accepted, including one outside ALL_SOURCE.
                    Source = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "renditionOptions":
                    // Advances from the property name to the value object, which
                    // ReadCompatibleObject expects to be positioned on.
                    context.JsonTextReader.Read();
                    RenditionOptions = (MRenditionOptions)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
                    return true;
            }
            return false;
        }
    }
}
