/*
 * Extends MWFTaskUser with two lists of MCode identifiers, Users and UserGroups, and adds them to
 * its XML and JSON forms. The outer methods handle the element or object and the sdstype marker.
 * Each protected *Elem override calls the base class first, so the inherited type field is written
 * before users and userGroups and is matched before the local names are checked. ReadFromXML and
 * ReadFromJSON repeat the base loops, and the inherited fields are still read because the
 * per-field readers are dispatched virtually.
 */
using System;using System.Collections.Generic;using System.Xml;using Newtonsoft.Json;using TorroVan.LowLevel;using ZalmeZa.Tools;using Tools=ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MWFApplicationTaskUser : MWFTaskUser
    {
        /// <summary>
        /// Both lists start empty and must stay non-null, since the writers iterate them without a
        /// null check.
        /// </summary>
        public IList<MCode> Users = new List<MCode>();
        public IList<MCode> UserGroups = new List<MCode>();

        // Normal contructor
        public MWFApplicationTaskUser()
        {
            InitializeSpecificFields();
        }
        // Copy constructor
        public MWFApplicationTaskUser(MWFApplicationTaskUser toCopy):base(toCopy)
        {
            // base(toCopy) copies Type first. The lists here are new List objects that hold the
            // same MCode instances as the source.
            Users = new List<MCode>(toCopy.Users);
            UserGroups = new List<MCode>(toCopy.UserGroups);

        }
        // Virtual initialize method
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public override void Initialize()
        {
            // The base initialization runs before this class's own.
            base.Initialize();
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
        /// Uses the same depth-bounded loop as MWFTaskUser.ReadFromXML. Because ReadFromXMLElem is
        /// virtual, the base loop would also dispatch to this override.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {   // We assume we're already into the element, so we'll read all until we
            // reach the end of the element, i.e. nodetype=endelement and
            // depth = depthbeginning .
            if (context.XmlTextReader.IsEmptyElement) return;
            // Example: if this element is at depth 1, its fields are at depth 2, and the end tag
            // at depth 1 stops the loop. Reaching the end of the input also stops it.
            int depth = context.XmlTextReader.Depth+1;
            while (context.XmlTextReader.Read())
            {
                if (context.XmlTextReader.Depth == depth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        // An unknown tag records a warning under its pushed name. Its content is
                        // deeper than the field depth, so the loop passes over it.
                        if(!ReadFromXMLElem(context))
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base fields are tried first, so an element named type is consumed by MWFTaskUser
            // and never reaches this switch.
            if (base.ReadFromXMLElem(context)) return true;
            switch(context.XmlTextReader.Name)
            {
                case "users":
                    ListTools<MCode>.ReadListInElement(Users,context,"user",typeof(MCode));
                    return true;
                case "userGroups":
                    // Items of the userGroups list use userGroups as their own tag as well,
                    // matching WriteToXMLElem. The wrapper and its items therefore share one name,
                    // and changing either side alone would stop a written object from reading
                    // back.
                    ListTools<MCode>.ReadListInElement(UserGroups,context,"userGroups",typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
        #pragma warning restore

        //XML Serialization
        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
	{
            // The element name defaults to MWFApplicationTaskUser. The sdstype attribute below
            // names the runtime class when it differs from defaultType, for example when this
            // object is written where MWFTaskUser is expected.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MWFApplicationTaskUser");
            if (defaultType!=null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
	{
            // Base fields are written first, so the output order is type, then users, then
            // userGroups.
            base.WriteToXMLElem(context);
            context.XmlTextWriter.WriteStartElement("users");
            foreach(MCode item in Users)
                item.WriteToXML(context,"user",typeof(MCode));
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("userGroups");
            foreach(MCode item in UserGroups)
                item.WriteToXML(context,"userGroups",typeof(MCode));
            context.XmlTextWriter.WriteEndElement();
        }

        //JSON Serialization
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object, as used for items inside a JSON array.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MWFApplicationTaskUser");
            // The property name written above must sit inside an enclosing object, which this
            // object then becomes the value of.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            // The JSON property order matches the XML: type, users, userGroups. Item tag names are
            // not written inside JSON arrays.
            base.WriteToJSONElem(context);
            context.JsonTextWriter.WritePropertyName("users");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode item in Users)
                item.WriteToJSON(context,typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("userGroups");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode item in UserGroups)
                item.WriteToJSON(context,typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
        }

        // JSON Deserialization
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Runs until this object's EndObject token. Unknown properties are skipped as a whole,
            // value included.
            while(!(context.JsonTextReader.TokenType == JsonToken.EndObject))
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if(!ReadFromJSONElem(context))
                    {
                        // Unknown entry
                        context.JsonTextReader.Skip();
                    }

                }
                context.JsonTextReader.Read();
            }
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // As in the XML reader, a base field name is matched before the names below.
            if (base.ReadFromJSONElem(context)) return true;
            switch(context.JsonTextReader.Value.ToString())
            {
                case "users":
                    ListTools<MCode>.ReadListInJsonElement(Users,context,"user",typeof(MCode));
                    return true;
                case "userGroups":
                    // The same item name, userGroups, is passed here as in the XML reader.
                    ListTools<MCode>.ReadListInJsonElement(UserGroups,context,"userGroups",typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
    }
}
