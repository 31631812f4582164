/*
 * Extends the request entry with a code, a state, a mandatory creation timestamp, optional start
 * and error timestamps and an optional error text, and adds them to the inherited XML and JSON
 * conversion. Each per-field override calls its base version first. Writers therefore emit the
 * inherited children before these six, and readers let the base claim a tag before checking this
 * class's names, so a tag name shared with the base would never reach this class. The public read
 * and write methods repeat the base logic and differ only in the default root name. Construction
 * runs the base constructor and initializer before this class's own.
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
        public class MRenditionRequestInfo : MRenditionRequestData
        {
            /// <summary>
            /// Code and State are nested messages like the inherited Object and Version, and may be
            /// null.
            /// </summary>
            public MCode Code;

            public MState State;

            /// <summary>
            /// CreationDate is a plain DateTime handled by the mandatory helpers, whereas StartDate
            /// and ErrorDate are nullable and go through the optional ones.
            /// </summary>
            public DateTime CreationDate;

            public DateTime? StartDate;

            public DateTime? ErrorDate;

            /// <summary>
            /// ErrorText also uses the optional string helpers, unlike the inherited Type, which
            /// uses the mandatory ones.
            /// </summary>
            public string ErrorText;

            /// <summary>
            /// The base constructor runs first and calls the base class's private initializer; this
            /// one then runs the initializer declared here.
            /// </summary>
            public MRenditionRequestInfo()
            {
                InitializeSpecificFields();
            }

            /// <summary>
            /// base(toCopy) copies the inherited fields from the same source. Code and State are
            /// then rebuilt through Activator from their runtime type, which needs a public
            /// constructor taking the source, and the DateTime, nullable DateTime and string values
            /// are simply assigned.
            /// </summary>
            public MRenditionRequestInfo(MRenditionRequestInfo toCopy) : base(toCopy)
            {
                this.Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
                this.State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
                this.CreationDate = toCopy.CreationDate;
                this.StartDate = toCopy.StartDate;
                this.ErrorDate = toCopy.ErrorDate;
                this.ErrorText = toCopy.ErrorText;
            }
            /// <summary>
            /// Inherited setup runs before this class's own.
            /// </summary>
            public override void Initialize()
            {
                base.Initialize();
                InitializeSpecificFields();
            }
    
            private void InitializeSpecificFields()
            {
            }
            
            /// <summary>
            /// The loop is the same as the base one; because ReadFromXMLElem is virtual, either
            /// version dispatches to this class's override.
            /// </summary>
            public override void ReadFromXML(DeserializationContext context)
            {
                int DepthLevel = context.XmlTextReader.Depth + 1;
                if (context.XmlTextReader.IsEmptyElement) { return; }
                for (; ; )
                {
                    context.XmlTextReader.Read();
                    if (context.XmlTextReader.Depth == DepthLevel && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!this.ReadFromXMLElem(context))
                        {
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                    else if (context.XmlTextReader.Depth < DepthLevel)
                    {
                        break;
                    }
                }
            }
            
            protected override bool ReadFromXMLElem(DeserializationContext context)
            {
                // The inherited tags (object, version, priority, type, replace) are tried first.
                // Example: an errorText child fails the base switch, which returns false, and then
                // matches the case below.
                if (base.ReadFromXMLElem(context))
                {
                    return true;
                }
                switch (context.XmlTextReader.Name)
                {
                    case "code":
                        // The XML path hands ReadCompatibleObject the reader still on the tag,
                        // with the expected type given for the cast back.
                        this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
    
                    case "state":
                        this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                        return true;
    
                    case "creationDate":
                        this.CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                        return true;
    
                    case "startDate":
                        // The optional helpers return DateTime?, matching the nullable fields.
                        this.StartDate = XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
    
                    case "errorDate":
                        this.ErrorDate = XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
    
                    case "errorText":
                        this.ErrorText = XMLTools.ReadOptionalStringInElement(context);
                        return true;
    
                }
                return false;
            }
            
            /// <summary>
            /// With no override the root element is named after this class rather than the base.
            /// </summary>
            public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                if (rootTagOverride != null)
                {
                    context.XmlTextWriter.WriteStartElement(rootTagOverride);
                }
                else
                {
                    context.XmlTextWriter.WriteStartElement("MRenditionRequestInfo");
                }
                
                // Example: written inside a field or list typed MRenditionRequestData, this
                // attribute carries "MRenditionRequestInfo".
                if (defaultType != null && !(defaultType.Equals(this.GetType())))
                {
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                }
                
                
                this.WriteToXMLElem(context);
                
                context.XmlTextWriter.WriteEndElement();
            }
            
            protected override void WriteToXMLElem(SerializationContext context)
            {
                // Base fields are written first, so the output holds the five inherited children
                // followed by these six.
                base.WriteToXMLElem(context);
                XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
                XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
                // CreationDate is always written through the mandatory helper, while the nullable
                // dates and the text go through the optional ones.
                XMLTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
                XMLTools.WriteOptionalDateTimeInElement(this.StartDate, context, "startDate");
                XMLTools.WriteOptionalDateTimeInElement(this.ErrorDate, context, "errorDate");
                XMLTools.WriteOptionalStringInElement(this.ErrorText, context, "errorText");
            }
            
            /// <summary>
            /// Unnamed-object form for array items; the next overload writes a property name first.
            /// </summary>
            public override void WriteToJSON(SerializationContext context, Type defaultType)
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
            
            public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
            {
                if (rootTagOverride != null)
                {
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                }
                else
                {
                    context.JsonTextWriter.WritePropertyName("MRenditionRequestInfo");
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
            
            protected override void WriteToJSONElem(SerializationContext context)
            {
                // As on the XML path, inherited properties are emitted before this class's six.
                base.WriteToJSONElem(context);
                JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
                JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
                JSONTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
                JSONTools.WriteOptionalDateTimeInElement(this.StartDate, context, "startDate");
                JSONTools.WriteOptionalDateTimeInElement(this.ErrorDate, context, "errorDate");
                JSONTools.WriteOptionalStringInElement(this.ErrorText, context, "errorText");
            }
            
            /// <summary>
            /// Unrecognized properties, whether from the base or this class, are skipped with their
            /// values before the loop moves on.
            /// </summary>
            public override void ReadFromJSON(DeserializationContext context)
            {
                while (context.JsonTextReader.TokenType != JsonToken.EndObject)
                {
                    if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    {
                        if(!ReadFromJSONElem(context))
                        {
                            context.JsonTextReader.Skip();
                        }
                    }
                    context.JsonTextReader.Read();
                }
            }
            
            protected override bool ReadFromJSONElem(DeserializationContext context)
            {
                // The base switch gets the first chance at every property name; only when it
                // returns false are this class's names checked.
                if (base.ReadFromJSONElem(context))
                {
                    return true;
                }
                switch (context.JsonTextReader.Value.ToString())
                {
                    case "code":
                        // The reader is moved off the property name onto the value before the
                        // nested-message reader runs, as in the base class.
                        context.JsonTextReader.Read();
                        this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
    
                    case "state":
                        context.JsonTextReader.Read();
                        this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                        return true;
    
                    case "creationDate":
                        // The scalar date and text helpers are called while the reader is still on
                        // the property name.
                        this.CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                        return true;
    
                    case "startDate":
                        this.StartDate = JSONTools.ReadOptionalDateTimeInElement(context);
                        return true;
    
                    case "errorDate":
                        this.ErrorDate = JSONTools.ReadOptionalDateTimeInElement(context);
                        return true;
    
                    case "errorText":
                        this.ErrorText = JSONTools.ReadOptionalStringInElement(context);
                        return true;
    
                }
                return false;
            }
        }
    }
}
