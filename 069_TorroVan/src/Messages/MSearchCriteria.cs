/*
 * Describes a search request in generic terms. It holds a single id or a list of ids, a single
 * state or a list of states, and optional counting, paging and sorting settings. XML and JSON
 * reading walk the children of the current element or object and pass each one by name through
 * virtual hooks. Subclasses such as MAccessControlListSearchCriteria try these names first and
 * then fall back to their own. Writing emits the fields in a fixed order. The two lists are always
 * wrapped in an ids or states element or array, even when empty.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages {
    /// <summary>
    /// Very generic search criteria message that allows to describe all the parameters (whatever the resource involved) of a search service.
    /// </summary>
    [Serializable]
    public class MSearchCriteria:IMessage {

        /// <summary>
        /// If provided, the search is only performed for the resource identified by the code.
        /// </summary>
        public MCode Id;
        /// <summary>
        /// Starts as an empty list rather than null, so the writers can enumerate it and the
        /// readers can hand it straight to ListTools.
        /// </summary>
        public IList<MCode> Ids = new List<MCode>();
        /// <summary>
        /// If provided, the search is only performed on resources whose state is the one described by the message content.
        /// </summary>
        public MState State;
        /// <summary>
        /// Initialised empty like Ids, for the same reason.
        /// </summary>
        public IList<MState> States = new List<MState>();
        /// <summary>
        /// Describes the number of results per pages, how to compute the responses and how not all of them can be returned in one shot.
        /// </summary>
        public MSearchCounting Counting;
        /// <summary>
        /// Describes how paging should be done against the global result set.
        /// </summary>
        public MSearchPaging Paging;
        /// <summary>
        /// Describes how to order the search results.
        /// </summary>
        public MSearchSorting Sorting;
        /// <summary>
        /// Both lists already hold empty instances from their initialisers; every other field
        /// starts null.
        /// </summary>
        public MSearchCriteria() { InitializeSpecificFields(); }

        /// <summary>
        /// Single messages are cloned through Activator using the source's runtime type, with the
        /// source as argument, so subclass types are kept. The lists are new List instances but
        /// hold the same MCode and MState objects as the source, so changing an element affects
        /// both copies. A null source list makes the List constructor throw ArgumentNullException.
        /// </summary>
        public MSearchCriteria(MSearchCriteria toCopy) {
            this.Id = (toCopy.Id!=null)?(MCode)Activator.CreateInstance(toCopy.Id.GetType(),toCopy.Id):null;
            this.Ids = new List<MCode>(toCopy.Ids);
            this.State = (toCopy.State!=null)?(MState)Activator.CreateInstance(toCopy.State.GetType(),toCopy.State):null;
            this.States = new List<MState>(toCopy.States);
            this.Counting = (toCopy.Counting!=null)?(MSearchCounting)Activator.CreateInstance(toCopy.Counting.GetType(),toCopy.Counting):null;
            this.Paging = (toCopy.Paging!=null)?(MSearchPaging)Activator.CreateInstance(toCopy.Paging.GetType(),toCopy.Paging):null;
            this.Sorting = (toCopy.Sorting!=null)?(MSearchSorting)Activator.CreateInstance(toCopy.Sorting.GetType(),toCopy.Sorting):null;
        }

        /// <summary>
        /// Subclasses override this and call it before their own initialisation.
        /// </summary>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        public virtual void ReadFromXML(DeserializationContext context) {
            // Depth of element beeing parsed, "+1" for its
            // parameters. We will read until end tag of the message exept
            // in some edge case ["/>"] indicating that element
            // is on the same depth.
            int rootDepth = context.XmlTextReader.Depth + 1;
            // For <criteria/> there are no children, so the method returns with the reader still
            // on that element and all fields, including the empty lists, unchanged.
            if (context.XmlTextReader.IsEmptyElement) return;
            // With the root at depth 1, rootDepth is 2. The <ids> and <paging> elements at depth 2
            // are dispatched, the <id> items inside <ids> sit at depth 3 and are not dispatched
            // here, and the root's end tag at depth 1 ends the loop.
            while(true){
                context.XmlTextReader.Read();
                // Root tag closed or child of the root
                if (context.XmlTextReader.Depth == rootDepth 
                    && context.XmlTextReader.NodeType == XmlNodeType.Element){
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (! ReadFromXMLElem(context)){
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }else if (context.XmlTextReader.Depth < rootDepth){
                    // Exit the function returning the position in
                    // the reader at end tag. Since the actual end 
                    // tag can be on the parent it's the reader who pass
                    // control on with its read function
                    break;
                }
            }
        }
                
        /// <summary>
        /// Returns false for any name not listed. Subclasses use that to try their own names, and
        /// the read loop uses it to log a warning.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch (context.XmlTextReader.Name){
                case "id":
                    this.Id = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));                    
                    return true;
                case "ids":
                    // The list's child elements are read with id as the item tag into the existing
                    // Ids instance, so the field itself is not reassigned here.
                    ListTools<MCode>.ReadListInElement(this.Ids, context, "id", typeof(MCode));
                    return true;
                case "state":
                    this.State = (MState) XMLTools.ReadCompatibleObject(context, typeof(MState));                    
                    return true;
                case "states":
                    ListTools<MState>.ReadListInElement(this.States, context, "state", typeof(MState));
                    return true;
                case "counting":
                    this.Counting = (MSearchCounting) XMLTools.ReadCompatibleObject(context, typeof(MSearchCounting));                    
                    return true;
                case "paging":
                    this.Paging = (MSearchPaging) XMLTools.ReadCompatibleObject(context, typeof(MSearchPaging));                    
                    return true;
                case "sorting":
                    this.Sorting = (MSearchSorting) XMLTools.ReadCompatibleObject(context, typeof(MSearchSorting));                    
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride!=null){
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }else{
                context.XmlTextWriter.WriteStartElement("MSearchCriteria");
            }
            // For example, a MAccessControlListSearchCriteria written with defaultType
            // MSearchCriteria gets sdstype set to its class name. A plain MSearchCriteria, or a
            // null defaultType, gets no attribute.
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
            // The wrapper is written even for an empty list, giving an empty ids element. Each
            // entry is written with tag id and declared type MCode, so only entries of a subclass
            // gain sdstype. Entries must be non-null because a method is called on each one
            // directly.
            context.XmlTextWriter.WriteStartElement("ids");
            foreach(MCode item in this.Ids) {
                item.WriteToXML(context,"id",typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            context.XmlTextWriter.WriteStartElement("states");
            foreach(MState item in this.States) {
                item.WriteToXML(context,"state",typeof(MState));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMessageInElement(this.Counting, context, "counting", typeof(MSearchCounting));
            XMLTools.WriteMessageInElement(this.Paging, context, "paging", typeof(MSearchPaging));
            XMLTools.WriteMessageInElement(this.Sorting, context, "sorting", typeof(MSearchSorting));
        }
        
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) { 
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) { 
            if (rootTagOverride!=null){
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }else{
                context.JsonTextWriter.WritePropertyName("MSearchCriteria");
            }
            context.JsonTextWriter.WriteStartObject();
            if ( defaultType!=null && !defaultType.Equals(GetType())){
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// JSON properties follow the XML order: id, ids, state, states, counting, paging, sorting.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context) {
            JSONTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
            // Ids becomes an array of unnamed objects via the two-argument WriteToJSON, so no
            // property name precedes each item. An empty list still yields an empty ids array.
            context.JsonTextWriter.WritePropertyName("ids");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode item in this.Ids) {
                item.WriteToJSON(context, typeof(MCode));
            }            
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            context.JsonTextWriter.WritePropertyName("states");
            context.JsonTextWriter.WriteStartArray();
            foreach(MState item in this.States) {
                item.WriteToJSON(context, typeof(MState));
            }            
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMessageInElement(this.Counting, context, "counting", typeof(MSearchCounting));
            JSONTools.WriteMessageInElement(this.Paging, context, "paging", typeof(MSearchPaging));
            JSONTools.WriteMessageInElement(this.Sorting, context, "sorting", typeof(MSearchSorting));
        }

        /// <summary>
        /// Stops on this object's EndObject. Values of properties that neither this class nor a
        /// subclass recognises are skipped so the loop resumes at the next property.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context) { 
            while (context.JsonTextReader.TokenType != JsonToken.EndObject){
                if ( context.JsonTextReader.TokenType == JsonToken.PropertyName 
                      && !ReadFromJSONElem(context)) {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Switches on Value, so the reader must be on a PropertyName token, which ReadFromJSON
        /// checks before calling.
        /// </summary>
        protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
            switch (context.JsonTextReader.Value.ToString()){
                case "id":
                    // Moves from the property name to the value before reading the object. The
                    // list cases below pass the reader still on the property name to ListTools.
                    context.JsonTextReader.Read();
                    this.Id = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "ids":
                    ListTools<MCode>.ReadListInJsonElement(this.Ids, context, "id", typeof(MCode));
                    return true;
                case "state":
                    context.JsonTextReader.Read();
                    this.State = (MState) JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "states":
                    ListTools<MState>.ReadListInJsonElement(this.States, context, "state", typeof(MState));
                    return true;
                case "counting":
                    context.JsonTextReader.Read();
                    this.Counting = (MSearchCounting) JSONTools.ReadCompatibleObject(context, typeof(MSearchCounting));
                    return true;
                case "paging":
                    context.JsonTextReader.Read();
                    this.Paging = (MSearchPaging) JSONTools.ReadCompatibleObject(context, typeof(MSearchPaging));
                    return true;
                case "sorting":
                    context.JsonTextReader.Read();
                    this.Sorting = (MSearchSorting) JSONTools.ReadCompatibleObject(context, typeof(MSearchSorting));
                    return true;
                default:
                    return false;
            }
        }
    } // MSearchCriteria
} // TorroVan.Messages
