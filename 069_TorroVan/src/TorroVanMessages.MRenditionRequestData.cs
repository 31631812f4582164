/*
 * Carries one request entry made of two nested MCode messages, an integer priority, a string type
 * code and a replace flag, and converts it to and from XML and JSON. Public methods handle the
 * enclosing element or object, and protected virtual per-field methods handle the children; a
 * subclass extends them by calling the base first. The MCode fields are nested messages rather
 * than scalars, so they go through the message helpers with MCode as the expected type. The copy
 * constructor rebuilds them from their runtime type instead of sharing them.
 */
using TorroVan.LowLevel;
using System;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan
{
    namespace Messages
    {
        [Serializable()]
        public class MRenditionRequestData : IMessage
        {
            /// <summary>
            /// The string codes offered for the Type field. Type itself is read and written as any
            /// string, so this class does not hold it to these values.
            /// </summary>
            public static readonly String TYPE_PDF = "P";

            public static readonly String TYPE_THUMBNAILS = "T";

            /// <summary>
            /// Static initializers run in textual order, so TYPE_PDF and TYPE_THUMBNAILS are
            /// already set when this array is built; placed above them, it would hold two nulls.
            /// </summary>
            public static readonly String[] ALL_TYPE = new String[] {TYPE_PDF, TYPE_THUMBNAILS};

            public MCode Object;

            public MCode Version;

            /// <summary>
            /// Priority is an int passed through unchanged; nothing here orders or limits it.
            /// </summary>
            public int Priority;

            public string Type;

            public bool Replace;

            public MRenditionRequestData()
            {
                InitializeSpecificFields();
            }

            public MRenditionRequestData(MRenditionRequestData toCopy)
            {
                // Each MCode is duplicated through Activator, with the source instance as the
                // single constructor argument, so the copy keeps the runtime subtype. That subtype
                // needs a public constructor accepting it, otherwise CreateInstance throws
                // MissingMethodException; a null source stays null.
                this.Object = toCopy.Object != null ? (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
                this.Version = toCopy.Version != null ? (MCode)Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version) : null;
                this.Priority = toCopy.Priority;
                this.Type = toCopy.Type;
                this.Replace = toCopy.Replace;
            }
            /// <summary>
            /// Virtual; MRenditionRequestInfo overrides it to run this first and then its own
            /// initializer.
            /// </summary>
            public virtual void Initialize()
            {
                InitializeSpecificFields();
            }
    
            private void InitializeSpecificFields()
            {
            }
            
            public virtual void ReadFromXML(DeserializationContext context)
            {
                // Children are matched one level below the current element; returning on a
                // self-closing element keeps the loop from reading past it into the parent.
                int DepthLevel = context.XmlTextReader.Depth + 1;
                if (context.XmlTextReader.IsEmptyElement) { return; }
                for (; ; )
                {
                    context.XmlTextReader.Read();
                    if (context.XmlTextReader.Depth == DepthLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        // Unknown tags add a warning under the pushed tag name, and the scan then
                        // moves on.
                        if (!this.ReadFromXMLElem(context))
                        {
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                    else if (context.XmlTextReader.Depth < DepthLevel)
                    {
                        // A depth shallower than the child level means this element's end tag has
                        // been reached.
                        break;
                    }
                }
            }
            
            /// <summary>
            /// Handles only this class's five tags; a subclass calls this first and checks its own
            /// names when it returns false.
            /// </summary>
            protected virtual bool ReadFromXMLElem(DeserializationContext context)
            {
                switch (context.XmlTextReader.Name)
                {
                    case "object":
                        // ReadCompatibleObject is told to expect MCode and returns a general
                        // object, so the result is cast back. On the XML path it is called while
                        // the reader is still on the tag.
                        this.Object = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
    
                    case "version":
                        this.Version = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
    
                    case "priority":
                        this.Priority = XMLTools.ReadMandatoryIntInElement(context);
                        return true;
    
                    case "type":
                        this.Type = XMLTools.ReadMandatoryStringInElement(context);
                        return true;
    
                    case "replace":
                        this.Replace = XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
    
                }
                return false;
            }
            
            /// <summary>
            /// The root name is the override when one is given, and otherwise the class name.
            /// </summary>
            public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                if (rootTagOverride != null)
                {
                    context.XmlTextWriter.WriteStartElement(rootTagOverride);
                }
                else
                {
                    context.XmlTextWriter.WriteStartElement("MRenditionRequestData");
                }
                
                // Example: an MRenditionRequestInfo written with defaultType
                // typeof(MRenditionRequestData) gets sdstype="MRenditionRequestInfo", so a reader
                // expecting the base type can tell it is the subtype.
                if (defaultType != null && !(defaultType.Equals(this.GetType())))
                {
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                }
                
                
                this.WriteToXMLElem(context);
                
                context.XmlTextWriter.WriteEndElement();
            }
            
            /// <summary>
            /// Subclass overrides call this first, so these five elements always come before any
            /// subclass fields; the readers match by name and do not depend on this order.
            /// </summary>
            protected virtual void WriteToXMLElem(SerializationContext context)
            {
                // Nested codes are written with MCode as the default type, so an instance of an
                // MCode subclass also records its sdstype.
                XMLTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
                XMLTools.WriteMessageInElement(this.Version, context, "version", typeof(MCode));
                XMLTools.WriteMandatoryIntInElement(this.Priority, context, "priority");
                XMLTools.WriteMandatoryStringInElement(this.Type, context, "type");
                XMLTools.WriteMandatoryBoolInElement(this.Replace, context, "replace");
            }
            
            /// <summary>
            /// Writes an unnamed object, as needed inside an array; the overload below writes a
            /// property name first and needs an open enclosing object.
            /// </summary>
            public virtual void WriteToJSON(SerializationContext context, Type defaultType)
            {
                context.JsonTextWriter.WriteStartObject();
                
                if (defaultType != null && !(defaultType.Equals(this.GetType())))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                
                
                this.WriteToJSONElem(context);
                
                context.JsonTextWriter.WriteEndObject();
            }
            
            public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                if (rootTagOverride != null)
                {
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                }
                else
                {
                    context.JsonTextWriter.WritePropertyName("MRenditionRequestData");
                }
                context.JsonTextWriter.WriteStartObject();
                
                if (defaultType != null && !(defaultType.Equals(this.GetType())))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                
                
                this.WriteToJSONElem(context);
                
                context.JsonTextWriter.WriteEndObject();
            }
            
            protected virtual void WriteToJSONElem(SerializationContext context)
            {
                JSONTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
                JSONTools.WriteMessageInElement(this.Version, context, "version", typeof(MCode));
                JSONTools.WriteMandatoryIntInElement(this.Priority, context, "priority");
                JSONTools.WriteMandatoryStringInElement(this.Type, context, "type");
                JSONTools.WriteMandatoryBoolInElement(this.Replace, context, "replace");
            }
            
            public virtual void ReadFromJSON(DeserializationContext context)
            {
                // Runs until this object's closing brace; only PropertyName tokens are dispatched,
                // and everything else is stepped over by the Read at the bottom.
                while (context.JsonTextReader.TokenType != JsonToken.EndObject)
                {
                    if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    {
                        if(!ReadFromJSONElem(context))
                        {
                            // Skip consumes the unknown property's whole value, including any
                            // nested object or array, before the loop moves on.
                            context.JsonTextReader.Skip();
                        }
                    }
                    context.JsonTextReader.Read();
                }
            }
            
            protected virtual bool ReadFromJSONElem(DeserializationContext context)
            {
                // Value holds the property name, since only PropertyName tokens reach this method.
                switch (context.JsonTextReader.Value.ToString())
                {
                    case "object":
                        // Unlike the scalar cases, which receive the reader still on the property
                        // name, the nested-message reader is first moved onto the value's first
                        // token; the "version" case follows the same step.
                        context.JsonTextReader.Read();
                        this.Object = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
    
                    case "version":
                        context.JsonTextReader.Read();
                        this.Version = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
    
                    case "priority":
                        this.Priority = JSONTools.ReadMandatoryIntInElement(context);
                        return true;
    
                    case "type":
                        this.Type = JSONTools.ReadMandatoryStringInElement(context);
                        return true;
    
                    case "replace":
                        this.Replace = JSONTools.ReadMandatoryBoolInElement(context);
                        return true;
    
                }
                return false;
            }
        }
    }
}
