using System;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// Base report request that carries only the output format. Subclasses add their fields by
    /// overriding the Elem methods and calling these first.
    /// </summary>
    [Serializable]
    public class MStatReport : IMessage
    {
        /// The value of Output Format
        public static readonly string OUTPUTFORMAT_PDF = "PDF";
        /// <summary>
        /// Lists every value this class defines for OutputFormat, which is "PDF" alone. Neither
        /// reading nor writing checks OutputFormat against this list.
        /// </summary>
        public static readonly string[] ALL_OUTPUTFORMAT = new string[] { OUTPUTFORMAT_PDF };
 

        /// The output file format desired
        public string OutputFormat;

        public MStatReport(
        )
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Strings are immutable, so sharing the reference is enough. This constructor does not
        /// call InitializeSpecificFields, which is empty.
        /// </summary>
        public MStatReport(MStatReport toCopy)
        {
            OutputFormat = toCopy.OutputFormat;
        }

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

            // A self-closing element has no children and no end tag. Returning early keeps the
            // loop below from running into the next sibling.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            // LOOP TROUGH MEMBERS
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct children are dispatched. Deeper nodes belong to a child element that
                // is being read.
                if (context.XmlTextReader.Depth == nodeDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);

                        if (!ReadFromXMLElem(context))
                        {
                            // An unknown child tag produces a warning only, so a newer stream with
                            // extra fields still loads.
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < nodeDepth)
                {
                    // Reaching a lower depth means this element's end tag has been reached.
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
                case "outputFormat":
                    // The field is read through the mandatory-string helper. What it does when the
                    // value is absent depends on that helper.
                    OutputFormat = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MStatReport");

            // Write some attributes
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                // The sdstype attribute is present only when the runtime type differs from the
                // expected one. This lets a subclass such as MAuthorityListUsageReport be restored
                // from a slot typed MStatReport.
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
            // Subclasses call this first, so outputFormat always precedes their own fields in the
            // output.
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(OutputFormat, context, "outputFormat");
        }

        /// <summary>
        /// Writes all the fields in this message to the JSON in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Writes an unnamed object, for array items or top-level values.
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
            // Writes the property name, then the object. It must be called inside an enclosing
            // object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MStatReport");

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
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(OutputFormat, context, "outputFormat");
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
                    // A property that is not recognised is skipped together with its value, so the
                    // loop stays at this object's level.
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
            // The switch is reached only on a PropertyName token, whose Value is the name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "outputFormat":
                    OutputFormat = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
