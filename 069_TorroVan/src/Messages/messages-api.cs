/*
 * Defines three serializable search-filter messages: one matching an ACL role and/or user code
 * with nested child filters, one on barcode states, creating user and a creation-date range with
 * show flags, and one on a child code. Each type reads and writes itself as XML or JSON in two
 * layers. The public methods handle the enclosing element or object and an optional "sdstype" type
 * tag, and the protected Elem overrides handle the fields, always giving the base class the first
 * turn. computeSimplifiedCopy returns null for a filter that constrains nothing, so callers can
 * prune it.
 */
namespace TorroVan.Messages {
    /// <summary>
    /// Search filter on ACL role for user
    /// </summary>
    [System.SerializableAttribute()]
    public class MDCObjectSearchFilterOnAclRoleUser : TorroVan.Messages.MDCObjectSearchFilterGroup {
        
            /// <summary>
            /// Optional</summary>
            public TorroVan.Messages.MCode Role;

            /// <summary>
            /// Optional</summary>
            public TorroVan.Messages.MCode User;

            /// <summary>
            /// Runs only the class-specific initializer, which sets nothing here, so Role and User
            /// start as null and Initialize is not called.
            /// </summary>
            public MDCObjectSearchFilterOnAclRoleUser() {
                this.InitializeSpecificFields();
            }
            
            /// <summary>
            /// The base(toCopy) call copies the inherited state first, and the two fields below are
            /// then cloned one by one.
            /// </summary>
            public MDCObjectSearchFilterOnAclRoleUser(MDCObjectSearchFilterOnAclRoleUser toCopy) : 
                    base(toCopy) {
                // Activator.CreateInstance is called with the value's runtime type and the value
                // itself as the only argument, so a subclass of MCode stays that subclass in the
                // copy. That runtime type needs a public constructor taking such an instance, or
                // CreateInstance throws. A null source stays null.
                this.Role = (toCopy.Role != null) ? (TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.Role.GetType(), toCopy.Role)) : null;
                this.User = (toCopy.User != null) ? (TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.User.GetType(), toCopy.User)) : null;
            }
            
            /// <summary>
            /// Resets the inherited state through base.Initialize and then runs the class-specific
            /// step, which has nothing to reset for Role and User.
            /// </summary>
            public override void Initialize() {
                base.Initialize();
                this.InitializeSpecificFields();
            }
            
            private void InitializeSpecificFields() {
            }

            /// <summary>
            /// Read from xmlTextReader</summary>
            public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
                // Direct children sit one level below the current element, for example an element
                // at depth 2 has its fields at depth 3.
                int initialDepth = (context.XmlTextReader.Depth + 1);
                // A self-closing element has no children and no end tag, so entering the loop
                // would read past it into the parent's content.
                if (context.XmlTextReader.IsEmptyElement) {
                    return;
                }
                while (true) {
                    // Each pass advances one node. Text, whitespace, end tags of children and any
                    // node nested deeper than the child level fall through without action.
                    context.XmlTextReader.Read();
                    // Only elements exactly at child depth are dispatched, so grandchildren inside
                    // an unknown tag are passed over by this loop rather than misread as fields.
                    if (((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))) {
                        // The tag name is pushed before the field is read and popped afterwards on
                        // both paths, so each push has a matching pop even when the tag is
                        // unknown.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!this.ReadFromXMLElem(context)) {
                            // An unknown tag is only a warning and reading goes on, so extra
                            // elements from another sender do not stop deserialization.
                            context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                    else {
                        // Depth falls below the child level first at this element's own end tag.
                        // For an element at depth 2, its end tag at depth 2 is less than 3, which
                        // ends the loop.
                        if ((context.XmlTextReader.Depth < initialDepth)) {
                            break;
                        }
                    }
                }
            }
            
            protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
                // The base class gets the first claim on each tag name, so a name it handles can't
                // be reused for a field here.
                if (base.ReadFromXMLElem(context)) {
                    return true;
                }
                // XmlReader.Name is the qualified name and is compared case-sensitively, so "Role"
                // or a prefixed "x:role" does not match.
                string MY_ENUM_VALUE = context.XmlTextReader.Name;
                if ((MY_ENUM_VALUE == "role")) {
                    // The result is read with MCode as the expected type and cast to MCode.
                    this.Role = ((Messages.MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                    return true;
                }
                else {
                    if ((MY_ENUM_VALUE == "user")) {
                        this.User = ((Messages.MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                        return true;
                    }
                    else {
                        // False tells ReadFromXML that neither this class nor its base knew the
                        // tag, and ReadFromXML then logs the warning.
                        return false;
                    }
                }
            }

            /// <summary>
            /// Write to xmlTextWriter</summary>
            public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
                // A parent can name the element after its own field through rootTagOverride.
                // Without one, the class name is used as the tag.
                if ((rootTagOverride != null)) {
                    context.XmlTextWriter.WriteStartElement(rootTagOverride);
                }
                else {
                    context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnAclRoleUser");
                }
                // The type tag is written only when a defaultType is given and differs from the
                // runtime type. For example, with defaultType set to the base filter type,
                // "sdstype" holds this class's name. With a null defaultType nothing is written.
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                }
                // Fields are written between start and end so they become child elements that
                // ReadFromXML finds at depth plus one.
                this.WriteToXMLElem(context);
                context.XmlTextWriter.WriteEndElement();
            }
            
            protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
                // Inherited fields are written before Role and User, in the same base-first order
                // used when reading.
                base.WriteToXMLElem(context);
                // The tag names "role" and "user" must stay the same as the ones matched in
                // ReadFromXMLElem, or the values are lost on a round trip.
                ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Role, context, "role", typeof(TorroVan.Messages.MCode));
                ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.User, context, "user", typeof(TorroVan.Messages.MCode));
            }

            /// <summary>
            /// Write to jsonTextWriter</summary>
            public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType) {
                // This overload writes a bare object with no property name, the form needed for
                // array items or a top-level value.
                context.JsonTextWriter.WriteStartObject();
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }
            
            /// <summary>
            /// This overload writes a property name first, so the object can sit as a named value
            /// inside an enclosing object.
            /// </summary>
            public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
                if ((rootTagOverride != null)) {
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                }
                else {
                    context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnAclRoleUser");
                }
                context.JsonTextWriter.WriteStartObject();
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }
            
            protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) {
                base.WriteToJSONElem(context);
                ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Role, context, "role", typeof(TorroVan.Messages.MCode));
                ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.User, context, "user", typeof(TorroVan.Messages.MCode));
            }

            /// <summary>
            /// Read from jsonReader</summary>
            public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
                // The loop stops at the first EndObject token it sees at this level. If it starts
                // on StartObject, that token matches neither test and is stepped over by the Read
                // at the bottom.
                while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)) {
                    if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)) {
                        if (!this.ReadFromJSONElem(context)) {
                            // For an unknown property, Newtonsoft's Skip passes over its value,
                            // including a whole nested object or array, so those tokens are not
                            // mistaken for this object's fields.
                            context.JsonTextReader.Skip();
                        }
                    }
                    // Advances after every token, whether handled, skipped or ignored.
                    context.JsonTextReader.Read();
                }
            }
            
            protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
                if (base.ReadFromJSONElem(context)) {
                    return true;
                }
                // On a PropertyName token, Value holds the property name. Names are matched
                // case-sensitively, just as in XML.
                string MY_ENUM_VALUE = context.JsonTextReader.Value.ToString();
                if ((MY_ENUM_VALUE == "role")) {
                    // Moves from the property name onto its value before the object is read.
                    context.JsonTextReader.Read();
                    this.Role = ((Messages.MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                    return true;
                }
                else {
                    if ((MY_ENUM_VALUE == "user")) {
                        context.JsonTextReader.Read();
                        this.User = ((Messages.MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                        return true;
                    }
                    else {
                        // False leads ReadFromJSON to skip the unknown property's value.
                        return false;
                    }
                }
            }
        
        /// <summary>
        /// Useless group/empty then return null
        /// Useless child element are set to NULL (if possible)</summary>
        public override TorroVan.Messages.MDCObjectSearchFilterBase computeSimplifiedCopy() {
            // Returning null here signals that a filter with neither Role nor User set and no
            // child filters adds nothing to the search, so the caller can drop it. The copy below
            // is dropped the same way when every child filter simplifies to null.
            if (((this.Role == null) 
                        && (this.User == null) 
                        && (this.Filters.Count == 0))) {
                return null;
            }
            else {
                // A new instance is built with the default constructor instead of the copy
                // constructor, so only the fields assigned below are carried over.
                Messages.MDCObjectSearchFilterOnAclRoleUser copied = new Messages.MDCObjectSearchFilterOnAclRoleUser();
                copied.Operator = this.Operator;
                // The copy gets a new list whose capacity is sized from this.Filters.Count, and
                // each child filter is carried over as its simplified copy, leaving out children
                // that simplify to null.
                copied.Filters = new System.Collections.Generic.List<Messages.MDCObjectSearchFilterBase>(this.Filters.Count);
                foreach (Messages.MDCObjectSearchFilterBase child in this.Filters) {
                    // Simplification recurses, so nested groups are pruned bottom-up before the
                    // count check below.
                    Messages.MDCObjectSearchFilterBase simplifiedChild = child.computeSimplifiedCopy();
                    if (simplifiedChild != null) {
                        copied.Filters.Add(simplifiedChild);
                    }
                }
                // Role and User are shared by reference with this filter, not cloned as in the
                // copy constructor.
                copied.Role = this.Role;
                copied.User = this.User;
                if (((copied.Role == null) 
                            && (copied.User == null) 
                            && (copied.Filters.Count == 0))) {
                    return null;
                }
                // For example, with Role set and three children of which one simplifies to null,
                // the copy has Role and two filters.
                return copied;
            }
        }
    }
    
    /// <summary>
    /// Search filer on MMDC.Barcode</summary>
    [System.SerializableAttribute()]
    public class MDCObjectSearchFilterOnBarcode : TorroVan.Messages.MDCObjectSearchFilterBase {
        
            /// <summary>
            /// Optional</summary>
            public System.Collections.Generic.IList<TorroVan.Messages.MState> States = new System.Collections.Generic.List<TorroVan.Messages.MState>();

            /// <summary>
            /// Mandatory</summary>
            public bool ShowStates;

            /// <summary>
            /// Optional</summary>
            public TorroVan.Messages.MCode CreateUser;

            /// <summary>
            /// Mandatory</summary>
            public bool ShowCreateUser;

            /// <summary>
            /// Optional</summary>
            public System.Nullable<System.DateTime> MinCreationDate;

            /// <summary>
            /// Optional</summary>
            public System.Nullable<System.DateTime> MaxCreationDate;

            /// <summary>
            /// Mandatory</summary>
            public bool ShowCreationDate;

            /// <summary>
            /// States comes from its field initializer as an empty list, the three bools start
            /// false and both dates start null.
            /// </summary>
            public MDCObjectSearchFilterOnBarcode() {
                this.InitializeSpecificFields();
            }
            
            public MDCObjectSearchFilterOnBarcode(MDCObjectSearchFilterOnBarcode toCopy) : 
                    base(toCopy) {
                // A new list is built with the same MState references, so adding to or removing
                // from one list leaves the other alone, but the elements themselves are shared.
                this.States = new System.Collections.Generic.List<Messages.MState>(toCopy.States);
                this.ShowStates = toCopy.ShowStates;
                // CreateUser is cloned the same way as Role in the role/user filter: its runtime
                // type must accept the original in a constructor.
                this.CreateUser = (toCopy.CreateUser != null) ? (TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.CreateUser.GetType(), toCopy.CreateUser)) : null;
                this.ShowCreateUser = toCopy.ShowCreateUser;
                // Nullable DateTime is a value type, so assignment copies the value along with
                // whether it is set.
                this.MinCreationDate = toCopy.MinCreationDate;
                this.MaxCreationDate = toCopy.MaxCreationDate;
                this.ShowCreationDate = toCopy.ShowCreationDate;
            }
            
            public override void Initialize() {
                base.Initialize();
                this.InitializeSpecificFields();
            }
            
            private void InitializeSpecificFields() {
            }

            /// <summary>
            /// Read from xmlTextReader</summary>
            public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
                // Child fields are one level deeper than this element, and a self-closing element
                // returns at once.
                int initialDepth = (context.XmlTextReader.Depth + 1);
                if (context.XmlTextReader.IsEmptyElement) {
                    return;
                }
                while (true) {
                    context.XmlTextReader.Read();
                    // Elements directly under this one are dispatched, with the tag name pushed as
                    // context. The loop ends when depth drops to this element's own end tag.
                    if (((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))) {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!this.ReadFromXMLElem(context)) {
                            context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                    else {
                        if ((context.XmlTextReader.Depth < initialDepth)) {
                            break;
                        }
                    }
                }
            }
            
            protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
                if (base.ReadFromXMLElem(context)) {
                    return true;
                }
                // The switch runs only after the base declined the tag. A name not listed falls to
                // default, and ReadFromXML then turns that into a warning.
                switch (context.XmlTextReader.Name) {
                    case "states":
                        // The existing States list is passed in to be filled from the "states"
                        // wrapper, and its items are expected under the "state" tag.
                        ZalmeZa.Tools.ListTools<MState>.ReadListInElement(this.States, context, "state", typeof(TorroVan.Messages.MState));
                        return true;
                    case "showStates":
                        // The Show flags are read as mandatory bools, while the two dates below
                        // are read as optional values and may stay null.
                        this.ShowStates = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
                    case "createUser":
                        this.CreateUser = ((Messages.MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                        return true;
                    case "showCreateUser":
                        this.ShowCreateUser = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
                    case "minCreationDate":
                        this.MinCreationDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    case "maxCreationDate":
                        this.MaxCreationDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
                        return true;
                    case "showCreationDate":
                        this.ShowCreationDate = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
                    default:
                        return false;
                }
            }

            /// <summary>
            /// Write to xmlTextWriter</summary>
            public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
                if ((rootTagOverride != null)) {
                    context.XmlTextWriter.WriteStartElement(rootTagOverride);
                }
                else {
                    // Without an override, the element is named after this class.
                    context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnBarcode");
                }
                // As in the other filters, "sdstype" is written only when the runtime type differs
                // from a given defaultType.
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                }
                this.WriteToXMLElem(context);
                context.XmlTextWriter.WriteEndElement();
            }
            
            protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
                base.WriteToXMLElem(context);
                // The "states" wrapper is always written, and an empty list gives an empty
                // element. States must not be null here, since its Count is read without a check.
                context.XmlTextWriter.WriteStartElement("states");
                for (int i = 0; (i < this.States.Count); i = (i + 1)) {
                    // Each item is written under "state" with MState as the default type, so only
                    // a subclass of MState gets an "sdstype" attribute.
                    this.States[i].WriteToXML(context, "state", typeof(TorroVan.Messages.MState));
                }
                context.XmlTextWriter.WriteEndElement();
                // The Show flags are always written as mandatory bools, and the two dates go
                // through the optional-value writers.
                ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.ShowStates, context, "showStates");
                ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.CreateUser, context, "createUser", typeof(TorroVan.Messages.MCode));
                ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.ShowCreateUser, context, "showCreateUser");
                ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
                ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");
                ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.ShowCreationDate, context, "showCreationDate");
            }

            /// <summary>
            /// Write to jsonTextWriter</summary>
            public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType) {
                context.JsonTextWriter.WriteStartObject();
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }
            
            public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
                if ((rootTagOverride != null)) {
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                }
                else {
                    // Without an override, the property is named after this class.
                    context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnBarcode");
                }
                context.JsonTextWriter.WriteStartObject();
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }
            
            protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) {
                base.WriteToJSONElem(context);
                // States becomes a JSON array under "states", written even when the list is empty.
                context.JsonTextWriter.WritePropertyName("states");
                context.JsonTextWriter.WriteStartArray();
                for (int i = 0; (i < this.States.Count); i = (i + 1)) {
                    // The bare-object overload is used because array items carry no property
                    // names.
                    this.States[i].WriteToJSON(context, typeof(TorroVan.Messages.MState));
                }
                context.JsonTextWriter.WriteEndArray();
                ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.ShowStates, context, "showStates");
                ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.CreateUser, context, "createUser", typeof(TorroVan.Messages.MCode));
                ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.ShowCreateUser, context, "showCreateUser");
                ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
                ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");
                ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.ShowCreationDate, context, "showCreationDate");
            }

            /// <summary>
            /// Read from jsonReader</summary>
            public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
                // Properties are read until this object's EndObject, and unknown ones are skipped
                // along with their values.
                while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)) {
                    if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)) {
                        if (!this.ReadFromJSONElem(context)) {
                            context.JsonTextReader.Skip();
                        }
                    }
                    context.JsonTextReader.Read();
                }
            }
            
            protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
                if (base.ReadFromJSONElem(context)) {
                    return true;
                }
                string MY_ENUM_VALUE = context.JsonTextReader.Value.ToString();
                if ((MY_ENUM_VALUE == "states")) {
                    // The list reader is called while the reader is still on the "states" property
                    // name, unlike createUser below, which first steps onto its value.
                    ZalmeZa.Tools.ListTools<MState>.ReadListInJsonElement(this.States, context, "state", typeof(TorroVan.Messages.MState));
                    return true;
                }
                else {
                    if ((MY_ENUM_VALUE == "showStates")) {
                        // The bool and date readers are also called from the property name without
                        // a prior Read, so each reader keeps its own token positioning.
                        this.ShowStates = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                        return true;
                    }
                    else {
                        if ((MY_ENUM_VALUE == "createUser")) {
                            // Only the object-valued createUser is stepped onto its value before
                            // ReadCompatibleObject.
                            context.JsonTextReader.Read();
                            this.CreateUser = ((Messages.MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                            return true;
                        }
                        else {
                            if ((MY_ENUM_VALUE == "showCreateUser")) {
                                this.ShowCreateUser = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                                return true;
                            }
                            else {
                                if ((MY_ENUM_VALUE == "minCreationDate")) {
                                    this.MinCreationDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
                                    return true;
                                }
                                else {
                                    if ((MY_ENUM_VALUE == "maxCreationDate")) {
                                        this.MaxCreationDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
                                        return true;
                                    }
                                    else {
                                        if ((MY_ENUM_VALUE == "showCreationDate")) {
                                            this.ShowCreationDate = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                                            return true;
                                        }
                                        else {
                                            // False leads ReadFromJSON to skip this property's
                                            // value.
                                            return false;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        
        /// <summary>
        /// Useless group/empty then return null
        /// Useless child element are set to NULL (if possible)</summary>
        public override TorroVan.Messages.MDCObjectSearchFilterBase computeSimplifiedCopy() {
            // The Show flags take no part in this test. For example, a filter with only ShowStates
            // set and no states, user or dates simplifies to null.
            if ((((this.States.Count == 0) 
                        && (this.CreateUser == null)) 
                        && ((this.MinCreationDate.HasValue == false) 
                        && (this.MaxCreationDate.HasValue == false)))) {
                return null;
            }
            else {
                Messages.MDCObjectSearchFilterOnBarcode copied = new Messages.MDCObjectSearchFilterOnBarcode();
                // The copy shares the very same States list instance, so a change to that list
                // through either filter is seen by both.
                copied.States = this.States;
                copied.CreateUser = this.CreateUser;
                copied.MinCreationDate = this.MinCreationDate;
                copied.MaxCreationDate = this.MaxCreationDate;
                // Only the four criteria fields are set on the copy, and its Show flags keep the
                // default value false.
                return copied;
            }
        }
    }
    
    /// <summary>
    /// Search filer on the child of MMDC.Barcode</summary>
    [System.SerializableAttribute()]
    public class MDCObjectSearchFilterOnChild : TorroVan.Messages.MDCObjectSearchFilterBase {
        
            /// <summary>
            /// Optional</summary>
            public TorroVan.Messages.MCode Child;

            /// <summary>
            /// Child starts as null, because the class-specific initializer sets nothing.
            /// </summary>
            public MDCObjectSearchFilterOnChild() {
                this.InitializeSpecificFields();
            }
            
            public MDCObjectSearchFilterOnChild(MDCObjectSearchFilterOnChild toCopy) : 
                    base(toCopy) {
                // Child is cloned through its runtime type's constructor that takes the original,
                // and a null source stays null.
                this.Child = (toCopy.Child != null) ? (TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.Child.GetType(), toCopy.Child)) : null;
            }
            
            /// <summary>
            /// Resets the base state, then runs the empty class-specific step.
            /// </summary>
            public override void Initialize() {
                base.Initialize();
                this.InitializeSpecificFields();
            }
            
            private void InitializeSpecificFields() {
            }

            /// <summary>
            /// Read from xmlTextReader</summary>
            public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
                // Children are read one level below this element, and a self-closing element has
                // none.
                int initialDepth = (context.XmlTextReader.Depth + 1);
                if (context.XmlTextReader.IsEmptyElement) {
                    return;
                }
                while (true) {
                    context.XmlTextReader.Read();
                    // Only direct child elements are dispatched, with the tag name pushed as error
                    // context around each one.
                    if (((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))) {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!this.ReadFromXMLElem(context)) {
                            context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                    else {
                        // Reaching this element's end tag, where depth drops below the child
                        // level, ends the read.
                        if ((context.XmlTextReader.Depth < initialDepth)) {
                            break;
                        }
                    }
                }
            }
            
            protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
                // Base fields are matched first, and "child" is the only name this class adds.
                if (base.ReadFromXMLElem(context)) {
                    return true;
                }
                string MY_ENUM_VALUE = context.XmlTextReader.Name;
                if ((MY_ENUM_VALUE == "child")) {
                    this.Child = ((Messages.MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                    return true;
                }
                else {
                    // False makes ReadFromXML log an "Unknown tag read" warning for the tag.
                    return false;
                }
            }

            /// <summary>
            /// Write to xmlTextWriter</summary>
            public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
                if ((rootTagOverride != null)) {
                    context.XmlTextWriter.WriteStartElement(rootTagOverride);
                }
                else {
                    // Without an override, the element is named after this class.
                    context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnChild");
                }
                // "sdstype" records the concrete class when it differs from the type the parent
                // expects.
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                }
                this.WriteToXMLElem(context);
                context.XmlTextWriter.WriteEndElement();
            }
            
            protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
                base.WriteToXMLElem(context);
                // The tag name "child" must stay the same as the one matched in ReadFromXMLElem.
                ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Child, context, "child", typeof(TorroVan.Messages.MCode));
            }

            /// <summary>
            /// Write to jsonTextWriter</summary>
            public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType) {
                // This overload writes a bare object, as array items need.
                context.JsonTextWriter.WriteStartObject();
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }
            
            public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
                if ((rootTagOverride != null)) {
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                }
                else {
                    // Without an override, the property is named after this class.
                    context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnChild");
                }
                context.JsonTextWriter.WriteStartObject();
                if (((defaultType != null) 
                            && (defaultType.Equals(this.GetType()) == false))) {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }
            
            protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) {
                base.WriteToJSONElem(context);
                // The JSON property name "child" must match the name checked in ReadFromJSONElem.
                ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Child, context, "child", typeof(TorroVan.Messages.MCode));
            }

            /// <summary>
            /// Read from jsonReader</summary>
            public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
                // Properties are read until EndObject, and an unknown property is skipped along
                // with its whole value.
                while ((context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)) {
                    if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)) {
                        if (!this.ReadFromJSONElem(context)) {
                            context.JsonTextReader.Skip();
                        }
                    }
                    context.JsonTextReader.Read();
                }
            }
            
            protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
                if (base.ReadFromJSONElem(context)) {
                    return true;
                }
                // On a PropertyName token, Value holds the name, which is compared
                // case-sensitively.
                string MY_ENUM_VALUE = context.JsonTextReader.Value.ToString();
                if ((MY_ENUM_VALUE == "child")) {
                    // Steps from the "child" property name onto its object value before reading it
                    // as an MCode.
                    context.JsonTextReader.Read();
                    this.Child = ((Messages.MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode))));
                    return true;
                }
                else {
                    return false;
                }
            }
    }
}
