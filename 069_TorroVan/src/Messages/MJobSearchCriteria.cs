using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
    /// <summary>
    /// Filter for searching scheduled jobs; adds job type, label and description filters to the
    /// base criteria, and each of them can be left null.
    /// </summary>
    [Serializable]


    /**
        @brief       MJobSearchCriteria               
        @date        2018-10-01
    */
    public class MJobSearchCriteria : MSearchCriteria
    {
        #region sorting criteria
        /// <summary>
        /// sorting on Id
        /// </summary>
        public const string SORTING_SORTCOLUMN_ID = "ID";
        /// <summary>
        /// sorting on label
        /// </summary>
        public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
        /// <summary>
        /// sorting on description
        /// </summary>
        public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
        /// <summary>
        /// sorting on job type
        /// </summary>
        public const string SORTING_SORTCOLUMN_JOB_TYPE = "JOB_TYPE";
        /// <summary>
        /// sorting on last run date
        /// </summary>
        public const string SORTING_SORTCOLUMN_LAST_RUN = "LAST_RUN";
        /// <summary>
        /// sorting on next scheduled run
        /// </summary>
        public const string SORTING_SORTCOLUMN_NEXT_RUN = "NEXT_RUN";
        /// <summary>
        /// sorting on job state
        /// </summary>
        public const string SORTING_SORTCOLUMN_STATE = "STATE";


        /// <summary>
        /// To be set at each specific search criteria class.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = new string[] { SORTING_SORTCOLUMN_ID,
                                                                         SORTING_SORTCOLUMN_LABEL,
                                                                         SORTING_SORTCOLUMN_DESCRIPTION,
                                                                         SORTING_SORTCOLUMN_JOB_TYPE,
                                                                         SORTING_SORTCOLUMN_LAST_RUN,
                                                                         SORTING_SORTCOLUMN_NEXT_RUN,
                                                                         SORTING_SORTCOLUMN_STATE };
        #endregion

        #region Members

        /// <summary>
        /// Type of the job
        /// </summary>
        public MCode JobType;
        /// <summary>
        /// Substring contained in the job label
        /// </summary>
        public string LabelContaining;
        /// <summary>
        /// Substring contained in the job description
        /// </summary>
        public string DescriptionContaining;

        #endregion //  Members


        
        #region Public methods
        #region Initialization
        /// public default constructor
        public MJobSearchCriteria() : base()
        {
            InitializeSpecificFields();
        }
        /// public copy constructor
        public MJobSearchCriteria(MJobSearchCriteria toCopy) : base(toCopy)
        {
            // The copy is built by reflection on the runtime type of JobType, so every MCode
            // subclass used here needs a public constructor that takes one instance of itself; if
            // it lacks one, copying throws at run time.
            JobType = (toCopy.JobType != null)?  (MCode)Activator.CreateInstance(toCopy.JobType.GetType(), args: new Object[] {toCopy.JobType} ) : null;
            // Strings are immutable, so sharing the reference still gives an independent copy.
            LabelContaining = toCopy.LabelContaining;
            DescriptionContaining = toCopy.DescriptionContaining;
        }
        /// public initializer
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
        /// initializer of specific fields
        private void InitializeSpecificFields()
        {
        }
        #endregion // Initialization



        #region Deserialization
        public override void ReadFromXML(DeserializationContext context)
        {
            // The children of this element sit one level deeper than its start tag, so depth is
            // the only way to tell a direct field from a nested one.
            int expecting_depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so looping on it would read past the object;
            // with no children, every field keeps its prior value.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();

                // Only direct child elements are dispatched; text, whitespace and deeper nodes are
                // passed over without comment.
                if (context.XmlTextReader.Depth == expecting_depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that warnings raised while reading the field name
                    // it; it must be popped again on every path.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,
                          "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < expecting_depth)
                {
                    break; // end of object reached
                }
                // else pass
            }
            return;
        }


        /// <summary>
        /// Base method to read an element from an XML representation, typically in the context of reading an object
        /// </summary>
        /// <param name="context">deserialization context</param>
        /// <returns>true if current element has been read from the XML, false otherwise</returns>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base fields are tried first, so a subclass tag with the same name as a base tag
            // never reaches this switch.
            if (base.ReadFromXMLElem(context)) return true;

            switch (context.XmlTextReader.Name)
            {
                case "jobType":
                    // The result is cast to MCode, so a compatible object of another type fails
                    // with an invalid cast here.
                    JobType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode)); return true;
                case "labelContaining":
                    LabelContaining = XMLTools.ReadOptionalStringInElement(context); return true;
                case "descriptionContaining":
                    DescriptionContaining = XMLTools.ReadOptionalStringInElement(context); return true;
            }

            return (false);
        }
        #endregion
        #region Serialization


        /// <summary>
        /// Public method to write a message in XML format
        /// </summary>
        /// <param name="context">serialization context</param>
        /// <param name="rootTagOverride">if not null, override the prefixed root tag with the one specified</param>
        /// <param name="defaultType">type to avoid writing the sdstype attribute when message type is equal to this</param>
        public override void WriteToXML(SerializationContext context, String rootTagOverride = null, Type defaultType = null)
        {
            if (rootTagOverride!=null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MJobSearchCriteria");

            // The type attribute is written only when a caller passes an expected type and the
            // runtime type differs from it; when no expected type is given, the reader has nothing
            // to go by.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Method to write a subelement of a message in XML format
        /// </summary>
        /// <param name="context">serialization context</param>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(JobType, context, "jobType", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
            XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
        }
        #endregion

        #region JSON

        /// <summary>
        /// Public method to write a message in JSON format
        /// </summary>
        /// <param name="context">serialization context</param>
        /// <param name="defaultType">type to avoid writing the sdstype attribute when message type is equal to this</param>
        public override void WriteToJSON(SerializationContext context, Type defaultType = null)
        {
            context.JsonTextWriter.WriteStartObject();

            // The condition matches the XML writer, so both formats carry the same type
            // information.
            if (defaultType != null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);


}
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

                /// <summary>
        /// Public method to write a message in JSON format
        /// </summary>
        /// <param name="context">serialization context</param>
        /// <param name="rootTagOverride">if not null, override the prefixed root tag with the one specified</param>
        /// <param name="defaultType">type to avoid writing the sdstype attribute when message type is equal to this</param>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType = null)
        {
            // This overload writes a property name before the object and so can only be called
            // inside an enclosing JSON object; the other overload writes a bare object.
            if (rootTagOverride!=null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MJobSearchCriteria");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }


            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Method to write a subelement of a message in JSON format
        /// </summary>
        /// <param name="context">serialization context</param>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(JobType, context, "jobType", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
            JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
        }

        /// <summary>
        /// Public method to read a message from a JSON representation
        /// </summary>
        /// <param name="context">deserialization context</param>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The reader is expected to be inside the object at entry; the loop stops at the first
            // EndObject at that level, because nested objects are used up by the field readers or
            // by Skip.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // On an unknown property, Skip moves past its value, including nested objects, so
                // the Read after it lands on the next property.
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName && !ReadFromJSONElem(context)) {  context.JsonTextReader.Skip(); }
                context.JsonTextReader.Read();
            }
            return;
        }

        /// <summary>
        /// Base method to read an element from an JSON representation, typically in the context of reading an object
        /// </summary>
        /// <param name="context">deserialization context</param>
        /// <returns>true if current element has been read from the JSON, false otherwise</returns>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) return true;

            // Value holds the name of the current property; it is the reason dispatch happens only
            // on PropertyName tokens.
            switch (context.JsonTextReader.Value.ToString()) {
                case "jobType":
                    // The reader moves off the name onto the value token before the object reader
                    // runs, unlike the string fields, whose reader handles that step.
                    context.JsonTextReader.Read();
                    JobType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); return true;
                case "labelContaining":
                    LabelContaining = JSONTools.ReadOptionalStringInElement(context); return true;
                case "descriptionContaining":
                    DescriptionContaining = JSONTools.ReadOptionalStringInElement(context); return true;
            }
            return (false);
        }
#endregion // JSON
        #endregion // public methods 
    } // MJobSearchCriteria
}
