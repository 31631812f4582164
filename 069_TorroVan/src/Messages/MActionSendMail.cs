/*
 * Describes a mail-sending action: a From string, an Address string, five lists of MCode entries,
 * and lists of localized subject and body entries. It moves all of these to and from XML and JSON
 * on top of the base MAction fields. Writing goes through WriteToXML or WriteToJSON, which open
 * the element or object and call the Elem writer after the sdstype check. Reading goes through
 * ReadFromXML or ReadFromJSON, which walk the children and pass each name to the Elem reader,
 * where the base class is tried first. Each list is written as a named wrapper holding one entry
 * per item, and read back by ListTools into the list already on the object.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionSendMail : MAction
    {
        #region Public fields
        public String From;
        public String Address;
        /// <summary>
        /// Every list field starts as an empty instance rather than null. The writers' foreach
        /// loops and the ListTools readers, which receive the field itself, can rely on a list
        /// being present.
        /// </summary>
        public IList<MCode> EmailFields = new List<MCode>();
        public IList<MCode> Users = new List<MCode>();
        public IList<MCode> UserGroups = new List<MCode>();
        public IList<MCode> UserFields = new List<MCode>();
        public IList<MCode> UserGroupFields = new List<MCode>();

        public IList<MLocalizedLabel> Subject = new List<MLocalizedLabel>();
        public IList<MLocalizedString> Body = new List<MLocalizedString>();
        #endregion

        #region Constructors
        public MActionSendMail() : base()
        {
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// The copy gets its own seven lists, so adding or removing entries on one object leaves
        /// the other untouched. The MCode and localized entries inside are the same objects in
        /// both. From and Address are strings and can be shared as they are.
        /// </summary>
        public MActionSendMail(MActionSendMail toCopy) : base(toCopy)
        {
            From = toCopy.From;
            Address = toCopy.Address;
            EmailFields = new List<MCode>(toCopy.EmailFields);
            Users = new List<MCode>(toCopy.Users);
            UserGroups = new List<MCode>(toCopy.UserGroups);
            UserFields = new List<MCode>(toCopy.UserFields);
            UserGroupFields = new List<MCode>(toCopy.UserGroupFields);
            
            Subject = new List<MLocalizedLabel>(toCopy.Subject);
            Body = new List<MLocalizedString>(toCopy.Body);
        }
        #endregion

        #region Initializations
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// Called from both the default constructor and Initialize. It assigns nothing, so a new
        /// instance starts with null From and Address and seven empty lists.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }
        #endregion Initializations

        #region De/serialization XML

        /// <summary>
        /// Walks the direct children of the current element. Take
        /// &lt;MActionSendMail&gt;&lt;from&gt;a&lt;/from&gt;&lt;users/&gt;&lt;/MActionSendMail&gt;
        /// with the root at depth 0: startDepth is 1, so from and users are dispatched, any node
        /// deeper than 1 is passed over, and the closing root tag at depth 0 ends the loop.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int startDepth = context.XmlTextReader.Depth + 1;

            // An empty <MActionSendMail/> leaves every field as it was, lists included, since
            // there is neither content nor an end tag to read up to.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                //If depth is the same, then next element
                if (context.XmlTextReader.Depth == startDepth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!this.ReadFromXMLElem(context))
                    {
                        // Unknown children only raise a warning and are not consumed here. Their
                        // inner nodes are deeper than startDepth and their end tag is not an
                        // element start, so the loop passes over them.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                //If depth decrease, then it is done
                else if (context.XmlTextReader.Depth < startDepth)
                {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base MAction tags are offered to the base class first, so a name it defines is never
            // matched by this switch.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            switch (context.XmlTextReader.Name)
            {
                case "from":
                    From = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "address":
                    Address = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "emailFields":
                    // Each list case pairs a wrapper element with an item tag, here emailFields
                    // with emailField. These pairs mirror those in WriteToXMLElem and have to
                    // change together on both sides.
                    ListTools<MCode>.ReadListInElement(EmailFields, context, "emailField", typeof(MCode));
                    return true;
                case "users":
                    ListTools<MCode>.ReadListInElement(Users, context, "user", typeof(MCode));
                    return true;
                case "userGroups":
                    ListTools<MCode>.ReadListInElement(UserGroups, context, "userGroup", typeof(MCode));
                    return true;
                case "userFields":
                    ListTools<MCode>.ReadListInElement(UserFields, context, "userField", typeof(MCode));
                    return true;
                case "userGroupFields":
                    ListTools<MCode>.ReadListInElement(UserGroupFields, context, "userGroupField", typeof(MCode));
                    return true;
                case "subject":
                    ListTools<MLocalizedLabel>.ReadListInElement(Subject, context, "localizedSubject", typeof(MLocalizedLabel));
                    return true;
                case "body":
                    ListTools<MLocalizedString>.ReadListInElement(Body, context, "localizedBody", typeof(MLocalizedString));
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Without rootTagOverride the element is named after the class; list owners pass their
        /// item name instead. sdstype is written only when the runtime type is not the declared
        /// one, and it must come before any child element because XmlWriter takes attributes only
        /// right after a start tag.
        /// </summary>
        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MActionSendMail");
            }

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteOptionalStringInElement(From, context, "from");
            XMLTools.WriteOptionalStringInElement(Address, context, "address");
            // Each list gets its wrapper even when it is empty, so an empty list comes out as an
            // empty element rather than being left out.
            context.XmlTextWriter.WriteStartElement("emailFields");
            foreach (MCode msg in EmailFields)
            {
                msg.WriteToXML(context, "emailField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("users");
            foreach (MCode msg in Users)
            {
                msg.WriteToXML(context, "user", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("userGroups");
            foreach (MCode msg in UserGroups)
            {
                msg.WriteToXML(context, "userGroup", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("userFields");
            foreach (MCode msg in UserFields)
            {
                msg.WriteToXML(context, "userField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("userGroupFields");
            foreach (MCode msg in UserGroupFields)
            {
                msg.WriteToXML(context, "userGroupField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();

            context.XmlTextWriter.WriteStartElement("subject");
            foreach (MLocalizedLabel msg in Subject)
            {
                msg.WriteToXML(context, "localizedSubject", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("body");
            foreach (MLocalizedString msg in Body)
            {
                msg.WriteToXML(context, "localizedBody", typeof(MLocalizedString));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        #endregion

        #region De/serialization JSON

        /// <summary>
        /// This overload writes an unnamed object, as an array element needs. The one below writes
        /// a property name first, for use inside an enclosing object. Both place sdstype, when
        /// needed, before this object's own fields.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MActionSendMail");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Mirrors WriteToXMLElem: base fields, then the two strings, then each list as a named
        /// array whose items are unnamed objects written by the overload without a root tag.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteOptionalStringInElement(From, context, "from");
            JSONTools.WriteOptionalStringInElement(Address, context, "address");
            context.JsonTextWriter.WritePropertyName("emailFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode msg in EmailFields)
            {
                msg.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("users");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode msg in Users)
            {
                msg.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("userGroups");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode msg in UserGroups)
            {
                msg.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("userFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode msg in UserFields)
            {
                msg.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("userGroupFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode msg in UserGroupFields)
            {
                msg.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();

            context.JsonTextWriter.WritePropertyName("subject");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedLabel msg in Subject)
            {
                msg.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("body");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedString msg in Body)
            {
                msg.WriteToJSON(context, typeof(MLocalizedString));
            }
            context.JsonTextWriter.WriteEndArray();

        }

        /// <summary>
        /// Reads until the EndObject that closes this object, offering each PropertyName to
        /// ReadFromJSONElem. Unknown properties need Skip, which moves past the whole value.
        /// Without it, a nested object's properties would be read as this object's, and that
        /// object's EndObject would end the loop early.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            // ReadFromJSON calls this only on a PropertyName token, where Value holds the name. On
            // other tokens Value can be null.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "from":
                    From = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "address":
                    Address = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "emailFields":
                    // In JSON the items are written as unnamed array elements, but the reader
                    // still receives the same item name as the XML side.
                    ListTools<MCode>.ReadListInJsonElement(EmailFields, context, "emailField", typeof(MCode));
                    return true;
                case "users":
                    ListTools<MCode>.ReadListInJsonElement(Users, context, "user", typeof(MCode));
                    return true;
                case "userGroups":
                    ListTools<MCode>.ReadListInJsonElement(UserGroups, context, "userGroup", typeof(MCode));
                    return true;
                case "userFields":
                    ListTools<MCode>.ReadListInJsonElement(UserFields, context, "userField", typeof(MCode));
                    return true;
                case "userGroupFields":
                    ListTools<MCode>.ReadListInJsonElement(UserGroupFields, context, "userGroupField", typeof(MCode));
                    return true;
                case "subject":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Subject, context, "localizedSubject", typeof(MLocalizedLabel));
                    return true;
                case "body":
                    ListTools<MLocalizedString>.ReadListInJsonElement(Body, context, "localizedBody", typeof(MLocalizedString));
                    return true;
            }

            return false;
        }
        #endregion
    }
}
