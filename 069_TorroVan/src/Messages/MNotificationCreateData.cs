/*
 * Extends the five notification flags with three codes, object, user and group, and serializes
 * them to XML and JSON after the inherited flags. Every step defers to the base class first. The
 * read hooks try the base names before their own, and the write hooks call base to emit the flags
 * before object, user and group. The copy constructor copies the flags through the base copy
 * constructor before cloning the codes.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MNotificationCreateData : MNotificationOptions
    {

    #pragma warning disable 108, 114
        public MCode Object;
        public MCode User;
        public MCode Group;
    #pragma warning restore 108, 114

        public MNotificationCreateData()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Each code is rebuilt through its runtime type's instance-taking constructor, so the copy
        /// shares no code objects with the source; a null field stays null.
        /// </summary>
        public MNotificationCreateData(MNotificationCreateData toCopy) : base((MNotificationOptions) toCopy)
        {
            Object = toCopy.Object != null ? (MCode) System.Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
            User = toCopy.User != null ? (MCode) System.Activator.CreateInstance(toCopy.User.GetType(), toCopy.User) : null;
            Group = toCopy.Group != null ? (MCode) System.Activator.CreateInstance(toCopy.Group.GetType(), toCopy.Group) : null;
        }
        
        /// <summary>
        /// Base first, so MNotificationOptions resets its part before this class.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Each child element goes through the virtual ReadFromXMLElem, so on an MNotificationInfo
        /// instance the most-derived override runs and works down the chain.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int depth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base names win: a tag matched by MNotificationOptions never reaches this switch, so
            // a name shared with the base would fill only the base field.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "object":
                    Object = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
                case "user":
                    User = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
                case "group":
                    Group = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
            }
            return false;
        }

        /// <summary>
        /// An MNotificationInfo written with defaultType MNotificationCreateData gets
        /// sdstype="MNotificationInfo"; GetType().Name is the short type name, without namespace.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MNotificationCreateData");
            }
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Output order is the five flag elements, then object, user and group; the readers match
        /// children by name, so input need not keep this order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Object, context, "object", typeof (MCode));
            XMLTools.WriteMessageInElement(User, context, "user", typeof (MCode));
            XMLTools.WriteMessageInElement(Group, context, "group", typeof (MCode));
        }

        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The property name, either the override or the class name, is written before the object
        /// opens, so the caller must already be inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MNotificationCreateData");
            }
            context.JsonTextWriter.WriteStartObject();
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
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
            JSONTools.WriteMessageInElement(Object, context, "object", typeof (MCode));
            JSONTools.WriteMessageInElement(User, context, "user", typeof (MCode));
            JSONTools.WriteMessageInElement(Group, context, "group", typeof (MCode));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Base first, as in the XML path; a property the base handles returns here without
            // touching Object, User or Group.
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString())
            {
                case "object":
                    // Moves off the property name onto its value before the code object is read.
                    context.JsonTextReader.Read();
                    Object = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
                case "user":
                    context.JsonTextReader.Read();
                    User = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
                case "group":
                    context.JsonTextReader.Read();
                    Group = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
            }
            return false;
        }
    }

}
