/*
 * Holds the filters for a notification search (a single code object or a list of them, a user, a
 * group and two optional only-flags) on top of the inherited search criteria, and moves them to
 * and from XML and JSON. Each reader walks the children of its element or object and passes every
 * name to a dispatcher that lets the base class claim it first. Each writer emits the base fields
 * and then these. The copy constructor clones the single codes by their runtime type but fills a
 * new list with the same items.
 */
namespace TorroVan.Messages {
    using TorroVan.LowLevel;
    using Newtonsoft.Json;
    using System;
    using System.Xml;
    
    
    [System.SerializableAttribute()]
    public class MNotificationSearchCriteria : MSearchCriteria {
        
        public const string SORTING_SORTCOLUMN_USER = "USER";
        
        public const string SORTING_SORTCOLUMN_GROUP = "GROUP";
        
        /// <summary>
        /// Starts as an empty list, so the writers can enumerate it without a null check; the list
        /// readers are handed this instance.
        /// </summary>
        public System.Collections.Generic.IList<MCode> Objects = new System.Collections.Generic.List<MCode>();
        
        public MCode Object;
        
        public MCode User;
        
        public MCode Group;
        
        public Nullable<bool> UserOnly;
        
        public Nullable<bool> GroupOnly;
        
        public string[] ALL_SORTING_SORTCOLUMN = new string[] {
                SORTING_SORTCOLUMN_USER,
                SORTING_SORTCOLUMN_GROUP};

        public MNotificationSearchCriteria() : 
                base() {
            this.InitializeSpecificFields();
        }

        public MNotificationSearchCriteria(MNotificationSearchCriteria toCopy) : 
                base(toCopy) {
            // Each single code is cloned by reflection through a public constructor of its runtime
            // type that takes the source object, so a subclass of MCode stays that subclass in the
            // copy; if the type has no such constructor, CreateInstance throws
            // MissingMethodException.
            this.Object = ((toCopy.Object == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.Object.GetType(), new object[] {
                            toCopy.Object}))));
            // The list is new, so adding to or removing from one copy does not change the other,
            // but its MCode items are the same instances as in the source.
            this.Objects = new System.Collections.Generic.List<MCode>(toCopy.Objects);
            this.User = ((toCopy.User == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.User.GetType(), new object[] {
                            toCopy.User}))));
            this.Group = ((toCopy.Group == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.Group.GetType(), new object[] {
                            toCopy.Group}))));
            this.UserOnly = toCopy.UserOnly;
            this.GroupOnly = toCopy.GroupOnly;
        }

        public override void Initialize() {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        public override void ReadFromXML(DeserializationContext context) {
            // Children of the current element sit one level deeper: a root element at depth 2
            // gives rootDepth 3, so its field elements are dispatched at depth 3 and its end tag,
            // back at depth 2, ends the loop.
            int rootDepth = (context.XmlTextReader.Depth + 1);
            // A self-closing element has no end tag; without this return the first Read would land
            // on the node after it, and the loop would stop only after consuming that node.
            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }
            for (
            ; (true); 
            ) {
                context.XmlTextReader.Read();
                // Only direct children are dispatched; nested nodes a field reader leaves unread,
                // and text at child depth, are passed over.
                if ((context.XmlTextReader.Depth == rootDepth)) {
                    if ((context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                        // Pushing the tag name ties any warning logged while reading this field to
                        // it; the pop keeps the context stack balanced for the next sibling.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        bool handled = this.ReadFromXMLElem(context);
                        if ((handled == false)) {
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                }
                else {
                    if ((context.XmlTextReader.Depth < rootDepth)) {
                        break;
                    }
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context) {
            // Inherited tags are tried first, so a tag name the base class reads never reaches the
            // cases below.
            if (base.ReadFromXMLElem(context)) {
                return true;
            }
            string name_0;
            name_0 = context.XmlTextReader.Name;
            if ((name_0 != null)) {
                if ((name_0 == "object")) {
                    this.Object = ((MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                }
                if ((name_0 == "objects")) {
                    // Entries are read with the item tag "object", the same tag WriteToXMLElem
                    // gives each entry.
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(this.Objects, context, "object", typeof(MCode));
                    return true;
                }
                if ((name_0 == "user")) {
                    this.User = ((MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                }
                if ((name_0 == "group")) {
                    this.Group = ((MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                }
                if ((name_0 == "userOnly")) {
                    this.UserOnly = ZalmeZa.Tools.XMLTools.ReadOptionalBoolInElement(context);
                    return true;
                }
                if ((name_0 == "groupOnly")) {
                    this.GroupOnly = ZalmeZa.Tools.XMLTools.ReadOptionalBoolInElement(context);
                    return true;
                }
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if ((rootTagOverride != null)) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MNotificationSearchCriteria");
            }
            // sdstype is written only when a default type was given and differs from the runtime
            // type, e.g. writing this object with defaultType MSearchCriteria adds
            // sdstype="MNotificationSearchCriteria"; it must precede WriteToXMLElem because an
            // XmlWriter cannot add attributes once child content is written.
            if (((defaultType != null) 
                        && (defaultType.Equals(this.GetType()) == false))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context) {
            base.WriteToXMLElem(context);
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
            // The wrapper is written even for an empty list, giving an empty element; every entry
            // must be non-null since WriteToXML is called on it directly.
            context.XmlTextWriter.WriteStartElement("objects");
            foreach (MCode objectsLoopVariable in this.Objects) {
                objectsLoopVariable.WriteToXML(context, "object", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.User, context, "user", typeof(MCode));
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Group, context, "group", typeof(MCode));
            ZalmeZa.Tools.XMLTools.WriteOptionalBoolInElement(this.UserOnly, context, "userOnly");
            ZalmeZa.Tools.XMLTools.WriteOptionalBoolInElement(this.GroupOnly, context, "groupOnly");
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType) {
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
        /// This overload writes a property name first, so it needs an enclosing JSON object to be
        /// open.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if ((rootTagOverride != null)) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MNotificationSearchCriteria");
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

        protected override void WriteToJSONElem(SerializationContext context) {
            base.WriteToJSONElem(context);
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("objects");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode objectsLoopVariable in this.Objects) {
                objectsLoopVariable.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.User, context, "user", typeof(MCode));
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Group, context, "group", typeof(MCode));
            ZalmeZa.Tools.JSONTools.WriteOptionalBoolInElement(this.UserOnly, context, "userOnly");
            ZalmeZa.Tools.JSONTools.WriteOptionalBoolInElement(this.GroupOnly, context, "groupOnly");
        }

        public override void ReadFromJSON(DeserializationContext context) {
            // Ends with the reader on an EndObject token, so field readers must consume any nested
            // object fully; an inner EndObject left for this loop would end it early and leave the
            // remaining properties unread.
            while ((context.JsonTextReader.TokenType != JsonToken.EndObject)) {
                if ((context.JsonTextReader.TokenType == JsonToken.PropertyName)) {
                    bool handled = this.ReadFromJSONElem(context);
                    if ((handled == false)) {
                        // Skip on a property name moves past that property's entire value, so an
                        // unknown nested object or array is not mistaken for fields.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context) {
            if (base.ReadFromJSONElem(context)) {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString()) {
                case "object":
                    // The single-code fields move onto the value before calling the helper, while
                    // the list and bool helpers below are given the reader still on the property
                    // name.
                    context.JsonTextReader.Read();
                    this.Object = ((MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "objects":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(this.Objects, context, "object", typeof(MCode));
                    return true;
                case "user":
                    context.JsonTextReader.Read();
                    this.User = ((MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "group":
                    context.JsonTextReader.Read();
                    this.Group = ((MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "userOnly":
                    this.UserOnly = ZalmeZa.Tools.JSONTools.ReadOptionalBoolInElement(context);
                    return true;
                case "groupOnly":
                    this.GroupOnly = ZalmeZa.Tools.JSONTools.ReadOptionalBoolInElement(context);
                    return true;
                default:
                    return false;
            }
        }
    }
}
