/*
 * Two logging-detail messages that extend MLoggingDetail, each able to copy itself and to
 * round-trip through XML and JSON. Writing opens an element or object, adds an "sdstype" marker
 * when the runtime type differs from the expected type, then lets the Elem writer emit the base
 * class fields before this class's own. Reading loops over child elements or properties and offers
 * each name to the Elem reader. That reader first lets the base class claim the name, then matches
 * this class's own tag. Unclaimed XML tags become warnings in the ErrorBag; unclaimed JSON
 * properties are skipped.
 */
namespace TorroVan.Messages {
    [System.Serializable()]
    public class MTaskSplitLogInfo : MLoggingDetail {
        /// <summary>
        /// Starts as an empty list, so both writers can enumerate it without a null check; an empty
        /// list is still written, as an empty "subTasks" element or an empty array.
        /// </summary>
        public System.Collections.Generic.IList<MCode> SubTasks = new System.Collections.Generic.List<MCode>();
        
        public MTaskSplitLogInfo() {
            this.InitializeSpecificFields();
        }
        
        public MTaskSplitLogInfo(MTaskSplitLogInfo toCopy) : 
                base(((MLoggingDetail)(toCopy))) {
            // A new list instance, so adding or removing entries on the copy leaves the source's
            // list alone; the MCode entries are placed in it as they are, not passed through any
            // copy constructor.
            this.SubTasks = new System.Collections.Generic.List<MCode>(toCopy.SubTasks);
        }
        
        /// <summary>
        /// Resets an existing instance: the base fields first, then this class's own through the
        /// same helper the default constructor uses.
        /// </summary>
        public override void Initialize() {
            base.Initialize();
            this.InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields() {
        }
        
        public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
            // Direct children of the current element sit exactly one level deeper; only nodes at
            // that depth are dispatched.
            int elementdepth = (context.XmlTextReader.Depth + 1);
            // A self-closing element has no children and no end tag, so reading on would run into
            // the parent's content.
            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }
            while (true) {
                context.XmlTextReader.Read();
                // Nodes deeper than elementdepth match neither test and are passed over. This is
                // how the contents of an unclaimed tag get skipped after its warning.
                if (((context.XmlTextReader.Depth == elementdepth) 
                            && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))) {
                    // The tag name is pushed so that any warning raised while reading it,
                    // including by the base class, is recorded under that name.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!(this.ReadFromXMLElem(context))) {
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                    continue;
                }
                // The first node shallower than the children is this element's own end tag, so the
                // loop stops with the reader resting on it.
                if ((context.XmlTextReader.Depth < elementdepth)) {
                    break;
                }
            }
        }
        
        protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
            if (base.ReadFromXMLElem(context)) {
                return true;
            }
            string ExTxt;
            ExTxt = context.XmlTextReader.Name;
            // The loop body runs once: ExCas is true on entry and set false after the first pass.
            // This gives a switch-like block whose matches return early.
            for (bool ExCas = true; ExCas; ExCas = false) {
                string ExVal;
                ExVal = ExTxt;
                if ((ExVal == "subTasks")) {
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(this.SubTasks, context, "subTask", typeof(MCode));
                    return true;
                }
            }
            return false;
        }
        
        /// <summary>
        /// rootTagOverride lets a container name the element, as WriteToXMLElem of this class does
        /// with "subTask" for list items; otherwise the class name is used.
        /// </summary>
        public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
            if ((rootTagOverride != null)) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MTaskSplitLogInfo");
            }
            // For example, a class derived from MTaskSplitLogInfo written with defaultType
            // typeof(MTaskSplitLogInfo) gets sdstype set to its own type name. With a null
            // defaultType, or the same type, no attribute is written.
            if (((defaultType != null) 
                        && !(defaultType.Equals(this.GetType())))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
            // Base fields are written before "subTasks", the same order in which ReadFromXMLElem
            // tries the base reader before its own tag.
            base.WriteToXMLElem(context);
            context.XmlTextWriter.WriteStartElement("subTasks");
            foreach (MCode subTasksVar in this.SubTasks) {
                // Each entry is written as a "subTask" element, the element name ReadFromXMLElem
                // passes to ReadListInElement when reading.
                subTasksVar.WriteToXML(context, "subTask", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// Overload without a property name, for a bare object such as an array element;
        /// WriteToJSONElem of this class uses it for each subtask.
        /// </summary>
        public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType) {
            context.JsonTextWriter.WriteStartObject();
            if (((defaultType != null) 
                        && !(defaultType.Equals(this.GetType())))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>
        /// Overload for a value inside a parent object: it writes the property name first, and the
        /// name falls back to the class name as in WriteToXML.
        /// </summary>
        public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
            if ((rootTagOverride != null)) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MTaskSplitLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if (((defaultType != null) 
                        && !(defaultType.Equals(this.GetType())))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) {
            base.WriteToJSONElem(context);
            context.JsonTextWriter.WritePropertyName("subTasks");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode subTasksVar in this.SubTasks) {
                subTasksVar.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
        }
        
        public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
            // The loop visits each token up to this object's EndObject. Each claimed property must
            // leave the reader on the last token of its value, so that the Read at the bottom
            // moves to the next property.
            while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)) {
                if (((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) 
                            && !(this.ReadFromJSONElem(context)))) {
                    // Skip on a property name passes over its whole value, nested objects and
                    // arrays included, so an unknown property cannot derail the loop.
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }
        
        protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
            if (base.ReadFromJSONElem(context)) {
                return true;
            }
            string ExTxt;
            // On a PropertyName token, Value holds the property name.
            ExTxt = context.JsonTextReader.Value.ToString();
            for (bool ExCas = true; ExCas; ExCas = false) {
                string ExVal;
                ExVal = ExTxt;
                if ((ExVal == "subTasks")) {
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(this.SubTasks, context, "subTask", typeof(MCode));
                    return true;
                }
            }
            return false;
        }
    }
    
    [System.Serializable()]
    public class MTaskTransferLogInfo : MLoggingDetail {
        /// <summary>
        /// May be null; the copy constructor keeps null as null. A derived MValueChangeInfo
        /// instance can be stored here, which is why it is read and copied through its runtime
        /// type.
        /// </summary>
        public MValueChangeInfo Type;
        
        public MTaskTransferLogInfo() {
            this.InitializeSpecificFields();
        }
        
        public MTaskTransferLogInfo(MTaskTransferLogInfo toCopy) : 
                base(((MLoggingDetail)(toCopy))) {
            // CreateInstance picks a constructor of the runtime type that accepts the source
            // object, so a derived instance is copied as that derived type. If that type has no
            // such public constructor, CreateInstance throws.
            this.Type = ((toCopy.Type != null) ? ((MValueChangeInfo)(System.Activator.CreateInstance(toCopy.Type.GetType(), new object[] {
                        toCopy.Type}))) : null);
        }
        
        public override void Initialize() {
            base.Initialize();
            this.InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields() {
        }
        
        /// <summary>
        /// Same child-dispatch loop as in MTaskSplitLogInfo: only direct children are offered to
        /// ReadFromXMLElem, and the loop ends on this element's end tag.
        /// </summary>
        public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
            int elementdepth = (context.XmlTextReader.Depth + 1);
            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }
            while (true) {
                context.XmlTextReader.Read();
                if (((context.XmlTextReader.Depth == elementdepth) 
                            && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!(this.ReadFromXMLElem(context))) {
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                    continue;
                }
                if ((context.XmlTextReader.Depth < elementdepth)) {
                    break;
                }
            }
        }
        
        protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
            if (base.ReadFromXMLElem(context)) {
                return true;
            }
            string ExTxt;
            ExTxt = context.XmlTextReader.Name;
            for (bool ExCas = true; ExCas; ExCas = false) {
                string ExVal;
                ExVal = ExTxt;
                if ((ExVal == "type")) {
                    // The expected type MValueChangeInfo is passed to ReadCompatibleObject, and
                    // the result is cast back to it.
                    this.Type = ((MValueChangeInfo)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo))));
                    return true;
                }
            }
            return false;
        }
        
        public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
            if ((rootTagOverride != null)) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MTaskTransferLogInfo");
            }
            if (((defaultType != null) 
                        && !(defaultType.Equals(this.GetType())))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
            base.WriteToXMLElem(context);
            // Written after the base fields under the tag "type", the name ReadFromXMLElem
            // matches.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Type, context, "type", typeof(MValueChangeInfo));
        }
        
        public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType) {
            context.JsonTextWriter.WriteStartObject();
            if (((defaultType != null) 
                        && !(defaultType.Equals(this.GetType())))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>
        /// Writes the property name, either the override or the class name, before the object, for
        /// use as a value inside a parent object.
        /// </summary>
        public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
            if ((rootTagOverride != null)) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MTaskTransferLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if (((defaultType != null) 
                        && !(defaultType.Equals(this.GetType())))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) {
            base.WriteToJSONElem(context);
            // Emits the "type" property after the base fields; the JSON reader matches the same
            // name.
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Type, context, "type", typeof(MValueChangeInfo));
        }
        
        public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
            // Same token loop as in MTaskSplitLogInfo: unclaimed properties have their values
            // skipped, and reading stops at this object's EndObject.
            while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)) {
                if (((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) 
                            && !(this.ReadFromJSONElem(context)))) {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }
        
        protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
            if (base.ReadFromJSONElem(context)) {
                return true;
            }
            string ExTxt;
            ExTxt = context.JsonTextReader.Value.ToString();
            for (bool ExCas = true; ExCas; ExCas = false) {
                string ExVal;
                ExVal = ExTxt;
                if ((ExVal == "type")) {
                    // Moves from the "type" property name onto its value before
                    // ReadCompatibleObject reads it.
                    context.JsonTextReader.Read();
                    this.Type = ((MValueChangeInfo)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo))));
                    return true;
                }
            }
            return false;
        }
    }
}
