using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// Usage report for one authority list. It inherits OutputFormat and its serialization from
    /// MStatReport.
    /// </summary>
    [Serializable]
    public class MAuthorityListUsageReport : MStatReport
    {
        /// <summary>
        /// Authority List containing the code being delete or deprecated (NotNull)
        /// </summary>
        public MCode AuthorityList;

        public MAuthorityListUsageReport(
        )
        {
            InitializeSpecificFields();
        }

        public MAuthorityListUsageReport(MAuthorityListUsageReport toCopy)
            : base((MStatReport)toCopy)
        {
            // Cloned through the runtime type, so a subclass of MCode survives the copy. That
            // subclass must have a constructor that takes its own type. OutputFormat is copied by
            // the base constructor.
            AuthorityList = toCopy.AuthorityList != null ? (MCode)(Activator.CreateInstance(toCopy.AuthorityList.GetType(), new object[] { toCopy.AuthorityList })) : null;
        }

        public override void Initialize()
        {
            base.Initialize();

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
        public override void ReadFromXML(DeserializationContext context)
        {
            /// DEPTH VALUE
            int nodeDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element is returned from at once, which leaves AuthorityList null
            // even though the field is described as NotNull.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            // LOOP TROUGH MEMBERS
            while (true)
            {
                context.XmlTextReader.Read();
                // Dispatches direct children only. The nested code's own content is consumed by
                // its reader.
                if (context.XmlTextReader.Depth == nodeDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);

                        if (!ReadFromXMLElem(context))
                        {
                            // Unknown tags are logged as warnings and do not stop the read.
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < nodeDepth)
                {
                    // A lower depth means the end tag of the report has been reached.
                    break;
                }
            }
        }

        /// <summary> Read a single XML element for this message. 
        /// This function is called for every element in the current message (to allow for two-versions of the message to share the code) 
        /// </summary>
        /// <param name="context"></param>
        /// <returns>True if the element has been read correctly, false otherwise </returns>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // MStatReport is checked first, so "outputFormat" is handled there and cannot be
            // redefined here.
            if(base.ReadFromXMLElem(context))
                return true;

            switch (context.XmlTextReader.Name)
            {
                case "authorityList":
                    // The result may be a subclass of MCode when the stream names one through
                    // sdstype.
                    AuthorityList = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MAuthorityListUsageReport");

            // Write some attributes
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                // Written only for a runtime type other than the expected one, such as a further
                // subclass of this report.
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
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // The base fields are written first and then authorityList, keeping the same order as
            // the JSON writer.
            base.WriteToXMLElem(context);
            // A null AuthorityList is passed on to the helper. Whether the element is left out or
            // written empty is up to that helper.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.AuthorityList, context, "authorityList", typeof(MCode));

        }

        /// <summary>
        /// Writes all the fields in this message to the JSON in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Unnamed-object form, for array items.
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Named form. A property name must be valid at the writer's current position.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MAuthorityListUsageReport");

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
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.AuthorityList, context, "authorityList", typeof(MCode));

        }

        /// <summary>
        /// Reads all the members in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // A property that is not recognised is skipped along with its value.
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
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Base properties are handled first, so outputFormat is read by MStatReport.
            if (base.ReadFromJSONElem(context))
                return true;

            switch (context.JsonTextReader.Value.ToString())
            {
                case "authorityList":
                    // Moves from the property name onto the value object before
                    // ReadCompatibleObject reads it.
                    context.JsonTextReader.Read();
                    AuthorityList = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
            }
            return false;
        }
    }
}
