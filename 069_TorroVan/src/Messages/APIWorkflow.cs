/*
 * Defines four serializable workflow message types, each adding a few fields to an inherited
 * message and reading and writing them as XML and JSON. In every class the public entry points
 * deal with the enclosing element or object, the sdstype type marker and the loop over children.
 * The protected Elem overrides deal with individual fields and call the base override first, so
 * inherited fields come before the class's own. Copy constructors chain to the base copy
 * constructor, and Initialize resets the base before the class's own, currently empty, field
 * setup.
 */
#pragma warning disable 0108, 0162

using System;
using TorroVan.LowLevel;
using System.Xml;
using ZalmeZa.Tools;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// Generated class, please do not modify by hand!
    /// </summary>
    [Serializable]
    public class MWFNodeUIDispatch : MWFNodeUI
    {
        /// <summary>
        /// Declared as MCode but may hold a subclass: the copy constructor clones it by its runtime
        /// type, and the readers ask only for something compatible with MCode.
        /// </summary>
        public TorroVan.Messages.MCode LinkCategory;
        public string LinkDirection;
        public TorroVan.Messages.MCode WorkflowCode;
        /// <summary>
        /// Starts as an empty list so the readers can fill it in place and the writers can iterate
        /// it without a null check; items must be non-null because both writers call a method on
        /// each one.
        /// </summary>
        public IList<TorroVan.Messages.MCode> UserGroupFilter = new List<TorroVan.Messages.MCode>();
    
        public MWFNodeUIDispatch()
        {
            // InitializeSpecificFields is empty, so a new instance holds only its field
            // initializers: null codes and direction and an empty filter list.
            InitializeSpecificFields();
        }
    
        /// <summary>
        /// Chains to the MWFNodeUI copy constructor first, so inherited fields are copied before
        /// the ones below.
        /// </summary>
        public MWFNodeUIDispatch(TorroVan.Messages.MWFNodeUIDispatch toCopy) : base(toCopy)
        {
            // Clones through the runtime type, so a subclass of MCode stays that subclass;
            // Activator.CreateInstance needs a public constructor on that type that accepts the
            // MCode as its single argument, otherwise it throws. A null source stays null.
            LinkCategory = toCopy.LinkCategory != null ? (TorroVan.Messages.MCode)Activator.CreateInstance(toCopy.LinkCategory.GetType(), new object[] { toCopy.LinkCategory }) : null;
            LinkDirection = toCopy.LinkDirection;
            WorkflowCode = toCopy.WorkflowCode != null ? (TorroVan.Messages.MCode)Activator.CreateInstance(toCopy.WorkflowCode.GetType(), new object[] { toCopy.WorkflowCode }) : null;
            // Copies the list but not its items, so both objects share the same MCode instances,
            // unlike the two single codes above, which are cloned.
            UserGroupFilter = new List<TorroVan.Messages.MCode>(toCopy.UserGroupFilter);
        }
    
        /// <summary>
        /// Resets inherited state before this class's own fields; the specific step is empty, so
        /// only the base does work for now.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
    
        /// <summary>
        /// Called from the parameterless constructor and Initialize but not from the copy
        /// constructor, which is harmless while it stays empty.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields sit one level below the current element. For example, an element at depth 2
            // has its fields at depth 3, and its own end tag, back at depth 2, is what ends the
            // loop.
            int myDepth=context.XmlTextReader.Depth+1;
            // A self-closing element has no children and no end tag, so reading on would walk into
            // the elements that follow it.
            if (context.XmlTextReader.IsEmptyElement) return;
    
            for(;;)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched. Text, whitespace, end tags and
                // anything deeper, such as the contents of an unknown tag, pass by untouched until
                // a node shallower than myDepth, this element's end tag, breaks the loop and
                // leaves the reader on it.
                if (context.XmlTextReader.Depth==myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name labels any warning raised while this field is read with
                    // the field's path; the pop below must pair with it even when the tag is
                    // unknown.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                    break;
            }
        }
        /// <summary>
        /// Returns true when the current element was consumed. The base class gets the first
        /// chance, so a tag name known to both is read by the base. The switch is case-sensitive
        /// and matches the camelCase names WriteToXMLElem emits.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "linkCategory":
                    // MCode is passed as the expected type, the counterpart of the sdstype
                    // attribute that the writers add when an item's runtime type differs.
                    LinkCategory = (TorroVan.Messages.MCode)XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));

                    return true;
                case "linkDirection":
                    LinkDirection = XMLTools.ReadMandatoryStringInElement(context);

                    return true;
                case "workflowCode":
                    WorkflowCode = (TorroVan.Messages.MCode)XMLTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));

                    return true;
                case "userGroupFilter":
                    // Fills the existing UserGroupFilter list from child elements named userGroup,
                    // the same item tag WriteToXMLElem uses inside userGroupFilter.
                    ListTools<TorroVan.Messages.MCode>.ReadListInElement(UserGroupFilter, context, "userGroup", typeof(TorroVan.Messages.MCode));

                    return true;
            }
            return false;
        }

        /// <summary>
        /// Without an override the element takes the class name. For example, writing this object
        /// with defaultType MWFNodeUI gives &lt;MWFNodeUIDispatch sdstype="MWFNodeUIDispatch"&gt;.
        /// With defaultType null, or equal to the runtime type, no attribute is written.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFNodeUIDispatch");
    
            // The attribute has to be written straight after the start tag, before WriteToXMLElem
            // emits any child element, because XmlWriter accepts attributes only there.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
    
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields go first, so in the XML the inherited elements come before linkCategory
            // and the rest.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(LinkCategory, context, "linkCategory", typeof(TorroVan.Messages.MCode));
            XMLTools.WriteMandatoryStringInElement(LinkDirection, context, "linkDirection");
            XMLTools.WriteMessageInElement(WorkflowCode, context, "workflowCode", typeof(TorroVan.Messages.MCode));
            // The userGroupFilter wrapper is written even for an empty list, giving an empty
            // element. Each item passes MCode as its default type, so subclass items get their own
            // sdstype attribute.
            context.XmlTextWriter.WriteStartElement("userGroupFilter");
            foreach(var item in UserGroupFilter)
                item.WriteToXML(context, "userGroup", typeof(TorroVan.Messages.MCode));
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, for places where a property name is already written or the
        /// writer is inside an array, as in the list loops. sdstype is written first so it comes
        /// before all field properties.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        /// <summary>
        /// Writes a property name and then its object, so the writer must already be inside an
        /// enclosing JSON object; the name falls back to the class name.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
               context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFNodeUIDispatch");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(LinkCategory, context, "linkCategory", typeof(TorroVan.Messages.MCode));
            JSONTools.WriteMandatoryStringInElement(LinkDirection, context, "linkDirection");
            JSONTools.WriteMessageInElement(WorkflowCode, context, "workflowCode", typeof(TorroVan.Messages.MCode));
            // Emitted as an array even when the list is empty; each item becomes an unnamed object
            // with MCode as its default type.
            context.JsonTextWriter.WritePropertyName("userGroupFilter");
            context.JsonTextWriter.WriteStartArray();
            foreach(var item in UserGroupFilter)
                item.WriteToJSON(context, typeof(TorroVan.Messages.MCode));
            context.JsonTextWriter.WriteEndArray();
        }

        /// <summary>
        /// Walks the current object's properties until its EndObject token and leaves the reader on
        /// that token. Every field handler must consume its whole value, nested objects included,
        /// or an inner EndObject would end this loop early. Unknown properties are skipped together
        /// with their values by JsonReader.Skip, with no ErrorBag entry, unlike the XML reader.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
    
            }
        }
        /// <summary>
        /// ReadFromJSON dispatches only on PropertyName tokens, so Value holds the property name
        /// here. The base is asked first, and the match is case-sensitive.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "linkCategory":
                    // Moves off the property name onto its value before reading the object; the
                    // linkDirection case calls its helper without such a Read.
                    context.JsonTextReader.Read();
                    LinkCategory = (TorroVan.Messages.MCode)JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));

                    return true;
                case "linkDirection":
                    LinkDirection = JSONTools.ReadMandatoryStringInElement(context);

                    return true;
                case "workflowCode":
                    context.JsonTextReader.Read();
                    WorkflowCode = (TorroVan.Messages.MCode)JSONTools.ReadCompatibleObject(context, typeof(TorroVan.Messages.MCode));

                    return true;
                case "userGroupFilter":
                    // Fills UserGroupFilter in place; the userGroup item name is passed here too,
                    // although the JSON writer emits the items as a bare array.
                    ListTools<TorroVan.Messages.MCode>.ReadListInJsonElement(UserGroupFilter, context, "userGroup", typeof(TorroVan.Messages.MCode));

                    return true;
            }
            return false;
        }
    }
    
    /// <summary>
    /// Generated class, please do not modify by hand!
    /// </summary>
    [Serializable]
    public class MWFNodeUIFields : MWFNodeUI
    {
        /// <summary>
        /// Starts empty so both readers can fill it in place and both writers can iterate it; items
        /// must be non-null because each one is dereferenced when written.
        /// </summary>
        public IList<TorroVan.Messages.MWFNodeFieldInfo> NodeFields = new List<TorroVan.Messages.MWFNodeFieldInfo>();
    
        public MWFNodeUIFields()
        {
            InitializeSpecificFields();
        }
    
        public MWFNodeUIFields(TorroVan.Messages.MWFNodeUIFields toCopy) : base(toCopy)
        {
            // A new list holding the same MWFNodeFieldInfo instances: editing an item through one
            // copy shows in the other, while adding or removing items does not.
            NodeFields = new List<TorroVan.Messages.MWFNodeFieldInfo>(toCopy.NodeFields);
        }
    
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
    
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Uses the same depth-driven loop as MWFNodeUIDispatch. It returns at once on a
        /// self-closing element and otherwise stops at this element's end tag, logging a warning
        /// for each direct child that neither the base nor this class recognises.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int myDepth=context.XmlTextReader.Depth+1;
            if (context.XmlTextReader.IsEmptyElement) return;
    
            for(;;)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth==myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                    break;
            }
        }
        /// <summary>
        /// Only nodeFields is handled here; every other tag goes to the base first, and a tag
        /// neither side matches makes ReadFromXML log a warning.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "nodeFields":
                    // Item elements are expected to be named nodeField, matching the name
                    // WriteToXMLElem gives each item.
                    ListTools<TorroVan.Messages.MWFNodeFieldInfo>.ReadListInElement(NodeFields, context, "nodeField", typeof(TorroVan.Messages.MWFNodeFieldInfo));

                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFNodeUIFields");
    
            // sdstype is written only when a default type is supplied and differs from
            // MWFNodeUIFields, and it must come before any child element.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
    
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // The nodeFields wrapper appears even when the list is empty; inside it each item is a
            // nodeField element typed against MWFNodeFieldInfo.
            context.XmlTextWriter.WriteStartElement("nodeFields");
            foreach(var item in NodeFields)
                item.WriteToXML(context, "nodeField", typeof(TorroVan.Messages.MWFNodeFieldInfo));
            context.XmlTextWriter.WriteEndElement();
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        /// <summary>
        /// The named variant is for use inside an enclosing object; the parameterless-name overload
        /// above is the one the list writers call for array items.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
               context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFNodeUIFields");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            // NodeFields becomes a JSON array of unnamed objects; the nodeField item name is used
            // only in the XML form.
            context.JsonTextWriter.WritePropertyName("nodeFields");
            context.JsonTextWriter.WriteStartArray();
            foreach(var item in NodeFields)
                item.WriteToJSON(context, typeof(TorroVan.Messages.MWFNodeFieldInfo));
            context.JsonTextWriter.WriteEndArray();
        }

        /// <summary>
        /// Leaves the reader on the object's EndObject token; unknown properties and their values
        /// are skipped with no ErrorBag entry.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
    
            }
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            // Anything other than nodeFields that the base also rejects returns false, and
            // ReadFromJSON then skips it.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "nodeFields":
                    ListTools<TorroVan.Messages.MWFNodeFieldInfo>.ReadListInJsonElement(NodeFields, context, "nodeField", typeof(TorroVan.Messages.MWFNodeFieldInfo));

                    return true;
            }
            return false;
        }
    }
    
    /// <summary>
    /// Generated class, please do not modify by hand!
    /// </summary>
    [Serializable]
    public class MWFScriptTaskUser : MWFTaskUser
    {
        /// <summary>
        /// Read and written with the mandatory string helpers in both formats, unlike
        /// MWFSerializedAttribute.AttributeClass, which uses the optional ones.
        /// </summary>
        public string Script;
    
        public MWFScriptTaskUser()
        {
            InitializeSpecificFields();
        }
    
        /// <summary>
        /// Strings are immutable, so copying the reference keeps the copy independent; the
        /// inherited MWFTaskUser fields are copied first by the base constructor.
        /// </summary>
        public MWFScriptTaskUser(TorroVan.Messages.MWFScriptTaskUser toCopy) : base(toCopy)
        {
            Script = toCopy.Script;
        }
    
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
    
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // The child depth decides which nodes are fields; a self-closing element returns at
            // once, with Script left as it was.
            int myDepth=context.XmlTextReader.Depth+1;
            if (context.XmlTextReader.IsEmptyElement) return;
    
            for(;;)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth==myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                    break;
            }
        }
        /// <summary>
        /// The base MWFTaskUser reader runs first, so only a tag it rejects reaches the script
        /// case.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "script":
                    Script = XMLTools.ReadMandatoryStringInElement(context);

                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFScriptTaskUser");
    
            // The attribute lets a reader tell this subtype apart when the caller expected a base
            // type such as MWFTaskUser.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
    
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // Appended after every inherited element, so script is the last child element written.
            XMLTools.WriteMandatoryStringInElement(Script, context, "script");
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        /// <summary>
        /// Falls back to the class name MWFScriptTaskUser as the property name when no override is
        /// given.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
               context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFScriptTaskUser");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(Script, context, "script");
        }

        /// <summary>
        /// The loop ends on the first EndObject it meets, so the base handlers and the script
        /// handler must leave the reader at the end of their values.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
    
            }
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "script":
                    // The mandatory string helper is called while the reader is still on the
                    // property name, as in the linkDirection case of MWFNodeUIDispatch.
                    Script = JSONTools.ReadMandatoryStringInElement(context);

                    return true;
            }
            return false;
        }
    }
    
    /// <summary>
    /// Generated class, please do not modify by hand!
    /// </summary>
    [Serializable]
    public class MWFSerializedAttribute : MWFAttribute
    {
        /// <summary>
        /// Read and written with the optional string helpers, unlike the mandatory ones used for
        /// Script and LinkDirection.
        /// </summary>
        public string AttributeClass;
    
        public MWFSerializedAttribute()
        {
            InitializeSpecificFields();
        }
    
        public MWFSerializedAttribute(TorroVan.Messages.MWFSerializedAttribute toCopy) : base(toCopy)
        {
            // A reference copy of an immutable string, made after the MWFAttribute base copy
            // constructor has run.
            AttributeClass = toCopy.AttributeClass;
        }
    
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
    
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// The same depth-driven loop as the other classes, so nested content of an unknown tag is
        /// passed over, not parsed.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int myDepth=context.XmlTextReader.Depth+1;
            if (context.XmlTextReader.IsEmptyElement) return;
    
            for(;;)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth==myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                    break;
            }
        }
        /// <summary>
        /// The base MWFAttribute reader gets each tag first; attributeClass is the only name
        /// handled here.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "attributeClass":
                    // The optional helper is used, matching WriteOptionalStringInElement in
                    // WriteToXMLElem.
                    AttributeClass = XMLTools.ReadOptionalStringInElement(context);

                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFSerializedAttribute");
    
            // sdstype names the runtime class, so a subclass written where MWFSerializedAttribute
            // is the default type is marked with its own name.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
    
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // Written after all inherited elements, with the optional helper that ReadFromXMLElem
            // pairs with.
            XMLTools.WriteOptionalStringInElement(AttributeClass, context, "attributeClass");
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        /// <summary>
        /// Writes a property name and then its object, so it must be called inside an enclosing
        /// JSON object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
               context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFSerializedAttribute");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
    
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteOptionalStringInElement(AttributeClass, context, "attributeClass");
        }

        /// <summary>
        /// Stops at the object's EndObject token; properties that neither this class nor
        /// MWFAttribute recognises are skipped together with their values.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
    
            }
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "attributeClass":
                    // Read from the property-name position like the other string fields, with no
                    // Read before the helper.
                    AttributeClass = JSONTools.ReadOptionalStringInElement(context);

                    return true;
            }
            return false;
        }
    }
}
