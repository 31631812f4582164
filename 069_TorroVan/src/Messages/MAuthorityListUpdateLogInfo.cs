using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MAuthorityListUpdateLogInfo : MLoggingDetailBaseInfo
    {
        /// <summary>
        /// The external entry that was created, updated or deleted
        /// </summary>
        public MAuthorityListExternalEntryLogInfo ExternalEntries;
        /// <summary>
        /// The autoId value change if autoId of the authority list changed
        /// </summary>
        public MValueChangeInfo AutoId;

        /// <summary>
        /// The language(s) that have changed depending on the type of change (use the type as the change type)
        /// </summary>
        public IList<MValueChangeInfo> Languages = new List<MValueChangeInfo>();
        /// <summary>
        /// The created entries
        /// </summary>
        public IList<MAuthorityListEntryCreateLogInfo> CreatedEntries = new List<MAuthorityListEntryCreateLogInfo>();
        /// <summary>
        /// The updated entries
        /// </summary>
        public IList<MAuthorityListEntryUpdateLogInfo> UpdatedEntries = new List<MAuthorityListEntryUpdateLogInfo>();
        /// <summary>
        /// The deleted entries
        /// </summary>
        public IList<MAuthorityListEntryDeleteLogInfo> DeletedEntries = new List<MAuthorityListEntryDeleteLogInfo>();

        public MAuthorityListUpdateLogInfo(
        )
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copies the change log. The three entry lists and Languages are new lists, but they hold
        /// the same element objects as the source, so changing an entry through one copy also
        /// changes it in the other. ExternalEntries and AutoId, by contrast, are cloned.
        /// </summary>
        public MAuthorityListUpdateLogInfo(MAuthorityListUpdateLogInfo toCopy)
            : base((MLoggingDetailBaseInfo)toCopy)
        {
            Languages = new List<MValueChangeInfo>(toCopy.Languages);
            // The clone is built from the runtime type rather than the declared one, so a subclass
            // stays a subclass in the copy. Every subclass therefore needs a public constructor
            // that takes one instance of its own kind; without it, Activator.CreateInstance throws
            // at copy time.
            ExternalEntries = toCopy.ExternalEntries != null ? (MAuthorityListExternalEntryLogInfo)(Activator.CreateInstance(toCopy.ExternalEntries.GetType(), new object[] { toCopy.ExternalEntries })) : null;
            // Same runtime-type clone as above. A null AutoId stays null in the copy.
            AutoId = toCopy.AutoId != null ? (MValueChangeInfo)(Activator.CreateInstance(toCopy.AutoId.GetType(), new object[] { toCopy.AutoId })) : null;
            CreatedEntries = new List<MAuthorityListEntryCreateLogInfo>(toCopy.CreatedEntries);
            UpdatedEntries = new List<MAuthorityListEntryUpdateLogInfo>(toCopy.UpdatedEntries);
            DeletedEntries = new List<MAuthorityListEntryDeleteLogInfo>(toCopy.DeletedEntries);
        }

        /// <summary>
        /// Calls the base reset first, then this class's own step. InitializeSpecificFields is
        /// empty, so neither path clears the lists or the nested messages.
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
        /// Reads the fields of this message from an XML stream of an old format (1.0 or 0.0)
        /// No need to handle elements that were already present in the message
        /// NOTE: remember to update the version in the versions file for new fields for message backwards compatibility
        /// </summary>
        /// <param name="context"></param>
        public override void ReadFromXML(DeserializationContext context)
        {
            /// DEPTH VALUE
            int nodeDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no end tag. Starting the loop on it would read past this
            // message into the next sibling.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            // LOOP TROUGH MEMBERS
            while (true)
            {
                // Advances one node at a time. The loop has no other exit than the depth test, so
                // it depends on the element being well formed.
                context.XmlTextReader.Read();
                // nodeDepth is one level below the start tag, so only direct children are
                // dispatched. Anything deeper is passed over here because the child readers are
                // expected to consume their own content.
                if (context.XmlTextReader.Depth == nodeDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        // The tag name is pushed so that any warning raised while reading this
                        // child is reported under it. The push must stay paired with the
                        // PopContext below.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);

                        if (!ReadFromXMLElem(context))
                        {
                            // An unknown child is only a warning, so messages from a newer format
                            // still load. That child's content is then skipped by the depth test.
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < nodeDepth)
                {
                    // A depth below the child level means the reader is on this message's end tag.
                    // The reader is left there for the caller.
                    break;
                }
            }
        }

        /// <summary> Read a single XML element for this message. 
        /// This function is called for every element in the current message (to allow for two-versions of the message to share the code) 
        /// </summary>
        /// <param name="context"></param>
        /// <returns>True if the element has been read correctly, false otherwise </returns>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base members are tried first, so a tag name also used by the base class is never
            // handled here. New tag names must not clash with the base's names.
            if (base.ReadFromXMLElem(context))
                return true;

            switch (context.XmlTextReader.Name)
            {
                case "languages":
                    // Items are read into the existing list and the list is not cleared first.
                    // Reading into a message that already has entries keeps the old ones.
                    ZalmeZa.Tools.ListTools<MValueChangeInfo>.ReadListInElement(Languages, context, "language", typeof(MValueChangeInfo));
                    return true;
                case "externalEntries":
                    // The stored instance may be a subclass of the declared type, depending on
                    // what the stream says.
                    ExternalEntries = (MAuthorityListExternalEntryLogInfo)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MAuthorityListExternalEntryLogInfo));
                    return true;
                case "autoId":
                    AutoId = (MValueChangeInfo)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                    return true;
                case "createdEntries":
                    ZalmeZa.Tools.ListTools<MAuthorityListEntryCreateLogInfo>.ReadListInElement(CreatedEntries, context, "createdEntry", typeof(MAuthorityListEntryCreateLogInfo));
                    return true;
                case "updatedEntries":
                    ZalmeZa.Tools.ListTools<MAuthorityListEntryUpdateLogInfo>.ReadListInElement(UpdatedEntries, context, "updatedEntry", typeof(MAuthorityListEntryUpdateLogInfo));
                    return true;
                case "deletedEntries":
                    ZalmeZa.Tools.ListTools<MAuthorityListEntryDeleteLogInfo>.ReadListInElement(DeletedEntries, context, "deletedEntry", typeof(MAuthorityListEntryDeleteLogInfo));
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Writes all the fields in this message to the XML in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="rootTagOverride">The root tag to use instead of the default one, if not null.</param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The override lets the same message be written under an item tag inside a list, such
            // as "language" or "createdEntry".
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MAuthorityListUpdateLogInfo");

            // Write some attributes
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                // The type name is written only when the runtime type differs from the type the
                // reader expects, so the reader can build the right subclass. A null defaultType
                // never writes it.
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            // write all the members contents
            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes all the members in the XML in the current section
        /// </summary>
        /// <param name="context"></param>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // The wrapper element is written even when the list is empty, giving an empty
            // "languages" element. Each item passes its declared type, so only subclass items
            // carry sdstype.
            context.XmlTextWriter.WriteStartElement("languages");
            foreach (var nestedMsg in Languages)
            {
                nestedMsg.WriteToXML(context, "language", typeof(MValueChangeInfo));
            }
            context.XmlTextWriter.WriteEndElement();
            // The XML element order here need not match the read side, because ReadFromXMLElem
            // dispatches by name.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.ExternalEntries, context, "externalEntries", typeof(MAuthorityListExternalEntryLogInfo));
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.AutoId, context, "autoId", typeof(MValueChangeInfo));
            context.XmlTextWriter.WriteStartElement("createdEntries");
            foreach (var nestedMsg in CreatedEntries)
            {
                nestedMsg.WriteToXML(context, "createdEntry", typeof(MAuthorityListEntryCreateLogInfo));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("updatedEntries");
            foreach (var nestedMsg in UpdatedEntries)
            {
                nestedMsg.WriteToXML(context, "updatedEntry", typeof(MAuthorityListEntryUpdateLogInfo));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("deletedEntries");
            foreach (var nestedMsg in DeletedEntries)
            {
                nestedMsg.WriteToXML(context, "deletedEntry", typeof(MAuthorityListEntryDeleteLogInfo));
            }
            context.XmlTextWriter.WriteEndElement();

        }

        /// <summary>
        /// Writes all the fields in this message to the JSON in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes an object with no property name and is used for array items.
            // The other overload writes the name first.
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            // write all the members contents
            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes all the fields in this message to the JSON in the current section.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="rootTagOverride">The root tag to use instead of the default one, if not null.</param>
        /// <param name="defaultType">the expected type to be written (i.e. not written or assumed by default)</param>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The property name comes before the object, so this overload may only be called where
            // the writer expects a property, inside an object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MAuthorityListUpdateLogInfo");

            context.JsonTextWriter.WriteStartObject();

            // Write some attributes
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            // write all the members contents
            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes all the members in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            // Arrays are always written, as [] when empty, matching the XML side.
            context.JsonTextWriter.WritePropertyName("languages");
            context.JsonTextWriter.WriteStartArray();
            foreach (var nestedMsg in Languages)
            {
                nestedMsg.WriteToJSON(context, typeof(MValueChangeInfo));
            }
            context.JsonTextWriter.WriteEndArray();
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.ExternalEntries, context, "externalEntries", typeof(MAuthorityListExternalEntryLogInfo));
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.AutoId, context, "autoId", typeof(MValueChangeInfo));
            context.JsonTextWriter.WritePropertyName("createdEntries");
            context.JsonTextWriter.WriteStartArray();
            foreach (var nestedMsg in CreatedEntries)
            {
                nestedMsg.WriteToJSON(context, typeof(MAuthorityListEntryCreateLogInfo));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("updatedEntries");
            context.JsonTextWriter.WriteStartArray();
            foreach (var nestedMsg in UpdatedEntries)
            {
                nestedMsg.WriteToJSON(context, typeof(MAuthorityListEntryUpdateLogInfo));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("deletedEntries");
            context.JsonTextWriter.WriteStartArray();
            foreach (var nestedMsg in DeletedEntries)
            {
                nestedMsg.WriteToJSON(context, typeof(MAuthorityListEntryDeleteLogInfo));
            }
            context.JsonTextWriter.WriteEndArray();

        }

        /// <summary>
        /// Reads all the members in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Runs from the current token to the next EndObject at whatever depth the reader is
            // on. A nested object that is left unconsumed would end this loop early.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // A property that neither this class nor the base knows is skipped whole,
                    // value included, instead of producing a warning as the XML reader does.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                // After a known property, this moves past the last token the reader consumed.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Reads only this message elements in the JSON in the current section
        /// </summary>
        /// <param name="context"></param>
        /// <returns>True if the element has been read correctly, false otherwise</returns>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;

            // The switch is only reached on a PropertyName token, so Value holds the name and is
            // not null.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "languages":
                    // The list reader is handed the reader still on the property name. The single
                    // objects below advance to the value first.
                    ZalmeZa.Tools.ListTools<MValueChangeInfo>.ReadListInJsonElement(Languages, context, "language", typeof(MValueChangeInfo));
                    return true;
                case "externalEntries":
                    // Moves from the property name to its value object before reading.
                    context.JsonTextReader.Read();
                    ExternalEntries = (MAuthorityListExternalEntryLogInfo)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MAuthorityListExternalEntryLogInfo));
                    return true;
                case "autoId":
                    context.JsonTextReader.Read();
                    AutoId = (MValueChangeInfo)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                    return true;
                case "createdEntries":
                    ZalmeZa.Tools.ListTools<MAuthorityListEntryCreateLogInfo>.ReadListInJsonElement(CreatedEntries, context, "createdEntry", typeof(MAuthorityListEntryCreateLogInfo));
                    return true;
                case "updatedEntries":
                    ZalmeZa.Tools.ListTools<MAuthorityListEntryUpdateLogInfo>.ReadListInJsonElement(UpdatedEntries, context, "updatedEntry", typeof(MAuthorityListEntryUpdateLogInfo));
                    return true;
                case "deletedEntries":
                    ZalmeZa.Tools.ListTools<MAuthorityListEntryDeleteLogInfo>.ReadListInJsonElement(DeletedEntries, context, "deletedEntry", typeof(MAuthorityListEntryDeleteLogInfo));
                    return true;
                default:
                    return false;
            }
        }
    }
}
