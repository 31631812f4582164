/*
 * Defines two message types that copy themselves and convert to and from XML and JSON through a
 * serialization context, which carries the reader or writer and, for XML reading, an error bag.
 * MTaskUpdateLogInfo extends MLoggingDetail with nine MValueChangeInfo fields. MTemplate
 * implements IMessage directly with four string fields and static code lists. Writing follows one
 * path: WriteToXML or WriteToJSON opens an element or object, adds an "sdstype" marker when the
 * runtime type differs from the expected type, and lets the Elem method emit the fields. Reading
 * walks the children of the current element or object and hands each name to ReadFromXMLElem or
 * ReadFromJSONElem, which report false for names they do not know.
 */
namespace TorroVan.Messages
{
#pragma warning disable 219
    using TorroVan.LowLevel;
    using TorroVan.Messages;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using System;
    using System.Xml;
    using ZalmeZa.Tools;

    /// <summary>
    /// Adds nine MValueChangeInfo fields to the inherited logging detail. The Elem methods handle
    /// the base class's fields first, and only then the fields of this class.
    /// </summary>
    [Serializable]
    public class MTaskUpdateLogInfo : MLoggingDetail {


        /// <summary>
        /// Each of the nine fields stays null until a matching tag or property is read or a value
        /// is assigned. The copy constructor keeps null fields null.
        /// </summary>
        public MValueChangeInfo State;

        public MValueChangeInfo Operator;

        public MValueChangeInfo Complete;

        public MValueChangeInfo Priority;

        public MValueChangeInfo OpportunDate;

        public MValueChangeInfo Limit1Date;

        public MValueChangeInfo Limit2Date;

        public MValueChangeInfo Description;

        public MValueChangeInfo Recall;

		//
		// IMessage implementation
		//
        
        public MTaskUpdateLogInfo() : base() {
            // InitializeSpecificFields has no statements, so a new instance holds only what the
            // base constructor sets, with all nine fields null.
            InitializeSpecificFields();
        }


        /// <summary>
        /// Each non-null field is rebuilt with Activator.CreateInstance on the source field's
        /// runtime type, passing the source as the only argument, so a subclass of MValueChangeInfo
        /// stays that subclass. That type needs a public constructor taking the source object, or
        /// CreateInstance throws. A null toCopy ends in an exception.
        /// </summary>
        public MTaskUpdateLogInfo(MTaskUpdateLogInfo toCopy) : base(toCopy) {
            this.State = ((toCopy.State != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null);
            this.Operator = ((toCopy.Operator != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator) : null);
            this.Complete = ((toCopy.Complete != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Complete.GetType(), toCopy.Complete) : null);
            this.Priority = ((toCopy.Priority != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Priority.GetType(), toCopy.Priority) : null);
            this.OpportunDate = ((toCopy.OpportunDate != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.OpportunDate.GetType(), toCopy.OpportunDate) : null);
            this.Limit1Date = ((toCopy.Limit1Date != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Limit1Date.GetType(), toCopy.Limit1Date) : null);
            this.Limit2Date = ((toCopy.Limit2Date != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Limit2Date.GetType(), toCopy.Limit2Date) : null);
            this.Description = ((toCopy.Description != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Description.GetType(), toCopy.Description) : null);
            this.Recall = ((toCopy.Recall != null) ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Recall.GetType(), toCopy.Recall) : null);
        }
        

        /// <summary>
        /// Resets the base part first, then the part specific to this class. That part has no
        /// statements, so the nine fields keep their current values.
        /// </summary>
        public override void Initialize() {
            base.Initialize();
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields() {
        }
        
        //
        // XML serialization
        //
        
        public override void ReadFromXML(DeserializationContext context) {
            // The reader sits on this element's start tag, so its direct children are one level
            // deeper. For example, a start tag at depth 2 means its children are at depth 3.
            int myDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag. Without this return, the loop
            // would read on into the siblings that follow.
            if(context.XmlTextReader.IsEmptyElement) {
                return;
            }

            while(true) {
                context.XmlTextReader.Read();

                // Only direct child elements are dispatched. Text, whitespace, end tags and deeper
                // nodes left inside a child fall through and are read past on the next iteration.
                if((context.XmlTextReader.Depth == myDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                    // The tag name is pushed so any warning records where it happened. Every push
                    // is matched by the PopContext below, even when the tag is unknown.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if(!ReadFromXMLElem(context)) {
                        // An unknown tag is only a warning. Its content is passed over by the
                        // loop, because nodes deeper than myDepth are never dispatched.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else
                if(context.XmlTextReader.Depth < myDepth) {
                    // A depth below myDepth means the reader has reached this element's end tag,
                    // and the loop stops there. At the end of input the depth is 0, which is
                    // always below myDepth, so the loop also ends in that case.
                    break;
                }
            }
        }

        /// <summary>
        /// The base class is asked first, so a tag it knows is never handled here. Names are
        /// compared case-sensitively, so "State" does not match "state".
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context) {
            if(base.ReadFromXMLElem(context)) {
                return true;
            }

            switch(context.XmlTextReader.Name) {

                // Each of the nine tags maps to exactly one field. If a tag appears twice, the
                // later value replaces the earlier one.
                case "state":
                    State = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "operator":
                    Operator = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "complete":
                    Complete = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "priority":
                    Priority = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "opportunDate":
                    OpportunDate = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "limit1Date":
                    Limit1Date = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "limit2Date":
                    Limit2Date = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "description":
                    Description = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        
                case "recall":
                    Recall = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;
        

                default: 
                    // False makes ReadFromXML log an "Unknown tag read" warning for this tag.
                    return false;
            }
        }
    
        /// <summary>
        /// The element is named rootTagOverride if one is given, otherwise the class name.
        /// "sdstype" holds the short runtime type name, without the namespace. It is written only
        /// when defaultType is not null and differs from the runtime type. For example, a subclass
        /// instance written where MTaskUpdateLogInfo is expected gets the subclass name, while a
        /// null defaultType never adds the attribute.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

            if(rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MTaskUpdateLogInfo");
            }
            if((defaultType !=null) && ! defaultType.Equals(GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context) {
            // Base fields come first, then the nine fields in a fixed order. Reading matches
            // elements by name, so it does not depend on this order.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Complete, context, "complete", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Priority, context, "priority", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(OpportunDate, context, "opportunDate", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Limit1Date, context, "limit1Date", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Limit2Date, context, "limit2Date", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Description, context, "description", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Recall, context, "recall", typeof(MValueChangeInfo));            
        }

        //
        // JSON serialization
        //

        public override void WriteToJSON(SerializationContext context, Type defaultType) {
            // Writes a bare object with no property name. This suits an array element, or a
            // position where the caller has already written the name.
            context.JsonTextWriter.WriteStartObject();
            if((defaultType !=null) && ! defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the property name before the object, so the writer must already be inside an
        /// enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if(rootTagOverride !=null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MTaskUpdateLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if((defaultType !=null) && ! defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context) {
            base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Complete, context, "complete", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Priority, context, "priority", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(OpportunDate, context, "opportunDate", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Limit1Date, context, "limit1Date", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Limit2Date, context, "limit2Date", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Description, context, "description", typeof(MValueChangeInfo));
			JSONTools.WriteMessageInElement(Recall, context, "recall", typeof(MValueChangeInfo));
        }

        /// <summary>
        /// The loop tests the current token before reading, so a reader placed on StartObject just
        /// moves ahead, and one placed on a property name is processed directly. It ends with the
        /// reader on the closing EndObject.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context) {

            // it may happen that we are called with the cursor on the Key and not on the Begin message
            while(context.JsonTextReader.TokenType!=JsonToken.EndObject) {
                if(context.JsonTextReader.TokenType==JsonToken.PropertyName) {
                    if(!ReadFromJSONElem(context)) {
                        // For a property nobody knows, Skip moves past its value, including a
                        // nested object or array. The Read below then lands on the next property
                        // name or on EndObject.
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context) {
            if(base.ReadFromJSONElem(context)) {
                return true;
            }

            // On a PropertyName token, Value holds the property name. The base class gets the
            // first chance to claim it.
            switch(context.JsonTextReader.Value.ToString()) {

                case "state":
                    // Moves from the property name to its value. Without this step,
                    // ReadCompatibleObject would start on the name token.
                    context.JsonTextReader.Read();
                    State = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "operator":
                    context.JsonTextReader.Read();
                    Operator = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "complete":
                    context.JsonTextReader.Read();
                    Complete = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "priority":
                    context.JsonTextReader.Read();
                    Priority = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "opportunDate":
                    context.JsonTextReader.Read();
                    OpportunDate = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "limit1Date":
                    context.JsonTextReader.Read();
                    Limit1Date = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "limit2Date":
                    context.JsonTextReader.Read();
                    Limit2Date = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "description":
                    context.JsonTextReader.Read();
                    Description = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;

                case "recall":
                    context.JsonTextReader.Read();
                    Recall = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
                    return true;


                // False makes ReadFromJSON skip this property's value.
                default: 
                    return false;
            }
        }
    
    }
    
    /// <summary>
    /// Has no base message class, so its Elem methods call no base, and subclasses extend them by
    /// overriding.
    /// </summary>
    [Serializable]
    public class MTemplate : IMessage {


        public string Basename;

        public string Extraction;

        /// <summary>
        /// ALL_METHOD lists the method codes defined here. Reading stores whatever string arrives
        /// without checking it against that list.
        /// </summary>
        public string Method;

        public static readonly string METHOD_FREE_MARKER = "FM";

        public static readonly string METHOD_OPEN_OFFICE = "OO";

        /// <summary>
        /// The array reference is readonly, but its elements can still be reassigned by any code
        /// that holds the array.
        /// </summary>
        public static readonly string[] ALL_METHOD = new string[] {
            METHOD_FREE_MARKER,
            METHOD_OPEN_OFFICE
        };

        /// <summary>
        /// ALL_TARGET lists the target codes defined here. As with Method, reading stores whatever
        /// string arrives.
        /// </summary>
        public string Target;

        public static readonly string TARGET_RICH_TEXT_FORMAT = "RTF";

        public static readonly string TARGET_PORTABLE_DOCUMENT_FORMAT = "PDF";

        public static readonly string TARGET_MICROSOFT_WORD = "DOC";

        public static readonly string TARGET_OPEN_DOCUMENT_FORMAT = "ODF";

        public static readonly string TARGET_XTENSIBLE_MARKUP_LANGUAGE = "XML";

        public static readonly string[] ALL_TARGET = new string[] {
            TARGET_RICH_TEXT_FORMAT,
            TARGET_PORTABLE_DOCUMENT_FORMAT,
            TARGET_MICROSOFT_WORD,
            TARGET_OPEN_DOCUMENT_FORMAT,
            TARGET_XTENSIBLE_MARKUP_LANGUAGE
        };

		//
		// IMessage implementation
		//
        
        public MTemplate() : base() {
            InitializeSpecificFields();
        }


        /// <summary>
        /// Strings are immutable, so copying the references gives a copy whose fields change
        /// independently of the source. A null toCopy throws a NullReferenceException.
        /// </summary>
        public MTemplate(MTemplate toCopy) : base() {
            this.Basename = toCopy.Basename;
            this.Extraction = toCopy.Extraction;
            this.Method = toCopy.Method;
            this.Target = toCopy.Target;
        }
        

        /// <summary>
        /// The specific initializer has no statements, so calling this leaves all four fields as
        /// they are.
        /// </summary>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields() {
        }
        
        //
        // XML serialization
        //
        
        public virtual void ReadFromXML(DeserializationContext context) {
            // Walks child elements the same way as MTaskUpdateLogInfo.ReadFromXML: it stops at
            // this element's end tag and warns about unknown tags.
            int myDepth = context.XmlTextReader.Depth + 1;

            if(context.XmlTextReader.IsEmptyElement) {
                return;
            }

            while(true) {
                context.XmlTextReader.Read();

                if((context.XmlTextReader.Depth == myDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if(!ReadFromXMLElem(context)) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else
                if(context.XmlTextReader.Depth < myDepth) {
                    break;
                }
            }
        }

        /// <summary>
        /// basename, method and target go through the mandatory string readers, while extraction
        /// goes through the optional one. WriteToXMLElem uses the same split, so each field keeps
        /// its role in both directions.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch(context.XmlTextReader.Name) {
                case "basename":
                        Basename = XMLTools.ReadMandatoryStringInElement(context);
        return true;

                case "extraction":
                        Extraction = XMLTools.ReadOptionalStringInElement(context);
        return true;

                case "method":
                        Method = XMLTools.ReadMandatoryStringInElement(context);
        return true;

                case "target":
                        Target = XMLTools.ReadMandatoryStringInElement(context);
        return true;

                default: return false;
        }
        }
    
        /// <summary>
        /// The element name and the "sdstype" rule match MTaskUpdateLogInfo.WriteToXML, with
        /// "MTemplate" as the default tag.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

            if(rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MTemplate");
            }
            if((defaultType !=null) && ! defaultType.Equals(GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// The element names here must match the cases in ReadFromXMLElem, or the values written
        /// will come back as unknown-tag warnings.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context) {
                XMLTools.WriteMandatoryStringInElement(Basename, context, "basename");
            XMLTools.WriteOptionalStringInElement(Extraction, context, "extraction");
            XMLTools.WriteMandatoryStringInElement(Method, context, "method");
            XMLTools.WriteMandatoryStringInElement(Target, context, "target");   
       }

        //
        // JSON serialization
        //

        public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
            context.JsonTextWriter.WriteStartObject();
            if((defaultType !=null) && ! defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The caller must already be inside a JSON object, because a property name is written
        /// first.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if(rootTagOverride !=null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MTemplate");
            }
            context.JsonTextWriter.WriteStartObject();
            if((defaultType !=null) && ! defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The property names must match the cases in ReadFromJSONElem, or the values will be
        /// skipped on read.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context) {
                JSONTools.WriteMandatoryStringInElement(Basename, context, "basename");
            JSONTools.WriteOptionalStringInElement(Extraction, context, "extraction");
            JSONTools.WriteMandatoryStringInElement(Method, context, "method");
            JSONTools.WriteMandatoryStringInElement(Target, context, "target");        }

        /// <summary>
        /// Unknown properties have their values skipped, and reading stops with the reader on this
        /// object's EndObject.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context) {

            // it may happen that we are called with the cursor on the Key and not on the Begin message
            while(context.JsonTextReader.TokenType!=JsonToken.EndObject) {
                if(context.JsonTextReader.TokenType==JsonToken.PropertyName) {
                    if(!ReadFromJSONElem(context)) {
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// No Read precedes the string readers here, unlike the MValueChangeInfo cases in
        /// MTaskUpdateLogInfo. Moving from the property name to its value is left to JSONTools.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            switch(context.JsonTextReader.Value.ToString()) {
                    case "basename":
                        Basename = JSONTools.ReadMandatoryStringInElement(context);
        return true;

                    case "extraction":
                        Extraction = JSONTools.ReadOptionalStringInElement(context);
        return true;

                    case "method":
                        Method = JSONTools.ReadMandatoryStringInElement(context);
        return true;

                    case "target":
                        Target = JSONTools.ReadMandatoryStringInElement(context);
        return true;

                default: return false;
            }
        }
    
    }
}
