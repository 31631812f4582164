namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    
    /// <summary>
    /// Message type used to store a string of a given language
    /// </summary>
    [Serializable]
    public class MLocalizedItem : IMessage
    {
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_ENGLISH = "EN";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_FRENCH = "FR";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_DUTCH = "NL";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_GERMAN = "DE";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_SPANISH = "ES";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_ITALIAN = "IT";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_PORTUGUESE = "PT";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_FINNISH = "FI";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_SWEDISH = "SV";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_DANISH = "DA";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_NORWEGIAN = "NO";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_RUSSIAN = "RU";
        /// <summary>
        /// The Language of this string
        /// </summary>
        public static readonly string LANGUAGE_JAPANESE = "JA";
        /// <summary>
        /// Language is a plain string; this array lists the codes defined here, but reading and
        /// writing never check Language against it.
        /// </summary>
        public static readonly string[] ALL_LANGUAGE = new[] {LANGUAGE_ENGLISH, LANGUAGE_FRENCH, LANGUAGE_DUTCH, LANGUAGE_GERMAN, LANGUAGE_SPANISH, LANGUAGE_ITALIAN, LANGUAGE_PORTUGUESE, LANGUAGE_FINNISH, LANGUAGE_SWEDISH, LANGUAGE_DANISH, LANGUAGE_NORWEGIAN, LANGUAGE_RUSSIAN, LANGUAGE_JAPANESE};
        
        /// <summary>
        /// The Language of this string
        /// </summary>
        public string Language;
        
        /// <summary>
        /// Constructs an empty message
        /// </summary>
        public MLocalizedItem()
        {
            this.InitializeSpecificFields();
        }
        
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The object to make a copy from</param>
        public MLocalizedItem(MLocalizedItem toCopy)
        {
            // Strings cannot be changed, so copying the reference gives an independent copy.
            this.Language = toCopy.Language;
        }
        
        /// <summary>
        /// Initializes the message to its default values
        /// </summary>
        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }
        
        /// <summary>
        /// Read data from an XML stream
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // keep track of the depth of the current element in the xml, so we know exactly
            // what is the end of the current element - it might not be the end of the file
            int myDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag to stop the loop, so the method returns early.
            if (context.XmlTextReader.IsEmptyElement) {
                // early exit for empty elements (avoid pathological self-empty loop)
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag gives a warning, not an error, so unknown fields are
                    // tolerated.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                {
                    // we quit our element (we already test for .IsEmptyElement on entry , so not tested again here)
                    break;
                }
            }
        }
        
        /// <returns>whether we recognized that element of not</returns>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // This is the root of the hierarchy, so there is no base class to ask first;
            // subclasses call this before matching their own tags.
            switch (context.XmlTextReader.Name)
            {
                case "language": 
                    // The value is stored as read, with no check against ALL_LANGUAGE.
                    this.Language = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
        
        /// <summary>
        /// Write data to an XML stream
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                // write our own root tag
                context.XmlTextWriter.WriteStartElement("MLocalizedItem");
            }
            // sdstype is written only when the runtime type differs from the expected type, for
            // example an MDatabaseLanguage written where MLocalizedItem is expected.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// Subclasses override this and call it first, so "language" comes before their own fields.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(this.Language, context, "language");
        }
        
        /// <summary>
        /// Write data to a JSON stream
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>
        /// Write data to a JSON stream with root tag. This is used when
        /// this message appear inside other messages, to start the object
        /// and write the root tag
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                // write our own root tag
                context.JsonTextWriter.WritePropertyName("MLocalizedItem");
            }
            // The property name was written before, so this object is its value.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(this.Language, context, "language");
        }
        
        /// <summary>
        /// Read data from a JSON stream
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The loop stops at the EndObject of this object; unknown values are skipped whole so
            // that their inner EndObject does not stop it early.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool bRead = ReadFromJSONElem(context);
                    if (!bRead)
                    {
                        // move to end value to have reader ready
                        // for next elements
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }
        
        /// <returns>whether we recognized that element of not</returns>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // The token is a PropertyName here, so Value holds the name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "language": 
                    this.Language = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
