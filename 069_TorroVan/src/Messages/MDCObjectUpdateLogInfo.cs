/*
 * Holds the four nested messages that describe an update log entry, on top of the MLoggingDetail
 * base, and moves them to and from XML and JSON. The copy constructor duplicates each nested
 * message through its runtime type. ReadFromXML and ReadFromJSON walk the reader and hand each
 * named child to ReadFromXMLElem or ReadFromJSONElem. The WriteTo methods open the element or
 * object and let WriteToXMLElem or WriteToJSONElem write the body. Every Elem method runs the base
 * version first, so this class only handles names the base did not claim, and a field missing from
 * the input keeps the value it had before reading.
 */
using System;
using System.Linq;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable()]
    public class MDCObjectUpdateLogInfo : MLoggingDetail
    {
        public MDCObjectBasePropertiesLogInfo BasePropertiesUpdated;
        public MIndexCardChangeInfo           IndexCardChanges;
        public MDCObjectUnifiedSearchCriteria SavedQueryData;
        public MDCObjectSecurityChangeLogInfo SecurityChanges;

        #region Construction

        public MDCObjectUpdateLogInfo()
            : base()
        {
            // Shares the field setup with Initialize, so a fresh object and a re-initialized one
            // start the same way.
            InitializeSpecificFields();
        }
        public MDCObjectUpdateLogInfo(MDCObjectUpdateLogInfo toCopy)
            : base(toCopy)
        {
            // Activator.CreateInstance, given the source's runtime type and the source itself,
            // calls that type's one-argument constructor. A subclass instance therefore comes back
            // as the same subclass instead of the declared field type, and a null source stays
            // null. The next three fields follow the same pattern.
            BasePropertiesUpdated = (toCopy.BasePropertiesUpdated != null) ? (MDCObjectBasePropertiesLogInfo)Activator.CreateInstance(toCopy.BasePropertiesUpdated.GetType(), toCopy.BasePropertiesUpdated) : null;
            IndexCardChanges = (toCopy.IndexCardChanges != null) ? (MIndexCardChangeInfo)Activator.CreateInstance(toCopy.IndexCardChanges.GetType(), toCopy.IndexCardChanges) : null;
            SavedQueryData = (toCopy.SavedQueryData != null) ? (MDCObjectUnifiedSearchCriteria)Activator.CreateInstance(toCopy.SavedQueryData.GetType(), toCopy.SavedQueryData) : null;
            SecurityChanges = (toCopy.SecurityChanges != null) ? (MDCObjectSecurityChangeLogInfo)Activator.CreateInstance(toCopy.SecurityChanges.GetType(), toCopy.SecurityChanges) : null;
        }
        public override void Initialize()
        {
            // Base state is reset before this class's own fields, the same order the constructor
            // chain follows.
            base.Initialize();
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }

        #endregion

        #region Xml I/O
        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields are children one level below the element the reader is on. For a start tag at
            // depth 2 they are read at depth 3, and the first node back at depth 2 or less, the
            // end tag, stops the loop.
            int recurseDepth = context.XmlTextReader.Depth + 1;
            // An empty element like <tag/> has no end tag, so entering the loop would consume
            // nodes that belong to the following siblings.
            if (context.XmlTextReader.IsEmptyElement) return;

            while (true)
            {
                context.XmlTextReader.Read();
                // Only element nodes exactly one level down are dispatched; deeper nodes and
                // non-element nodes fall through, and the loop just reads on.
                if (context.XmlTextReader.Depth == recurseDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        // The tag name is pushed so that entries added while reading this child,
                        // the unknown-tag warning included, are recorded under it. The pop
                        // restores the parent context before the next sibling.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!ReadFromXMLElem(context))
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < recurseDepth)
                    break;
            }
        }
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // A name the base recognises never reaches the switch, so a field added here cannot
            // reuse a tag the base already reads.
            if (base.ReadFromXMLElem(context))
                return true;

            switch (context.XmlTextReader.Name)
            {
                case "basePropertiesUpdated":
                    // ReadCompatibleObject gets the declared field type and its result is cast to
                    // it. It must return that type or a subclass, or the cast throws
                    // InvalidCastException.
                    BasePropertiesUpdated = (MDCObjectBasePropertiesLogInfo)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectBasePropertiesLogInfo));
                    return true;
                case "indexCardChanges":
                    IndexCardChanges = (MIndexCardChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MIndexCardChangeInfo));
                    return true;
                case "savedQueryData":
                    SavedQueryData = (MDCObjectUnifiedSearchCriteria)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectUnifiedSearchCriteria));
                    return true;
                case "securityChanges":
                    SecurityChanges = (MDCObjectSecurityChangeLogInfo)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectSecurityChangeLogInfo));
                    return true;
                // False tells ReadFromXML to log an unknown-tag warning and continue rather than
                // stop.
                default:
                    return false;
            }
        }
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // rootTagOverride lets a containing message name the element after its own field; with
            // null the class name is used.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDCObjectUpdateLogInfo");

            // sdstype is written only when the runtime type differs from defaultType, for example
            // a subclass stored where defaultType is MDCObjectUpdateLogInfo; a null defaultType
            // never writes it.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields go first, then the four nested messages in a fixed order. The readers
            // match by name, so this order is not required to read them back.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(BasePropertiesUpdated, context, "basePropertiesUpdated", typeof(MDCObjectBasePropertiesLogInfo));
            XMLTools.WriteMessageInElement(IndexCardChanges, context, "indexCardChanges", typeof(MIndexCardChangeInfo));
            XMLTools.WriteMessageInElement(SavedQueryData, context, "savedQueryData", typeof(MDCObjectUnifiedSearchCriteria));
            XMLTools.WriteMessageInElement(SecurityChanges, context, "securityChanges", typeof(MDCObjectSecurityChangeLogInfo));
        }
        #endregion

        #region JSON
        /// <summary>
        /// Writes the object without a property name, for a spot where a bare value is expected,
        /// such as an array item or a top-level value.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)                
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
        /// Emits the property name before the object, so the writer must already be inside an
        /// enclosing JSON object when this is called.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) 
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else 
                context.JsonTextWriter.WritePropertyName("MDCObjectUpdateLogInfo");

            context.JsonTextWriter.WriteStartObject(); 

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype"); 
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject(); 
        }
        protected override    void WriteToJSONElem(SerializationContext context) 
        { 
            base.WriteToJSONElem(context); 
            JSONTools.WriteMessageInElement(BasePropertiesUpdated, context, "basePropertiesUpdated", typeof(MDCObjectBasePropertiesLogInfo));
            JSONTools.WriteMessageInElement(IndexCardChanges, context, "indexCardChanges", typeof(MIndexCardChangeInfo));
            JSONTools.WriteMessageInElement(SavedQueryData, context, "savedQueryData", typeof(MDCObjectUnifiedSearchCriteria));
            JSONTools.WriteMessageInElement(SecurityChanges, context, "securityChanges", typeof(MDCObjectSecurityChangeLogInfo));
        }
        public override void ReadFromJSON(DeserializationContext context)     
        {
            // Runs until this object's EndObject. The reader may start on StartObject, since only
            // PropertyName tokens are dispatched, and an empty object ends after one Read.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // When this class does not know a property, Skip moves past its whole value,
                // nested objects included. Unknown JSON is dropped silently, unlike the XML path,
                // which logs a warning.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                // Reading before the next EndObject check means a handler that finishes on the
                // last token of a nested value does not end this loop early.
                context.JsonTextReader.Read();
            }
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)  
        {
            if (base.ReadFromJSONElem(context))
                return true;

            // Value holds the property name, because ReadFromJSON calls this only on a
            // PropertyName token.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "basePropertiesUpdated":
                    // Read steps from the property name onto its value, where ReadCompatibleObject
                    // must begin.
                    context.JsonTextReader.Read();
                    BasePropertiesUpdated = (MDCObjectBasePropertiesLogInfo)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectBasePropertiesLogInfo));
                    return true;
                case "indexCardChanges":
                    context.JsonTextReader.Read();
                    IndexCardChanges = (MIndexCardChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MIndexCardChangeInfo));
                    return true;
                case "savedQueryData":
                    context.JsonTextReader.Read();
                    SavedQueryData = (MDCObjectUnifiedSearchCriteria)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectUnifiedSearchCriteria));
                    return true;
                case "securityChanges":
                    context.JsonTextReader.Read();
                    SecurityChanges = (MDCObjectSecurityChangeLogInfo)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectSecurityChangeLogInfo));
                    return true;
                default:
                    return false;
            }
        }
        #endregion
    }
}
