/*
 * Stores the parameters of an action message holding user code, password and email expressions, an
 * optional result variable name, and lists of label, description and group expressions. It moves
 * them to and from XML and JSON. Scalar members go through the XMLTools and JSONTools helpers.
 * Each list is written here as a container named after the member, with one entry per item, and
 * read back by list helpers using the same item name "expr". In every per-member method MAction's
 * members are handled before this class's own.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    // ReSharper disable once RedundantDefaultMemberInitializer
    [Serializable]
    public class MActionCreateUser : MAction
    {
        #region Fields

        public string UserCodeExpression;
        public string PasswordExpression;
        public string EmailExpression;
        public string ResultVariableName;
        /// <summary>
        /// The three lists start empty rather than null, so a new instance writes empty containers.
        /// The readers are handed these same list objects rather than assigning new ones.
        /// </summary>
        public IList<MLocalizedString> LabelsExpression = new List<MLocalizedString>();
        public IList<MLocalizedString> DescriptionsExpression = new List<MLocalizedString>();
        public IList<string> GroupsExpression = new List<string>();

        #endregion

        #region Construction

        public MActionCreateUser()
        {
            InitializeSpecificFields();
        }

        public MActionCreateUser(MActionCreateUser toCopy)
            : base(toCopy)
        {
            UserCodeExpression = toCopy.UserCodeExpression;
            // Each list is rebuilt from the source, so adding or removing entries on the copy
            // leaves toCopy's lists unchanged. The List constructor takes the entries as they are
            // and does not run their own copy constructors.
            LabelsExpression = new List<MLocalizedString>(toCopy.LabelsExpression);
            DescriptionsExpression = new List<MLocalizedString>(toCopy.DescriptionsExpression);
            PasswordExpression = toCopy.PasswordExpression;
            GroupsExpression = new List<string>(toCopy.GroupsExpression);
            EmailExpression = toCopy.EmailExpression;
            ResultVariableName = toCopy.ResultVariableName;
        }

        public override void Initialize()
        {
            // Inherited state is reset before this class's own.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        #endregion

        #region XML

        public override void ReadFromXML(DeserializationContext context)
        {
            // Children sit one level deeper than this element. Example: on this element at depth
            // 2, list containers such as labelsExpression are at depth 3, and their "expr" items
            // at depth 4 are left to the list helpers.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element holds no members, so the fields and lists keep their current
            // contents.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth
                    && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown child adds a warning filed under its own tag name and reading
                    // moves on.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // MAction's tags are tried first; false means neither class recognised the tag.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "userCodeExpression":
                    UserCodeExpression = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labelsExpression":
                    // Given the existing LabelsExpression list, the item tag "expr" and the item
                    // type MLocalizedString, matching what WriteToXMLElem emits for each label.
                    ListTools<MLocalizedString>.ReadListInElement(LabelsExpression, context, "expr", typeof(MLocalizedString));
                    return true;
                case "descriptionsExpression":
                    ListTools<MLocalizedString>.ReadListInElement(DescriptionsExpression, context, "expr", typeof(MLocalizedString));
                    return true;
                case "passwordExpression":
                    PasswordExpression = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "groupsExpression":
                    // Group entries are plain strings, so a string-list helper is used with the
                    // same "expr" item tag the writer uses.
                    XMLTools.ReadStringListInElement(GroupsExpression, context, "expr");
                    return true;
                case "emailExpression":
                    EmailExpression = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionCreateUser");
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            // The body opens with inherited members; the lists follow in the order written by
            // WriteToXMLElem.
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(UserCodeExpression, context, "userCodeExpression");
            // Each list becomes a container element with one "expr" child per entry. An empty list
            // still yields an empty labelsExpression element.
            context.XmlTextWriter.WriteStartElement("labelsExpression");
            foreach (MLocalizedString v in LabelsExpression)
            {
                // Passing MLocalizedString as the declared type means an entry of a subclass
                // carries an sdstype attribute, while a plain MLocalizedString carries none.
                v.WriteToXML(context, "expr", typeof(MLocalizedString));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptionsExpression");
            foreach (MLocalizedString v in DescriptionsExpression)
            {
                v.WriteToXML(context, "expr", typeof(MLocalizedString));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMandatoryStringInElement(PasswordExpression, context, "passwordExpression");
            context.XmlTextWriter.WriteStartElement("groupsExpression");
            foreach (string v in GroupsExpression)
            {
                // Every group, null included, is passed to the mandatory string writer under
                // "expr".
                XMLTools.WriteMandatoryStringInElement(v, context, "expr");
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalStringInElement(EmailExpression, context, "emailExpression");
            XMLTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
        }

        #endregion


        #region JSON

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
        /// The property name is rootTagOverride when given, else the class name; the object body is
        /// the same as the unnamed form.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionCreateUser");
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
            JSONTools.WriteMandatoryStringInElement(UserCodeExpression, context, "userCodeExpression");
            // In JSON each list becomes an array. Labels are written with the unnamed-object
            // overload because array elements take no property name.
            context.JsonTextWriter.WritePropertyName("labelsExpression");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedString v in LabelsExpression)
            {
                v.WriteToJSON(context, typeof(MLocalizedString));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptionsExpression");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedString v in DescriptionsExpression)
            {
                v.WriteToJSON(context, typeof(MLocalizedString));
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMandatoryStringInElement(PasswordExpression, context, "passwordExpression");
            context.JsonTextWriter.WritePropertyName("groupsExpression");
            context.JsonTextWriter.WriteStartArray();
            foreach (string v in GroupsExpression)
            {
                // Null groups are left out of the JSON array, whereas the XML writer passes every
                // entry on. Example: groups ["a", null, "b"] are written as ["a","b"], so reading
                // back yields two groups, not three.
                if (v != null)
                    context.JsonTextWriter.WriteValue(v);
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalStringInElement(EmailExpression, context, "emailExpression");
            JSONTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Runs to this object's EndObject and advances one token per pass after any handled
            // property.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "userCodeExpression":
                    UserCodeExpression = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labelsExpression":
                    // The list helper receives the reader still on the property name together with
                    // the list to fill.
                    ListTools<MLocalizedString>.ReadListInJsonElement(LabelsExpression, context, "expr", typeof(MLocalizedString));
                    return true;
                case "descriptionsExpression":
                    ListTools<MLocalizedString>.ReadListInJsonElement(DescriptionsExpression, context, "expr", typeof(MLocalizedString));
                    return true;
                case "passwordExpression":
                    PasswordExpression = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "groupsExpression":
                    // Groups are read from the JSON array of strings into the existing
                    // GroupsExpression list.
                    JSONTools.ReadStringListInElement(GroupsExpression, context, "expr");
                    return true;
                case "emailExpression":
                    EmailExpression = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
        #endregion
    }
}
