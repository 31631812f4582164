/*
 * Holds one Kind string naming what starts an action, with two predefined codes gathered in
 * ALL_KIND, and reads and writes it as XML or JSON. It is a root IMessage type with no base class,
 * and its virtual methods are where subclasses hook in. Each public Read or Write method handles
 * the element or object wrapper and the sdstype marker, then calls the protected Elem method,
 * which subclasses extend. Reading dispatches on the tag or property name kind; any other name is
 * logged as a warning in XML and skipped in JSON.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    using Newtonsoft.Json;

    /// <summary>
    /// Kind of Message specifie the target that activate the action
    ///
    /// Example :
    /// Workflow : WF,
    /// Import job : IJ.
    /// </summary>
	[Serializable]
    public class MActionKind : IMessage
	{
		
		/////////////////////////////////////////////////
        /// Constants
        /////////////////////////////////////////////////

		// Serializable fields

        public static readonly string KIND_IMPORT_JOB = "IJ";

        public static readonly string KIND_WORKFLOW = "WF";

        /// <summary>
        /// Static fields initialize in text order, so this array must stay below the two codes it
        /// lists; placed above them, it would capture two nulls.
        /// </summary>
        public readonly static string[] ALL_KIND = { KIND_IMPORT_JOB, KIND_WORKFLOW };
        

        /// <summary>
        /// Value of the target that need to be started that activate the mapping process.
        /// </summary>
		public System.String Kind;


		// Non serializable fields


        /////////////////////////////////////////////////
        /// Constructors
        /////////////////////////////////////////////////
        public MActionKind()
        {
            // Initialize non serializable fields
            InitializeSpecificFields();
         }

        
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">Object to copy</param>
        public MActionKind(MActionKind toCopy) 
        {
            this.Kind = toCopy.Kind;
        }

        /// <summary>
        /// Reinitialize the object as it was after the basic constructor
        /// </summary>
        virtual public void Initialize()
        {
            // There is no base call because only an interface sits above this class; an override
            // that does not call this leaves these fields unreset.
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Reinitialize the specific and non serializable fields. The value of serializable fields are keep as it is.
        /// </summary>
        private void InitializeSpecificFields()
        {

        }

        /////////////////////////////////////////////////
        /// Serialization Methods
        /////////////////////////////////////////////////
        virtual public void ReadFromXML(DeserializationContext context)
        {
            // Child elements are expected one level deeper than the element the reader is on when
            // this is called.
            int depth = context.XmlTextReader.Depth + 1;

            if (context.XmlTextReader.IsEmptyElement == true) {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct children are dispatched; text, comments and end tags at that depth
                // fall through, and deeper nodes a handler leaves unread are passed over.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (ReadFromXMLElem(context) == false) {
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}
						context.ErrorBag.PopContext();
               }
               else if (context.XmlTextReader.Depth < depth) {
                    // A depth below the children's means the element's own end tag has just been
                    // read.
                    break;
               }
            }
        }

        virtual protected bool ReadFromXMLElem(DeserializationContext context)
        {
            // A false result lets ReadFromXML log the tag as unknown.
            switch (context.XmlTextReader.Name) {
                case "kind":
                    this.Kind = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        
        virtual public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MActionKind");
            }

            // With no defaultType, or when the object is exactly that type, no sdstype attribute
            // is written.
            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        virtual protected void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(this.Kind, context, "kind");
        }


        /// <summary>
        /// Unnamed-object form, used for an array item or a top-level value.
        /// </summary>
        virtual public void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Named form: the property name is written first, so an enclosing object must already be
        /// open.
        /// </summary>
        virtual public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MActionKind");
            }
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        virtual protected void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(this.Kind, context, "kind");
        }

        virtual public void ReadFromJSON(DeserializationContext context)
        {
            // If the reader starts on this object's StartObject, that token is not a property
            // name, so the first Read simply moves past it.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                    if (ReadFromJSONElem(context) == false) {
						// Skip on a property name passes over its whole value, nested objects
						// included, so the next Read lands on the following property or the
						// closing brace.
						context.JsonTextReader.Skip();
					}
                }
                context.JsonTextReader.Read();
            }
        }

        virtual protected bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value holds the property name because ReadFromJSON calls this only on PropertyName
            // tokens.
            string field = context.JsonTextReader.Value.ToString();
            switch (field) {
                case "kind":
                    this.Kind = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        
   }

}
