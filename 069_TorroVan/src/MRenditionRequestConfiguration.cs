/*
 * Carries a flag, two integer timeouts, two strings and a list of server entries, and converts
 * them to and from XML and JSON. For each format, a public method handles the enclosing element or
 * object and a protected virtual per-field method handles the children, so a subclass can add
 * fields by calling the base first. Reading dispatches on each child's name, so child order in the
 * input does not matter. Writing emits the fields in a fixed order, with the server entries nested
 * under a "servers" container. The parameterless constructor starts with an empty Servers list,
 * and the copy constructor gives the copy a list of its own.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan
{
    namespace Messages
    {
        /// <summary>
        /// All state lives in public fields that the read methods assign directly; a scalar field
        /// whose tag or property is absent from the input keeps the value it had before reading,
        /// since nothing resets it first.
        /// </summary>
        [Serializable()]
        public class MRenditionRequestConfiguration : IMessage
        {
            public bool TransformToPDF;

            /// <summary>
            /// Both timeouts are plain ints passed through unchanged; no unit or range is enforced
            /// anywhere in this class.
            /// </summary>
            public int TransformToPDFTimeout;

            public int BarcodeTimeout;

            public string BlsURL;

            public string RequestQueue;

            /// <summary>
            /// Starts empty, so writing an instance that was never read produces an empty servers
            /// container; both readers fill this same list instance in place rather than assigning
            /// a new one.
            /// </summary>
            public IList<MRenditionRequestServer> Servers = new List<MRenditionRequestServer>();

            /// <summary>
            /// Runs this class's private initializer, which sets nothing, so all fields keep their
            /// language defaults apart from the Servers list.
            /// </summary>
            public MRenditionRequestConfiguration()
            {
                InitializeSpecificFields();
            }

            /// <summary>
            /// Copies every field; Servers becomes a new List built from the source's entries, so
            /// adding or removing servers on the copy leaves the source untouched, but each
            /// MRenditionRequestServer object is shared by both. A null source list makes the List
            /// constructor throw ArgumentNullException.
            /// </summary>
            public MRenditionRequestConfiguration(MRenditionRequestConfiguration toCopy)
            {
                this.TransformToPDF = toCopy.TransformToPDF;
                this.TransformToPDFTimeout = toCopy.TransformToPDFTimeout;
                this.BarcodeTimeout = toCopy.BarcodeTimeout;
                this.Servers = new List<MRenditionRequestServer>(toCopy.Servers);
                this.BlsURL = toCopy.BlsURL;
                this.RequestQueue = toCopy.RequestQueue;
            }

            /// <summary>
            /// Virtual so a subclass can chain base.Initialize() before its own setup; here it only
            /// runs the empty private initializer.
            /// </summary>
            public virtual void Initialize()
            {
                InitializeSpecificFields();
            }
    
            /// <summary>
            /// Private, so each class in a hierarchy keeps its own version, and a constructor never
            /// dispatches to a subclass's initializer.
            /// </summary>
            private void InitializeSpecificFields()
            {
            }
            
            public virtual void ReadFromXML(DeserializationContext context)
            {
                // Direct children sit exactly one level below the element the reader is on.
                // Example: on the root element at depth 0, children are matched at depth 1, and
                // reaching the closing tag at depth 0 ends the loop.
                int DepthLevel = context.XmlTextReader.Depth + 1;
                // A self-closing element has no end tag, so reading on would step into the
                // parent's remaining content; returning here leaves every field unchanged.
                if (context.XmlTextReader.IsEmptyElement) { return; }
                for (; ; )
                {
                    context.XmlTextReader.Read();
                    // Only direct child elements are dispatched. Text, whitespace and the nodes
                    // inside an unrecognized child are either deeper or not elements, so they
                    // match neither branch and are passed over one Read at a time.
                    if (context.XmlTextReader.Depth == DepthLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        // The tag name is pushed for the duration of the dispatch and popped
                        // afterwards, so any entry added while this child is handled is filed
                        // under it and the next sibling starts from the same context.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!this.ReadFromXMLElem(context))
                        {
                            // An unknown tag only produces a warning, and reading continues with
                            // the next node.
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                    else if (context.XmlTextReader.Depth < DepthLevel)
                    {
                        // A depth below the child level means the reader has reached this
                        // element's own end tag, which finishes the read.
                        break;
                    }
                }
            }
            
            /// <summary>
            /// Returns true when the current tag is one of this class's fields and has been
            /// consumed, and false so ReadFromXML records a warning; overrides call this first and
            /// try their own tags only on false.
            /// </summary>
            protected virtual bool ReadFromXMLElem(DeserializationContext context)
            {
                switch (context.XmlTextReader.Name)
                {
                    case "transformToPDF":
                        this.TransformToPDF = XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
    
                    case "transformToPDFTimeout":
                        this.TransformToPDFTimeout = XMLTools.ReadMandatoryIntInElement(context);
                        return true;
    
                    case "barcodeTimeout":
                        this.BarcodeTimeout = XMLTools.ReadMandatoryIntInElement(context);
                        return true;
    
                    case "servers":
                        // Builds MRenditionRequestServer entries from the "server" children into
                        // the existing Servers list.
                        ListTools<MRenditionRequestServer>.ReadListInElement(this.Servers, context, "server", typeof(MRenditionRequestServer));
                        return true;
    
                    case "blsURL":
                        this.BlsURL = XMLTools.ReadMandatoryStringInElement(context);
                        return true;
    
                    case "requestQueue":
                        this.RequestQueue = XMLTools.ReadMandatoryStringInElement(context);
                        return true;
    
                }
                return false;
            }
            
            public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                // A caller nesting this object under another element passes the element name to
                // use; null falls back to the class name.
                if (rootTagOverride != null)
                {
                    context.XmlTextWriter.WriteStartElement(rootTagOverride);
                }
                else
                {
                    context.XmlTextWriter.WriteStartElement("MRenditionRequestConfiguration");
                }
                
                // sdstype names the runtime type only when a default type is given and differs
                // from it. Example: a subclass written with defaultType
                // typeof(MRenditionRequestConfiguration) gets its own class name, while null or
                // the exact type writes no attribute. An XML attribute has to be written right
                // after the start tag, before any child.
                if (defaultType != null && !(defaultType.Equals(this.GetType())))
                {
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                }
                
                
                this.WriteToXMLElem(context);
                
                context.XmlTextWriter.WriteEndElement();
            }
            
            protected virtual void WriteToXMLElem(SerializationContext context)
            {
                XMLTools.WriteMandatoryBoolInElement(this.TransformToPDF, context, "transformToPDF");
                XMLTools.WriteMandatoryIntInElement(this.TransformToPDFTimeout, context, "transformToPDFTimeout");
                XMLTools.WriteMandatoryIntInElement(this.BarcodeTimeout, context, "barcodeTimeout");
                // The container is written even for an empty list. Each entry passes its own class
                // as the default type, so only subclassed servers carry sdstype.
                context.XmlTextWriter.WriteStartElement("servers");
                foreach(MRenditionRequestServer item in Servers)
                {
        		    item.WriteToXML(context, "server", typeof(MRenditionRequestServer));
        		}
        		context.XmlTextWriter.WriteEndElement();
                XMLTools.WriteMandatoryStringInElement(this.BlsURL, context, "blsURL");
                XMLTools.WriteMandatoryStringInElement(this.RequestQueue, context, "requestQueue");
            }
            
            /// <summary>
            /// Writes an unnamed object, the form needed for array items such as the server entries
            /// below.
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
            
            /// <summary>
            /// Writes the property name before the object, so it is only valid while the writer is
            /// inside an enclosing JSON object.
            /// </summary>
            public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                if (rootTagOverride != null)
                {
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                }
                else
                {
                    context.JsonTextWriter.WritePropertyName("MRenditionRequestConfiguration");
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
                JSONTools.WriteMandatoryBoolInElement(this.TransformToPDF, context, "transformToPDF");
                JSONTools.WriteMandatoryIntInElement(this.TransformToPDFTimeout, context, "transformToPDFTimeout");
                JSONTools.WriteMandatoryIntInElement(this.BarcodeTimeout, context, "barcodeTimeout");
                // Servers become a JSON array of unnamed objects in list order, and an empty list
                // writes an empty array.
                context.JsonTextWriter.WritePropertyName("servers");
        		context.JsonTextWriter.WriteStartArray();
                foreach(MRenditionRequestServer item in Servers)
                {
        		    item.WriteToJSON(context, typeof(MRenditionRequestServer));
        		}
        		context.JsonTextWriter.WriteEndArray();
                JSONTools.WriteMandatoryStringInElement(this.BlsURL, context, "blsURL");
                JSONTools.WriteMandatoryStringInElement(this.RequestQueue, context, "requestQueue");
            }
            
            public virtual void ReadFromJSON(DeserializationContext context)
            {
                // Walks tokens up to this object's closing brace; a StartObject token at entry is
                // not a property name, so it is simply read past.
                while (context.JsonTextReader.TokenType != JsonToken.EndObject)
                {
                    if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    {
                        if(!ReadFromJSONElem(context))
                        {
                            // Skip passes over the unknown property's value, including any nested
                            // object or array, so the Read below lands on the next property or on
                            // the closing brace.
                            context.JsonTextReader.Skip();
                        }
                    }
                    context.JsonTextReader.Read();
                }
            }
            
            protected virtual bool ReadFromJSONElem(DeserializationContext context)
            {
                // Value is the property name here, because ReadFromJSON calls this only on
                // PropertyName tokens; the scalar helpers below receive the reader while it is
                // still on that name.
                switch (context.JsonTextReader.Value.ToString())
                {
                    case "transformToPDF":
                        this.TransformToPDF = JSONTools.ReadMandatoryBoolInElement(context);
                        return true;
    
                    case "transformToPDFTimeout":
                        this.TransformToPDFTimeout = JSONTools.ReadMandatoryIntInElement(context);
                        return true;
    
                    case "barcodeTimeout":
                        this.BarcodeTimeout = JSONTools.ReadMandatoryIntInElement(context);
                        return true;
    
                    case "servers":
                        // The JSON list reader fills the same Servers instance that the XML path
                        // uses.
                        ListTools<MRenditionRequestServer>.ReadListInJsonElement(this.Servers, context, "server", typeof(MRenditionRequestServer));
                        return true;
    
                    case "blsURL":
                        this.BlsURL = JSONTools.ReadMandatoryStringInElement(context);
                        return true;
    
                    case "requestQueue":
                        this.RequestQueue = JSONTools.ReadMandatoryStringInElement(context);
                        return true;
    
                }
                return false;
            }
        }
    }
}
