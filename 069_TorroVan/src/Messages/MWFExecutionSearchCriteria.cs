namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using System.Collections.Generic;
    
    using TorroVan.LowLevel;
    
    using ZalmeZa.Tools;
    
    using Newtonsoft.Json;
    
    /// <summary>
    /// Instances of this class are used to hold the value of one or more search criteria when performing search requests
    ///related to executions of a workflow graph.
    /// </summary>
    [Serializable]
    public class MWFExecutionSearchCriteria : MSearchCriteria
    {
        #region Public constants
        /// <summary>Constant to use when sorting on workflow execution code</summary>
        public const string SORTING_SORTCOLUMN_CODE_EXECUTION = "CODEEXEC";
        
        /// <summary>Constant to use when sorting on workflow graph code</summary>
        public const string SORTING_SORTCOLUMN_CODE_GRAPH = "CODEGRAPH";
        
        /// <summary>Constant to use when sorting on creation date</summary>
        public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
        
        /// <summary>Constant to use when sorting on start date</summary>
        public const string SORTING_SORTCOLUMN_START_DATE = "STARTDATE";
        
        /// <summary>Constant to use when sorting on stop date</summary>
        public const string SORTING_SORTCOLUMN_STOP_DATE = "STOPDATE";
        
        /// <summary>Array containing all the possibilities for the sort column</summary>
        public string[] ALL_SORTING_SORTCOLUMN = { SORTING_SORTCOLUMN_CODE_EXECUTION,
                                                   SORTING_SORTCOLUMN_CODE_GRAPH,
                                                   SORTING_SORTCOLUMN_CREATION_DATE,
                                                   SORTING_SORTCOLUMN_START_DATE,
                                                   SORTING_SORTCOLUMN_STOP_DATE };
        #endregion
        
        #region Public fields
        /// <summary>Specifies a string to be included in the states returned during the search</summary>
        /// <remarks>The search is not case sensitive</remarks>
        public string StateContaining;
        
        /// <summary>Specifies a state that should be ignored during the search</summary>
        public MState ExcludedState;
        
        /// <summary>List of states that should be ignored during the search</summary>
        public IList<MState> ExcludedStates = new List<MState>();
        
        /// <summary>Specifies a string to be included in the names of the workflow graphs returned</summary>
        public string GraphNameContaining;
        
        /// <summary>Name of a workflow graph to search for</summary>
        public MCode GraphName;
        
        /// <summary>Identifier of a workflow graph to search for</summary>
        public MCode GraphId;
        
        /// <summary>List of workflow graph identifiers to include in the search</summary>
        public IList<MCode> GraphIds = new List<MCode>();
        
        /// <summary>List of dispatch object codes or identifiers to include in the search</summary>
        public IList<MCode> ObjectIds = new List<MCode>();
        
        /// <summary>
        /// Indicates if only executions started on object should be included from search result. True means only object
        ///started executions, false means only non object started ones, null means no conditions on this field.
        /// </summary>
        public System.Nullable<bool> StartedOnObject;
        
        /// <summary>Identifier of a token you want to search for</summary>
        public MCode NodeTokenId;
        
        /// <summary>Identifier of a started from token you want to search for</summary>
        public MCode StartedFromTokenId;
        
        /// <summary>List of dispatch object types to include in the search</summary>
        public IList<MCode> ObjectTypes = new List<MCode>();
        
        /// <summary>Specifies a lower limit for the start date of the workflow graph executions</summary>
        public System.Nullable<System.DateTime> MinStartDate;
        
        /// <summary>Specifies an upper limit for the start date of the workflow graph executions</summary>
        public System.Nullable<System.DateTime> MaxStartDate;
        
        /// <summary>Specifies a lower limit for the stop date of the workflow graph executions</summary>
        public System.Nullable<System.DateTime> MinEndDate;
        
        /// <summary>Specifies an upper limit for the stop date of the workflow graph executions</summary>
        public System.Nullable<System.DateTime> MaxEndDate;

        /// <summary>Specifies the user who started the execution</summary>
        public MCode StartUser;
        #endregion
        
        /// <summary>Default constructor</summary>
        public MWFExecutionSearchCriteria() : base()
        {
            this.InitializeSpecificFields();
        }
        
        /// <summary>Copy constructor</summary>
        /// <param name = "toCopy">Object to copy from</param>
        public MWFExecutionSearchCriteria(MWFExecutionSearchCriteria toCopy) : base(toCopy)
        {
            this.StateContaining = toCopy.StateContaining;
            // The state is rebuilt through the constructor of its runtime type that takes one
            // argument of that type, so a subclass stays a subclass in the copy; that type needs
            // such a constructor or the copy throws.
            this.ExcludedState = toCopy.ExcludedState != null ? (MState) Activator.CreateInstance(toCopy.ExcludedState.GetType(), toCopy.ExcludedState) : null;
            // The list is copied, but its items are shared with the source, so changing a state
            // inside the copy also changes it in the source.
            this.ExcludedStates = new List<MState>(toCopy.ExcludedStates);
            this.GraphNameContaining = toCopy.GraphNameContaining;
            // Like the excluded state, each code is rebuilt through its runtime type's
            // one-argument constructor, so the copy does not share it with the source.
            this.GraphName = toCopy.GraphName != null ? (MCode) Activator.CreateInstance(toCopy.GraphName.GetType(), toCopy.GraphName) : null;
            this.GraphId = toCopy.GraphId != null ? (MCode) Activator.CreateInstance(toCopy.GraphId.GetType(), toCopy.GraphId) : null;
            // Only the list is new here; the codes it holds are the same objects as in the source.
            this.GraphIds = new List<MCode>(toCopy.GraphIds);
            this.ObjectIds = new List<MCode>(toCopy.ObjectIds);
            this.StartedOnObject = toCopy.StartedOnObject;
            this.NodeTokenId = toCopy.NodeTokenId != null ? (MCode) Activator.CreateInstance(toCopy.NodeTokenId.GetType(), toCopy.NodeTokenId) : null;
            this.StartedFromTokenId = toCopy.StartedFromTokenId != null ? (MCode) Activator.CreateInstance(toCopy.StartedFromTokenId.GetType(), toCopy.StartedFromTokenId) : null;
            this.ObjectTypes = new List<MCode>(toCopy.ObjectTypes);
            this.MinStartDate = toCopy.MinStartDate;
            this.MaxStartDate = toCopy.MaxStartDate;
            this.MinEndDate = toCopy.MinEndDate;
            this.MaxEndDate = toCopy.MaxEndDate;
            this.StartUser = toCopy.StartUser != null ? (MCode) Activator.CreateInstance(toCopy.StartUser.GetType(), toCopy.StartUser) : null;
        }
        
        /// <summary>Initializes the fields of the object to their default values</summary>
        public override void Initialize()
        {
            base.Initialize();
            
            this.InitializeSpecificFields();
        }
        
        ///<summary>Initializes the field that are specific to this type of message to their default values</summary>
        private void InitializeSpecificFields()
        {
            
        }
        
        /// <summary>Reads the contents of the object from an XML stream</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void ReadFromXML(DeserializationContext context)
        {
            // Direct children of this element sit one level deeper than the element itself, so
            // only those are dispatched; anything nested further belongs to a child reader.
            int ownDepth = context.XmlTextReader.Depth + 1;
            
            // A self-closing element has no children and no end tag, so reading on would walk into
            // the parent's content.
            if(context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            
            while(true)
            {
                // Every pass advances one node; a child reader is expected to leave the reader at
                // or inside its own end, so nodes at a deeper level are passed over here.
                context.XmlTextReader.Read();
                
                if(context.XmlTextReader.Depth == ownDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that any warning or error raised while reading
                    // this child names the element it came from; it must be popped on every path.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    if(!this.ReadFromXMLElem(context))
                    {
                        // An unknown tag is kept as a warning and does not stop reading, so input
                        // from newer senders with extra fields still loads.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    context.ErrorBag.PopContext();
                }
                else if(context.XmlTextReader.Depth < ownDepth)
                {
                    // Reaching a node shallower than the children means this element's end tag was
                    // read, which ends the object.
                    break;
                }
            }
        }
        
        /// <summary>Reads the contents of the object from an XML stream based on an element</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <returns>true if initialisation has been made from current element, false of it has been something else</returns>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Fields of the base criteria are tried first, so a tag that the base class knows is
            // never handled here.
            if(base.ReadFromXMLElem(context))
            {
                return true;
            }
            
            switch(context.XmlTextReader.Name)
            {
            case "stateContaining":
                this.StateContaining = XMLTools.ReadOptionalStringInElement(context);
                return true;
            case "excludedState":
                this.ExcludedState = (MState) XMLTools.ReadCompatibleObject(context, typeof(MState));
                return true;
            case "excludedStates":
                // The list is filled in place, so items read here are added to any the list
                // already holds; the default constructor leaves it empty.
                ListTools<MState>.ReadListInElement(this.ExcludedStates, context, "excludedState", typeof(MState));
                return true;
            case "graphNameContaining":
                this.GraphNameContaining = XMLTools.ReadOptionalStringInElement(context);
                return true;
            case "graphName":
                this.GraphName = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "graphId":
                this.GraphId = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "graphIds":
                ListTools<MCode>.ReadListInElement(this.GraphIds, context, "graphId", typeof(MCode));
                return true;
            case "objectIds":
                ListTools<MCode>.ReadListInElement(this.ObjectIds, context, "objectId", typeof(MCode));
                return true;
            case "startedOnObject":
                this.StartedOnObject = XMLTools.ReadOptionalBoolInElement(context);
                return true;
            case "nodeTokenId":
                this.NodeTokenId = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "startedFromTokenId":
                this.StartedFromTokenId = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "objectTypes":
                ListTools<MCode>.ReadListInElement(this.ObjectTypes, context, "objectType", typeof(MCode));
                return true;
            case "minStartDate":
                this.MinStartDate = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "maxStartDate":
                this.MaxStartDate = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "minEndDate":
                this.MinEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "maxEndDate":
                this.MaxEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "startUser":
               this.StartUser = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
               return true;
            default:
                return false;
            }
       }
        
        /// <summary>Writes the object to an XML stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "rootTagOverride">If specified, this string will be used in the start and end tags instead of the actual name of the class</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the attribute specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MWFExecutionSearchCriteria");
            }
            
            // The type attribute is written only when the reader would otherwise assume another
            // type, for example when a subclass is written where a plain criteria object is
            // expected.
            if(defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            
            // Base fields are written before this class's fields, matching the order in which the
            // readers try them.
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>Writes the contents of the object to an XML stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            
            XMLTools.WriteOptionalStringInElement(this.StateContaining, context, "stateContaining");
            XMLTools.WriteMessageInElement(this.ExcludedState, context, "excludedState", typeof(MState));
            
            // The three list wrappers are always written, even when empty, so an empty list yields
            // an empty element and not a missing one.
            context.XmlTextWriter.WriteStartElement("excludedStates");
            foreach(MState itemAsStateObject in this.ExcludedStates)
            {
                // Each item is written under the singular tag that ReadListInElement expects for
                // this list; the two names must change together.
                itemAsStateObject.WriteToXML(context, "excludedState", typeof(MState));
            }
            
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalStringInElement(this.GraphNameContaining, context, "graphNameContaining");
            XMLTools.WriteMessageInElement(this.GraphName, context, "graphName", typeof(MCode));
            XMLTools.WriteMessageInElement(this.GraphId, context, "graphId", typeof(MCode));
            
            context.XmlTextWriter.WriteStartElement("graphIds");
            foreach(MCode itemAsMCode in this.GraphIds)
            {
                itemAsMCode.WriteToXML(context, "graphId", typeof(MCode));
            }
            
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("objectIds");
            foreach(MCode itemAsMCode in this.ObjectIds)
            {
                itemAsMCode.WriteToXML(context, "objectId", typeof(MCode));
            }
            
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalBoolInElement(this.StartedOnObject, context, "startedOnObject");
            XMLTools.WriteMessageInElement(this.NodeTokenId, context, "nodeTokenId", typeof(MCode));
            XMLTools.WriteMessageInElement(this.StartedFromTokenId, context, "startedFromTokenId", typeof(MCode));
            
            context.XmlTextWriter.WriteStartElement("objectTypes");
            foreach(MCode itemAsMCode in this.ObjectTypes)
            {
                itemAsMCode.WriteToXML(context, "objectType", typeof(MCode));
            }
            
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalDateTimeInElement(this.MinStartDate, context, "minStartDate");
            XMLTools.WriteOptionalDateTimeInElement(this.MaxStartDate, context, "maxStartDate");
            XMLTools.WriteOptionalDateTimeInElement(this.MinEndDate, context, "minEndDate");
            XMLTools.WriteOptionalDateTimeInElement(this.MaxEndDate, context, "maxEndDate");
            XMLTools.WriteMessageInElement(this.StartUser, context, "startUser", typeof(MCode));
        }
        
        /// <summary>Writes (without key) the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the tag specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This form writes a bare object, as used for array items, where no property name
            // comes before it.
            context.JsonTextWriter.WriteStartObject();
            
            if(defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>Writes the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "rootTagOverride">If specified, this string will be used in the start and end tags instead of the actual name of the class</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the tag specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // This form writes a property name before the object, so it must be called while the
            // writer expects a name inside an enclosing object.
            if(rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MWFExecutionSearchCriteria");
            }
            
            context.JsonTextWriter.WriteStartObject();
            
            if(defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>Writes the contents of the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            
            JSONTools.WriteOptionalStringInElement(this.StateContaining, context, "stateContaining");
            JSONTools.WriteMessageInElement(this.ExcludedState, context, "excludedState", typeof(MState));
            
            // Lists are always written as arrays, an empty list giving [] and not a missing
            // property.
            context.JsonTextWriter.WritePropertyName("excludedStates");
            context.JsonTextWriter.WriteStartArray();
            foreach(MState itemAsStateObject in this.ExcludedStates)
            {
                // Array items use the form without a key, since JSON array members have no names.
                itemAsStateObject.WriteToJSON(context, typeof(MState));
            }
            
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalStringInElement(this.GraphNameContaining, context, "graphNameContaining");
            JSONTools.WriteMessageInElement(this.GraphName, context, "graphName", typeof(MCode));
            JSONTools.WriteMessageInElement(this.GraphId, context, "graphId", typeof(MCode));
            
            context.JsonTextWriter.WritePropertyName("graphIds");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode itemAsMCode in this.GraphIds)
            {
                itemAsMCode.WriteToJSON(context, typeof(MCode));
            }
            
            context.JsonTextWriter.WriteEndArray();
            
            context.JsonTextWriter.WritePropertyName("objectIds");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode itemAsMCode in this.ObjectIds)
            {
                itemAsMCode.WriteToJSON(context, typeof(MCode));
            }
            
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalBoolInElement(this.StartedOnObject, context, "startedOnObject");
            JSONTools.WriteMessageInElement(this.NodeTokenId, context, "nodeTokenId", typeof(MCode));
            JSONTools.WriteMessageInElement(this.StartedFromTokenId, context, "startedFromTokenId", typeof(MCode));
            
            context.JsonTextWriter.WritePropertyName("objectTypes");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode itemAsMCode in this.ObjectTypes)
            {
                itemAsMCode.WriteToJSON(context, typeof(MCode));
            }
            
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalDateTimeInElement(this.MinStartDate, context, "minStartDate");
            JSONTools.WriteOptionalDateTimeInElement(this.MaxStartDate, context, "maxStartDate");
            JSONTools.WriteOptionalDateTimeInElement(this.MinEndDate, context, "minEndDate");
            JSONTools.WriteOptionalDateTimeInElement(this.MaxEndDate, context, "maxEndDate");
            JSONTools.WriteMessageInElement(this.StartUser, context, "startUser", typeof(MCode));
        }
        
        /// <summary>Reads the contents of the object from a JSON stream</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // On entry the reader is expected to sit on the object's first property or on its end;
            // the loop stops at the end token of this object.
            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                //Here, we know we're at the start of an element or at the end of the object
                if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // A handler returns with the reader on the last token of the value it
                    // consumed, so the Read below moves on to the next property.
                    if(!this.ReadFromJSONElem(context))
                    {
                        //Read past the unknown element
                        context.JsonTextReader.Skip();
                    }
                }
                
                //Here, we moved past an element and we need to move to the start of the next element or the end of the object
                context.JsonTextReader.Read();
            }
        }
        
        /// <summary>Reads the contents of the object from a JSON stream based on an token which was already read from the stream</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <returns>true if initialisation has been made from current element, false of it has been something else</returns>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if(base.ReadFromJSONElem(context))
            {
                return true;
            }
            
            // Here the current token is a property name, so its value is the key to dispatch on.
            switch(context.JsonTextReader.Value.ToString())
            {
            case "stateContaining":
                this.StateContaining = JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "excludedState":
                // Message-valued properties move from the name to the value token before reading,
                // unlike strings, bools and dates, whose helpers do that step themselves.
                context.JsonTextReader.Read();
                this.ExcludedState = (MState) JSONTools.ReadCompatibleObject(context, typeof(MState));
                return true;
            case "excludedStates":
                ListTools<MState>.ReadListInJsonElement(this.ExcludedStates, context, "excludedState", typeof(MState));
                return true;
            case "graphNameContaining":
                this.GraphNameContaining = JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "graphName":
                context.JsonTextReader.Read();
                this.GraphName = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "graphId":
                context.JsonTextReader.Read();
                this.GraphId = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "graphIds":
                ListTools<MCode>.ReadListInJsonElement(this.GraphIds, context, "graphId", typeof(MCode));
                return true;
            case "objectIds":
                ListTools<MCode>.ReadListInJsonElement(this.ObjectIds, context, "objectId", typeof(MCode));
                return true;
            case "startedOnObject":
                this.StartedOnObject = JSONTools.ReadOptionalBoolInElement(context);
                return true;
            case "nodeTokenId":
                context.JsonTextReader.Read();
                this.NodeTokenId = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "startedFromTokenId":
                context.JsonTextReader.Read();
                this.StartedFromTokenId = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "objectTypes":
                ListTools<MCode>.ReadListInJsonElement(this.ObjectTypes, context, "objectType", typeof(MCode));
                return true;
            case "minStartDate":
                this.MinStartDate = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "maxStartDate":
                this.MaxStartDate = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "minEndDate":
                this.MinEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "maxEndDate":
                this.MaxEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "startUser":
                context.JsonTextReader.Read();
                this.StartUser = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            default:
                return false;
            }
       }
    }
}
