/*
 * Holds a single string code, Type, and converts it to and from XML and JSON as a type element or
 * property. The outer writers open the element or object, add an sdstype marker when the runtime
 * class differs from the expected one, then call the virtual WriteToXMLElem or WriteToJSONElem.
 * The readers walk the fields and dispatch each one by name to the virtual ReadFromXMLElem or
 * ReadFromJSONElem. MWFApplicationTaskUser overrides the *Elem methods and calls these first, so
 * its Type field is handled here. Three code values are exposed as static fields.
 */
using System;using System.Collections.Generic;using System.Xml;using Newtonsoft.Json;using TorroVan.LowLevel;using ZalmeZa.Tools;using Tools=ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MWFTaskUser : IMessage
    {
        /// <summary>
        /// Written and read as a mandatory string. The readers below assign whatever string the
        /// tools return, without comparing it to the TYPE_ codes.
        /// </summary>
        public string Type;

        // Normal contructor
        public MWFTaskUser()
        {
            InitializeSpecificFields();
        }
        // Copy constructor
        public MWFTaskUser(MWFTaskUser toCopy)
        {
            // Copying the reference is enough because strings are immutable. Derived copy
            // constructors reach this through base(toCopy).
            Type=toCopy.Type;

        }
        // Virtual initialize method
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public virtual void Initialize()
        {
        // Initialization of generated specific fields
            InitializeSpecificFields();
        }

        // Initialization of specific fields initialization
        // Generated initialization is done in the constructor
        private void InitializeSpecificFields()
        {
        }
        #pragma warning disable 561,162

        /// <summary>
        /// Reads up to the end tag of the element the reader is on. An empty element returns at
        /// once, because it has no end tag to stop at.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {   // We assume we're already into the element, so we'll read all until we
            // reach the end of the element, i.e. nodetype=endelement and
            // depth = depthbeginning .
            if (context.XmlTextReader.IsEmptyElement) return;
            // Only direct children at Depth+1 are dispatched. Text and deeper nodes are passed
            // over, and the first node shallower than that ends the loop.
            int depth = context.XmlTextReader.Depth+1;
            while (context.XmlTextReader.Read())
            {
                if (context.XmlTextReader.Depth == depth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        // The tag name is pushed onto the error bag's context for the duration of
                        // the field read. An unknown tag adds a warning and does not stop reading.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if(!ReadFromXMLElem(context))
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }
        /// <summary>
        /// Returns false for every name except type, so that derived overrides can go on to their
        /// own fields after calling this.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch(context.XmlTextReader.Name)
            {
                case "type":
                    // A repeated type element overwrites the earlier value. How a missing value is
                    // reported is left to XMLTools.
                    Type=XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        #pragma warning restore

        //XML Serialization
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
	{
            // The element name defaults to MWFTaskUser unless the caller passes an override tag.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFTaskUser");
            if (defaultType!=null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// The three codes are single-letter strings. ALL_TYPE below is built from them when the
        /// type is initialized, in the order application, form field, script, and holds the same
        /// string instances.
        /// </summary>
        public static readonly string TYPE_APPLICATION="D";
        public static readonly string TYPE_FORMFIELD="F";
        public static readonly string TYPE_SCRIPT="S";
        public static readonly string[] ALL_TYPE=new string[] { TYPE_APPLICATION,TYPE_FORMFIELD,TYPE_SCRIPT };

        protected virtual void WriteToXMLElem(SerializationContext context)
	{
            // The type element is the only field this class writes. It goes through the
            // mandatory-string writer.
            XMLTools.WriteMandatoryStringInElement(Type,context,"type");
        }

        //JSON Serialization
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object, as used for items inside a JSON array.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            // This overload writes a property name first, so it must be called inside an enclosing
            // object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFTaskUser");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Type,context,"type");
        }

        // JSON Deserialization
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Expects the reader inside this object and ends on its EndObject token. Tokens that
            // are not property names are stepped over by the Read at the bottom.
            while(!(context.JsonTextReader.TokenType == JsonToken.EndObject))
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // For an unknown property, Skip moves to the end of its value, so the Read
                    // below reaches the next property or the closing brace.
                    if(!ReadFromJSONElem(context))
                    {
                        // Unknown entry
                        context.JsonTextReader.Skip();
                    }

                }
                context.JsonTextReader.Read();
            }
        }
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the name, so ToString gives the key to match. A
            // repeated type property overwrites the earlier one.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "type":
                    Type=JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
    }
}
