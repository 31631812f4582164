/*
 * Holds one content record in public fields and converts it to and from XML and JSON with
 * hand-written readers and writers. Each format has an outer method for the wrapper (start and end
 * of the element or object, plus the optional sdstype type name) and a protected virtual hook that
 * handles the fields, so a derived class can override the hook to add its own tags. The readers
 * take child elements or properties one at a time and dispatch on their name, so input order does
 * not matter, while the writers always emit fields in one fixed order. The copy constructor
 * rebuilds single-object fields through their runtime type's constructor and copies each list into
 * a new list.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using System.Linq;
using Newtonsoft.Json;
using System.Xml;
namespace TorroVan.Messages
{
    /// <summary>
    /// All state lives in public fields, and both serializers below read and write those fields
    /// directly rather than through properties.
    /// </summary>
    [Serializable]
    public class MLTAContent:IMessage
    {
        /// <summary>
        /// The list fields start as empty lists and must stay non-null. The writers iterate them
        /// without a check, and the readers hand the existing list object to ListTools instead of
        /// assigning a new one.
        /// </summary>
        public IList<MLTASEQ> Children = new List<MLTASEQ>();
        public MLTASEQ Seq;
        public MLTASEQ Parent;
        public IList<MLTASEQ> Replaced = new List<MLTASEQ>();
        public MLTAID Id;
        /// <summary>
        /// Revision and OrderIndex are nullable and go through the optional long and int helpers in
        /// both formats.
        /// </summary>
        public long? Revision;
        public int? OrderIndex;
        public MCode ObjectType;
        public IList<MLTALocalizedString> Labels = new List<MLTALocalizedString>();
        public string Decoration;
        public MLTAACLInstanceData AclInstanceData;
        public MCode State;
        public MCode CreationUser;
        /// <summary>
        /// CreateDate and LastUpdateDate are non-nullable and use the mandatory date helpers. If
        /// the input has no such tag, the field keeps default(DateTime), which is
        /// DateTime.MinValue.
        /// </summary>
        public System.DateTime CreateDate;
        public MCode LastUpdateUser;
        public System.DateTime LastUpdateDate;
        public MCode ReplaceUser;
        /// <summary>
        /// ReplaceDate and DeletionDate are nullable and use the optional date helpers, unlike the
        /// creation and update dates.
        /// </summary>
        public System.DateTime? ReplaceDate;
        public MLTASEQ Replacement;
        public MCode DeletionUser;
        public System.DateTime? DeletionDate;
        public MLTAIndexCard IndexCard;
        public IList<MLTAContentLink> Links = new List<MLTAContentLink>();
        public IList<MLTAContentVersion> Versions = new List<MLTAContentVersion>();
        public IList<MLTAContentNote> Notes = new List<MLTAContentNote>();
        public IList<MLTARendition> Renditions = new List<MLTARendition>();
        
        /// <summary>
        /// Builds a copy of toCopy: single-object fields are newly constructed, lists are new
        /// containers, and plain values are assigned. A null toCopy throws NullReferenceException
        /// at the first field access. InitializeSpecificFields is not run on this path.
        /// </summary>
        public MLTAContent(MLTAContent toCopy) : base()
        {
            // Activator.CreateInstance(runtimeType, source) looks for a constructor on the
            // source's own class that accepts the source. A derived MLTASEQ therefore stays the
            // derived type in the copy. The null test keeps a null field null instead of calling
            // GetType() on it.
            Seq = toCopy.Seq == null ? null : (MLTASEQ)Activator.CreateInstance(toCopy.Seq.GetType(), toCopy.Seq);
            Parent = toCopy.Parent == null ? null : (MLTASEQ)Activator.CreateInstance(toCopy.Parent.GetType(), toCopy.Parent);
            // new List<T>(source) copies only element references. Adding or removing items in the
            // copy leaves toCopy untouched, but both objects share the same MLTASEQ, label, link,
            // version, note and rendition instances.
            Children = new List<MLTASEQ>(toCopy.Children);
            Replaced = new List<MLTASEQ>(toCopy.Replaced);
            Id = toCopy.Id == null ? null : (MLTAID)Activator.CreateInstance(toCopy.Id.GetType(), toCopy.Id);
            // Nullable numbers, strings and DateTime values are assigned directly. The first and
            // last are value types and strings are immutable, so no extra copy is needed.
            Revision = toCopy.Revision;
            OrderIndex = toCopy.OrderIndex;
            ObjectType = toCopy.ObjectType == null ? null : (MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType);
            Labels = new List<MLTALocalizedString>(toCopy.Labels);
            Decoration = toCopy.Decoration;
            AclInstanceData = toCopy.AclInstanceData == null ? null : (MLTAACLInstanceData)Activator.CreateInstance(toCopy.AclInstanceData.GetType(), toCopy.AclInstanceData);
            State = toCopy.State == null ? null : (MCode)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State);
            CreationUser = toCopy.CreationUser == null ? null : (MCode)Activator.CreateInstance(toCopy.CreationUser.GetType(), toCopy.CreationUser);
            CreateDate = toCopy.CreateDate;
            LastUpdateUser = toCopy.LastUpdateUser == null ? null : (MCode)Activator.CreateInstance(toCopy.LastUpdateUser.GetType(), toCopy.LastUpdateUser);
            LastUpdateDate = toCopy.LastUpdateDate;
            ReplaceUser = toCopy.ReplaceUser == null ? null : (MCode)Activator.CreateInstance(toCopy.ReplaceUser.GetType(), toCopy.ReplaceUser);
            ReplaceDate = toCopy.ReplaceDate;
            Replacement = toCopy.Replacement == null ? null : (MLTASEQ)Activator.CreateInstance(toCopy.Replacement.GetType(), toCopy.Replacement);
            DeletionUser = toCopy.DeletionUser == null ? null : (MCode)Activator.CreateInstance(toCopy.DeletionUser.GetType(), toCopy.DeletionUser);
            DeletionDate = toCopy.DeletionDate;
            IndexCard = toCopy.IndexCard == null ? null : (MLTAIndexCard)Activator.CreateInstance(toCopy.IndexCard.GetType(), toCopy.IndexCard);
            Links = new List<MLTAContentLink>(toCopy.Links);
            Versions = new List<MLTAContentVersion>(toCopy.Versions);
            Notes = new List<MLTAContentNote>(toCopy.Notes);
            Renditions = new List<MLTARendition>(toCopy.Renditions);
        }
        
        /// <summary>
        /// The list fields already come from their initializers. The single-object fields stay null
        /// until a reader or caller sets them.
        /// </summary>
        public MLTAContent() : base()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Runs the same field setup as the default constructor. Because InitializeSpecificFields
        /// has an empty body, neither call changes any field at present.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }
        /// <summary>
        /// Reads the element the reader currently sits on. Each direct child element is routed to
        /// ReadFromXMLElem, and the method returns once the reader leaves this element. Nodes
        /// nested deeper than the direct children are passed over by this loop unless a helper
        /// consumes them, so the content of an unknown tag is skipped too.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // parentDepth is the depth of the direct children. For example, if this element is at
            // depth 2, its child tags are at depth 3 and anything inside them is at 4 or more.
            int parentDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so reading on would walk into
            // the following sibling. The reader is left on the element itself.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            do
            {
                // Every pass advances one node. The loop ends when the depth falls below
                // parentDepth, which happens at this element's end tag. At end of input the depth
                // drops to 0, which is below any parentDepth of 1 or more, so the loop also ends
                // there.
                context.XmlTextReader.Read();
                // Only element nodes at exactly the child depth are dispatched. Text, whitespace,
                // end tags at that depth and anything deeper fall through to the next Read.
                if (context.XmlTextReader.Depth == parentDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed as error context so that entries added while reading
                    // this child, including the unknown-tag warning, carry its name. The matching
                    // PopContext keeps the stack balanced for the next sibling.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < parentDepth)
                    break;
            }
            while (true);
        }
        /// <summary>
        /// Maps one child tag to its field and returns true when the tag is known. A derived class
        /// can override this, test its own names first, and fall back to the base for the rest.
        /// Object fields go through XMLTools.ReadCompatibleObject with the declared base type.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "seq":
                    Seq  = (MLTASEQ)XMLTools.ReadCompatibleObject(context, typeof(MLTASEQ));
                    return true;
                case "parent":
                    Parent  = (MLTASEQ)XMLTools.ReadCompatibleObject(context, typeof(MLTASEQ));
                    return true;
                case "children":
                    // Children and Replaced are filled in place through ListTools, with "child" as
                    // the item tag in both. This matches the tag that WriteToXMLElem gives every
                    // item of both lists.
                    ListTools < MLTASEQ > .ReadListInElement(Children, context, "child", typeof(MLTASEQ));
                    return true;
                case "replaced":
                    ListTools < MLTASEQ > .ReadListInElement(Replaced, context, "child", typeof(MLTASEQ));
                    return true;
                case "id":
                    Id  = (MLTAID)XMLTools.ReadCompatibleObject(context, typeof(MLTAID));
                    return true;
                case "revision":
                    // Revision, OrderIndex and Decoration use the optional readers and are stored
                    // in nullable or reference fields.
                    Revision  = XMLTools.ReadOptionalLongInElement(context);
                    return true;
                case "orderIndex":
                    OrderIndex  = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                case "objectType":
                    ObjectType  = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "labels":
                    ListTools < MLTALocalizedString > .ReadListInElement(Labels, context, "label", typeof(MLTALocalizedString));
                    return true;
                case "decoration":
                    Decoration  = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "aclInstanceData":
                    AclInstanceData  = (MLTAACLInstanceData)XMLTools.ReadCompatibleObject(context, typeof(MLTAACLInstanceData));
                    return true;
                case "state":
                    State  = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "creationUser":
                    CreationUser  = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "createDate":
                    // The mandatory reader is used here, in contrast to the optional reader for
                    // replaceDate and deletionDate.
                    CreateDate  = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "lastUpdateUser":
                    LastUpdateUser  = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "lastUpdateDate":
                    LastUpdateDate  = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "replaceUser":
                    ReplaceUser  = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "replaceDate":
                    ReplaceDate  = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "replacement":
                    Replacement  = (MLTASEQ)XMLTools.ReadCompatibleObject(context, typeof(MLTASEQ));
                    return true;
                case "deletionUser":
                    DeletionUser  = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "deletionDate":
                    DeletionDate  = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "indexCard":
                    IndexCard  = (MLTAIndexCard)XMLTools.ReadCompatibleObject(context, typeof(MLTAIndexCard));
                    return true;
                case "links":
                    ListTools < MLTAContentLink > .ReadListInElement(Links, context, "link", typeof(MLTAContentLink));
                    return true;
                case "versions":
                    ListTools < MLTAContentVersion > .ReadListInElement(Versions, context, "version", typeof(MLTAContentVersion));
                    return true;
                case "notes":
                    ListTools < MLTAContentNote > .ReadListInElement(Notes, context, "note", typeof(MLTAContentNote));
                    return true;
                case "renditions":
                    ListTools < MLTARendition > .ReadListInElement(Renditions, context, "rendition", typeof(MLTARendition));
                    return true;
                // Returning false makes ReadFromXML log an "Unknown tag read" warning. The loop
                // then passes over the tag's contents instead of failing.
                default:
                    return false;
            }
        }
        
        /// <summary>
        /// Writes this object as one element named rootTagOverride, or "MLTAContent" when no
        /// override is given. The fields go inside through WriteToXMLElem. Parents call it with a
        /// tag override for each list item.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MLTAContent"); 
            // sdstype is written only when the caller names an expected type that differs from the
            // runtime class. For example, a subclass written where defaultType is MLTAContent gets
            // sdstype set to the subclass name. With a null defaultType, or an exact match, no
            // attribute is written.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem( context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes every field in a fixed order. Single objects go through
        /// XMLTools.WriteMessageInElement with their declared type, and each list gets a wrapper
        /// element. Reading does not depend on this order, because ReadFromXMLElem dispatches by
        /// name.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(Seq, context, "seq", typeof(MLTASEQ));
            XMLTools.WriteMessageInElement(Parent, context, "parent", typeof(MLTASEQ));
            // List wrappers are written even when the list is empty, so output always contains
            // children, replaced, labels, links, versions, notes and renditions.
            context.XmlTextWriter.WriteStartElement("children");

            foreach (var item in Children)
            {
                // Each item is written under the "child" tag with MLTASEQ as the expected type. An
                // item whose class derives from MLTASEQ therefore carries an sdstype attribute.
                item.WriteToXML(context, "child", typeof(MLTASEQ));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("replaced");

            foreach (var item in Replaced)
            {
                item.WriteToXML(context, "child", typeof(MLTASEQ));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMessageInElement(Id, context, "id", typeof(MLTAID));
            XMLTools.WriteOptionalLongInElement(Revision, context, "revision");
            XMLTools.WriteOptionalIntInElement(OrderIndex, context, "orderIndex");
            XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
            context.XmlTextWriter.WriteStartElement("labels");

            foreach (var item in Labels)
            {
                item.WriteToXML(context, "label", typeof(MLTALocalizedString));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalStringInElement(Decoration, context, "decoration");
            XMLTools.WriteMessageInElement(AclInstanceData, context, "aclInstanceData", typeof(MLTAACLInstanceData));
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MCode));
            XMLTools.WriteMessageInElement(CreationUser, context, "creationUser", typeof(MCode));
            // Both date fields are always written through the mandatory writers. An instance whose
            // date was never set emits DateTime.MinValue.
            XMLTools.WriteMandatoryDateTimeInElement(CreateDate, context, "createDate");
            XMLTools.WriteMessageInElement(LastUpdateUser, context, "lastUpdateUser", typeof(MCode));
            XMLTools.WriteMandatoryDateTimeInElement(LastUpdateDate, context, "lastUpdateDate");
            XMLTools.WriteMessageInElement(ReplaceUser, context, "replaceUser", typeof(MCode));
            XMLTools.WriteOptionalDateTimeInElement(ReplaceDate, context, "replaceDate");
            XMLTools.WriteMessageInElement(Replacement, context, "replacement", typeof(MLTASEQ));
            XMLTools.WriteMessageInElement(DeletionUser, context, "deletionUser", typeof(MCode));
            XMLTools.WriteOptionalDateTimeInElement(DeletionDate, context, "deletionDate");
            XMLTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MLTAIndexCard));
            context.XmlTextWriter.WriteStartElement("links");

            foreach (var item in Links)
            {
                item.WriteToXML(context, "link", typeof(MLTAContentLink));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("versions");

            foreach (var item in Versions)
            {
                item.WriteToXML(context, "version", typeof(MLTAContentVersion));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("notes");

            foreach (var item in Notes)
            {
                item.WriteToXML(context, "note", typeof(MLTAContentNote));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("renditions");

            foreach (var item in Renditions)
            {
                item.WriteToXML(context, "rendition", typeof(MLTARendition));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// This overload writes a bare object with no property name, as needed for an array
        /// element. It is the form the list loops in WriteToJSONElem call for each item.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            // As in XML, sdstype is emitted as the first property only when defaultType is given
            // and differs from the runtime class.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        /// <summary>
        /// This overload writes a property name, rootTagOverride or "MLTAContent", followed by the
        /// object. It fits only where the JSON writer expects a property inside an enclosing
        /// object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MLTAContent");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem( context);
            context.JsonTextWriter.WriteEndObject();
        }
        /// <summary>
        /// Mirrors WriteToXMLElem with the same field order and names, but lists become JSON
        /// arrays. Array items have no names, so the "child", "label" and similar item tags that
        /// XML uses do not appear in the output.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(Seq, context, "seq", typeof(MLTASEQ));
            JSONTools.WriteMessageInElement(Parent, context, "parent", typeof(MLTASEQ));
            context.JsonTextWriter.WritePropertyName("children");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Children)
            {
                // Items go through the unnamed WriteToJSON overload, because an array element
                // cannot take a property name.
                item.WriteToJSON(context, typeof(MLTASEQ));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("replaced");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Replaced)
            {
                item.WriteToJSON(context, typeof(MLTASEQ));
            }
            context.JsonTextWriter.WriteEndArray();
            // Single objects use JSONTools.WriteMessageInElement with their declared type,
            // matching JSONTools.ReadCompatibleObject with the same type in ReadFromJSONElem.
            JSONTools.WriteMessageInElement(Id, context, "id", typeof(MLTAID));
            JSONTools.WriteOptionalLongInElement(Revision, context, "revision");
            JSONTools.WriteOptionalIntInElement(OrderIndex, context, "orderIndex");
            JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("labels");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Labels)
            {
                item.WriteToJSON(context, typeof(MLTALocalizedString));
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalStringInElement(Decoration, context, "decoration");
            JSONTools.WriteMessageInElement(AclInstanceData, context, "aclInstanceData", typeof(MLTAACLInstanceData));
            JSONTools.WriteMessageInElement(State, context, "state", typeof(MCode));
            JSONTools.WriteMessageInElement(CreationUser, context, "creationUser", typeof(MCode));
            JSONTools.WriteMandatoryDateTimeInElement(CreateDate, context, "createDate");
            JSONTools.WriteMessageInElement(LastUpdateUser, context, "lastUpdateUser", typeof(MCode));
            JSONTools.WriteMandatoryDateTimeInElement(LastUpdateDate, context, "lastUpdateDate");
            JSONTools.WriteMessageInElement(ReplaceUser, context, "replaceUser", typeof(MCode));
            JSONTools.WriteOptionalDateTimeInElement(ReplaceDate, context, "replaceDate");
            JSONTools.WriteMessageInElement(Replacement, context, "replacement", typeof(MLTASEQ));
            JSONTools.WriteMessageInElement(DeletionUser, context, "deletionUser", typeof(MCode));
            JSONTools.WriteOptionalDateTimeInElement(DeletionDate, context, "deletionDate");
            JSONTools.WriteMessageInElement(IndexCard, context, "indexCard", typeof(MLTAIndexCard));
            context.JsonTextWriter.WritePropertyName("links");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Links)
            {
                item.WriteToJSON(context, typeof(MLTAContentLink));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("versions");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Versions)
            {
                item.WriteToJSON(context, typeof(MLTAContentVersion));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("notes");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Notes)
            {
                item.WriteToJSON(context, typeof(MLTAContentNote));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("renditions");

            context.JsonTextWriter.WriteStartArray();
            foreach (var item in Renditions)
            {
                item.WriteToJSON(context, typeof(MLTARendition));
            }
            context.JsonTextWriter.WriteEndArray();
        }
        /// <summary>
        /// Reads properties until the reader stands on an EndObject token. If the reader starts on
        /// the object's StartObject, the first pass does nothing but advance. Every branch must
        /// leave the reader on the last token of the value it consumed. Otherwise the trailing Read
        /// skips a property, or a nested EndObject ends this loop early.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // For an unknown name, JsonReader.Skip moves past the property's value,
                    // including any nested object or array. The trailing Read then lands on the
                    // next property or on this object's EndObject.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                // This advance runs for every token, both after a handled property and after a
                // skipped one.
                context.JsonTextReader.Read();
            }
        }
        /// <summary>
        /// Maps one JSON property name to its field and returns true when it is known. Object
        /// fields first call Read to step from the PropertyName onto the value's StartObject before
        /// ReadCompatibleObject. Scalar, date and list helpers are called while the reader still
        /// sits on the PropertyName and do their own advancing.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // While positioned on a PropertyName token, JsonReader.Value holds the property name.
            // This method is only reached from ReadFromJSON after that token type has been
            // checked.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "seq":
                    // This explicit Read moves from "seq" onto the value. For
                    // {"seq":{...},"revision":3}, the reader goes from PropertyName seq to
                    // StartObject, ReadCompatibleObject consumes the inner object, and
                    // ReadFromJSON's trailing Read reaches PropertyName revision.
                    context.JsonTextReader.Read();
                    Seq  = (MLTASEQ)JSONTools.ReadCompatibleObject(context, typeof(MLTASEQ));
                    return true;
                case "parent":
                    context.JsonTextReader.Read();
                    Parent  = (MLTASEQ)JSONTools.ReadCompatibleObject(context, typeof(MLTASEQ));
                    return true;
                case "children":
                    // The list is filled in place through ListTools, which is called while still
                    // on the "children" PropertyName. "child" is passed as the item name, as in
                    // the XML reader.
                    ListTools < MLTASEQ > .ReadListInJsonElement(Children, context, "child", typeof(MLTASEQ));
                    return true;
                case "replaced":
                    ListTools < MLTASEQ > .ReadListInJsonElement(Replaced, context, "child", typeof(MLTASEQ));
                    return true;
                case "id":
                    context.JsonTextReader.Read();
                    Id  = (MLTAID)JSONTools.ReadCompatibleObject(context, typeof(MLTAID));
                    return true;
                case "revision":
                    // No Read precedes the optional and mandatory value helpers. They are called
                    // on the PropertyName token and must take the scalar value themselves.
                    Revision  = JSONTools.ReadOptionalLongInElement(context);
                    return true;
                case "orderIndex":
                    OrderIndex  = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                case "objectType":
                    context.JsonTextReader.Read();
                    ObjectType  = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "labels":
                    ListTools < MLTALocalizedString > .ReadListInJsonElement(Labels, context, "label", typeof(MLTALocalizedString));
                    return true;
                case "decoration":
                    Decoration  = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "aclInstanceData":
                    context.JsonTextReader.Read();
                    AclInstanceData  = (MLTAACLInstanceData)JSONTools.ReadCompatibleObject(context, typeof(MLTAACLInstanceData));
                    return true;
                case "state":
                    context.JsonTextReader.Read();
                    State  = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "creationUser":
                    context.JsonTextReader.Read();
                    CreationUser  = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "createDate":
                    CreateDate  = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "lastUpdateUser":
                    context.JsonTextReader.Read();
                    LastUpdateUser  = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "lastUpdateDate":
                    LastUpdateDate  = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "replaceUser":
                    context.JsonTextReader.Read();
                    ReplaceUser  = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "replaceDate":
                    ReplaceDate  = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "replacement":
                    context.JsonTextReader.Read();
                    Replacement  = (MLTASEQ)JSONTools.ReadCompatibleObject(context, typeof(MLTASEQ));
                    return true;
                case "deletionUser":
                    context.JsonTextReader.Read();
                    DeletionUser  = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "deletionDate":
                    DeletionDate  = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "indexCard":
                    context.JsonTextReader.Read();
                    IndexCard  = (MLTAIndexCard)JSONTools.ReadCompatibleObject(context, typeof(MLTAIndexCard));
                    return true;
                case "links":
                    ListTools < MLTAContentLink > .ReadListInJsonElement(Links, context, "link", typeof(MLTAContentLink));
                    return true;
                case "versions":
                    ListTools < MLTAContentVersion > .ReadListInJsonElement(Versions, context, "version", typeof(MLTAContentVersion));
                    return true;
                case "notes":
                    ListTools < MLTAContentNote > .ReadListInJsonElement(Notes, context, "note", typeof(MLTAContentNote));
                    return true;
                case "renditions":
                    ListTools < MLTARendition > .ReadListInJsonElement(Renditions, context, "rendition", typeof(MLTARendition));
                    return true;
                // Returning false makes ReadFromJSON skip the value silently. Unlike the XML path,
                // no warning is added to the error bag.
                default:
                    return false;
            }
        }
    }
}
