/*
 * Adds one more code, Code, on top of MNotificationCreateData and follows the same chain. Reads
 * try the flag names and the object, user and group names before "code". Writes emit all base
 * content first and "code" last. Copying runs both base copy constructors before cloning Code.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MNotificationInfo : MNotificationCreateData
    {

    #pragma warning disable 108, 114
        public MCode Code;
    #pragma warning restore 108, 114

        public MNotificationInfo()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// The base copy constructor runs first and copies the flags and the object, user and group
        /// codes; Code is then cloned through its runtime type's instance-taking constructor.
        /// </summary>
        public MNotificationInfo(MNotificationInfo toCopy) : base((MNotificationCreateData) toCopy)
        {
            Code = toCopy.Code != null ? (MCode) System.Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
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
        /// Children are matched by name, so the flags, the three base codes and code may appear in
        /// any order; each unmatched tag adds one warning.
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
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            // Reached only when neither base class recognised the name; "code" belongs to this
            // level alone, since neither base switch lists it.
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Written with defaultType MNotificationCreateData, this adds sdstype="MNotificationInfo";
        /// with defaultType MNotificationInfo or null, it adds none.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MNotificationInfo");
            }
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // Code is written after everything the base emits, so it is the last child element.
            XMLTools.WriteMessageInElement(Code, context, "code", typeof (MCode));
        }

        /// <summary>
        /// Unnamed form for array entries; the properties inside follow the same base-first order
        /// as the XML output.
        /// </summary>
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

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MNotificationInfo");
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
            JSONTools.WriteMessageInElement(Code, context, "code", typeof (MCode));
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

        /// <summary>
        /// Value.ToString() relies on a PropertyName token with a value, which ReadFromJSON checks
        /// before calling.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // Advances from the property name to its value.
                    context.JsonTextReader.Read();
                    Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
            }
            return false;
        }
    }

}
