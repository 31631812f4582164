/*
 * Carries a viewer script's result, made of two lists of MCode identifiers and four optional
 * preferred MCode identifiers, and converts it to and from XML and JSON through a shared
 * serialization context. Writing starts in WriteToXML or WriteToJSON. These open the element or
 * object, add an sdstype marker when the runtime class differs from the expected type, and hand
 * the body to the virtual WriteToXMLElem or WriteToJSONElem. Reading starts in ReadFromXML or
 * ReadFromJSON. These walk the child elements or properties and dispatch each one by name to the
 * virtual ReadFromXMLElem or ReadFromJSONElem. The field names and shapes are the same in both
 * formats.
 */
using System;using System.Collections.Generic;using System.Xml;using Newtonsoft.Json;using TorroVan.LowLevel;using ZalmeZa.Tools;using Tools=ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MViewerScriptResult : IMessage
    {
        /// <summary>
        /// The four preferred ids start as null and get a value only when assigned or when their
        /// element or property is read.
        /// </summary>
        public MCode PreferredDocId;
        public MCode PreferredPageId;
        public MCode PreferredVersionId;
        public MCode PreferredRenditionId;
        /// <summary>
        /// Ids and Eids start as empty lists, not null. The writers iterate them without a null
        /// check, so both lists must stay non-null before any WriteToXML or WriteToJSON call.
        /// </summary>
        public IList<MCode> Ids = new List<MCode>();
        public IList<MCode> Eids = new List<MCode>();

        // Normal contructor
        public MViewerScriptResult()
        {
            InitializeSpecificFields();
        }
        // Copy constructor
        public MViewerScriptResult(MViewerScriptResult toCopy)
        {
            // The copy gets new list objects, so adding to or removing from its lists leaves the
            // source's lists unchanged. The MCode items inside are the same instances as in the
            // source.
            Ids = new List<MCode>(toCopy.Ids);
            Eids = new List<MCode>(toCopy.Eids);
            // Each non-null preferred id is cloned through a constructor of its own runtime type
            // that accepts that object, so a derived MCode stays derived. Activator.CreateInstance
            // throws MissingMethodException if that type has no such constructor, and null stays
            // null.
            PreferredDocId = toCopy.PreferredDocId!=null ? (MCode)Activator.CreateInstance(toCopy.PreferredDocId.GetType(),new object[]{ toCopy.PreferredDocId }):null;
            PreferredPageId = toCopy.PreferredPageId!=null ? (MCode)Activator.CreateInstance(toCopy.PreferredPageId.GetType(),new object[]{ toCopy.PreferredPageId }):null;
            PreferredVersionId = toCopy.PreferredVersionId!=null ? (MCode)Activator.CreateInstance(toCopy.PreferredVersionId.GetType(),new object[]{ toCopy.PreferredVersionId }):null;
            PreferredRenditionId = toCopy.PreferredRenditionId!=null ? (MCode)Activator.CreateInstance(toCopy.PreferredRenditionId.GetType(),new object[]{ toCopy.PreferredRenditionId }):null;

        }
        // Virtual initialize method
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public virtual void Initialize()
        {
        // Initialization of generated specific fields
            InitializeSpecificFields();
        }

        // Initialization of specific fields initialization
        // Generated initialization is done in the constructor
        private void InitializeSpecificFields()
        {
        }
        #pragma warning disable 561,162

        /// <summary>
        /// Must be called with the reader on this object's start element. On return, the reader is
        /// left on this element's end tag, or at the end of the input if no end tag is found.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {   // We assume we're already into the element, so we'll read all until we
            // reach the end of the element, i.e. nodetype=endelement and
            // depth = depthbeginning .
            if (context.XmlTextReader.IsEmptyElement) return;
            // An empty element such as <x/> has no end tag, which is why the early return above is
            // needed; without it the loop would read on into the following siblings. Example: a
            // start element at depth 2 has its fields at depth 3, and the end tag back at depth 2
            // stops the loop.
            int depth = context.XmlTextReader.Depth+1;
            // Only element nodes at exactly the child depth are dispatched. Text, whitespace and
            // deeper nodes left unread by ReadFromXMLElem are passed over.
            while (context.XmlTextReader.Read())
            {
                if (context.XmlTextReader.Depth == depth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        // The tag name is pushed onto the error bag's context while the field is
                        // read and popped afterwards, whether or not the tag is known. An unknown
                        // tag only adds a warning and reading goes on.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if(!ReadFromXMLElem(context))
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }
        /// <summary>
        /// Returns true when the current element's name matches a field and that field was read,
        /// and false otherwise. Matching is by exact, case-sensitive tag name.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch(context.XmlTextReader.Name)
            {
                case "ids":
                    // The items are read into the existing Ids instance, with each one expected as
                    // an <id> child, which is the same item tag that WriteToXMLElem writes.
                    ListTools<MCode>.ReadListInElement(Ids,context,"id",typeof(MCode));
                    return true;
                case "eids":
                    ListTools<MCode>.ReadListInElement(Eids,context,"eid",typeof(MCode));
                    return true;
                case "preferredDocId":
                    // If a preferred element appears twice, the later one overwrites the earlier.
                    // ReadCompatibleObject gets MCode as the expected type, and its result is cast
                    // back to MCode.
                    PreferredDocId=(MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "preferredPageId":
                    PreferredPageId=(MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "preferredVersionId":
                    PreferredVersionId=(MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "preferredRenditionId":
                    PreferredRenditionId=(MCode)XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
        #pragma warning restore

        //XML Serialization
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
	{
            // A caller that embeds this object under a field name passes that tag. Otherwise the
            // class name becomes the element name.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MViewerScriptResult");
            // sdstype is written only when an expected type is given and differs from the runtime
            // class. Its value is GetType().Name, the class name without its namespace.
            if (defaultType!=null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
	{
            // The ids and eids wrappers are written even when their lists are empty, which gives
            // an empty <ids /> element. Each item is written under the tag id with MCode as the
            // expected type, so an item of a derived type carries its own sdstype.
            context.XmlTextWriter.WriteStartElement("ids");
            foreach(MCode item in Ids)
                item.WriteToXML(context,"id",typeof(MCode));
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("eids");
            foreach(MCode item in Eids)
                item.WriteToXML(context,"eid",typeof(MCode));
            context.XmlTextWriter.WriteEndElement();
            // The preferred ids follow the lists in this order. Neither reader depends on the
            // order, because both dispatch by name.
            XMLTools.WriteMessageInElement(PreferredDocId,context,"preferredDocId",typeof(MCode));
            XMLTools.WriteMessageInElement(PreferredPageId,context,"preferredPageId",typeof(MCode));
            XMLTools.WriteMessageInElement(PreferredVersionId,context,"preferredVersionId",typeof(MCode));
            XMLTools.WriteMessageInElement(PreferredRenditionId,context,"preferredRenditionId",typeof(MCode));
        }

        //JSON Serialization
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object with no property name, which is how the list
            // items are written inside the arrays in WriteToJSONElem.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// This overload writes a property name first, so the writer must already be inside an
        /// enclosing object. The name defaults to the class name.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MViewerScriptResult");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            // The arrays are written even when empty, as "ids":[]. The XML item tags id and eid do
            // not appear in the JSON.
            context.JsonTextWriter.WritePropertyName("ids");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode item in Ids)
                item.WriteToJSON(context,typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("eids");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode item in Eids)
                item.WriteToJSON(context,typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMessageInElement(PreferredDocId,context,"preferredDocId",typeof(MCode));
            JSONTools.WriteMessageInElement(PreferredPageId,context,"preferredPageId",typeof(MCode));
            JSONTools.WriteMessageInElement(PreferredVersionId,context,"preferredVersionId",typeof(MCode));
            JSONTools.WriteMessageInElement(PreferredRenditionId,context,"preferredRenditionId",typeof(MCode));
        }

        // JSON Deserialization
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Expects the reader inside this object, before or on its first property, and ends
            // with the reader on this object's EndObject token. Tokens that are not property names
            // are stepped over by the Read at the bottom.
            while(!(context.JsonTextReader.TokenType == JsonToken.EndObject))
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // For an unknown property, Skip moves the reader to the last token of that
                    // property's value. The Read below then lands on the next property name or on
                    // the closing brace.
                    if(!ReadFromJSONElem(context))
                    {
                        // Unknown entry
                        context.JsonTextReader.Skip();
                    }

                }
                context.JsonTextReader.Read();
            }
        }
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the property's name, so ToString gives the key
            // to match.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "ids":
                    // The list helper gets the reader still on the property name, unlike the
                    // single objects below.
                    ListTools<MCode>.ReadListInJsonElement(Ids,context,"id",typeof(MCode));
                    return true;
                case "eids":
                    ListTools<MCode>.ReadListInJsonElement(Eids,context,"eid",typeof(MCode));
                    return true;
                case "preferredDocId":
                    // The reader is first moved from the property name to its value, so
                    // ReadCompatibleObject starts on the value. A repeated property overwrites the
                    // earlier value.
                    context.JsonTextReader.Read();
                    PreferredDocId=(MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "preferredPageId":
                    context.JsonTextReader.Read();
                    PreferredPageId=(MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "preferredVersionId":
                    context.JsonTextReader.Read();
                    PreferredVersionId=(MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "preferredRenditionId":
                    context.JsonTextReader.Read();
                    PreferredRenditionId=(MCode)JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
    }
}
