#pragma warning disable 108

using ZalmeZa.Tools;
using TorroVan;
using TorroVan.LowLevel;
using System.Collections;
using System.Collections.Generic;
using System;

namespace TorroVan.Messages {
/// <summary>
/// Message to hold a logging detail for MAuthorityListEntryUpdateLogInfo
/// </summary>
[Serializable]
public class MAuthorityListEntryNotificationLogInfo : TorroVan.LowLevel.IMessage {
    public System.String Notified;

    public System.Boolean Group;

    public MAuthorityListEntryNotificationLogInfo() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Object to copy</param>
    public MAuthorityListEntryNotificationLogInfo(
        MAuthorityListEntryNotificationLogInfo toCopy
        ) {
        this.Notified = toCopy.Notified;
        this.Group = toCopy.Group;
    }

    /// <summary>
    /// Initialize the object to default values.
    /// </summary>
    /// <example>
    /// MyObject::Initialize()
    /// {
    ///     base.Initialize();
    ///     MySubField.Initialize();
    /// }
    /// </example>
    public virtual void Initialize() {
        InitializeSpecificFields();
    }

    private void InitializeSpecificFields() {
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    public virtual void ReadFromXML(DeserializationContext context) {
        // Child elements of this message sit one level below the start tag, so they are the only
        // elements handled. Deeper nodes are consumed by the element readers or passed over by the
        // loop.
        int initialDepth = context.XmlTextReader.Depth+1;

        // A self-closing tag has no end tag, so looping would read past this message into whatever
        // follows.
        if (context.XmlTextReader.IsEmptyElement) {
            // empty message, no need to do anything else
            return;
        }

        while (true) {
            // read all the tags that we can, until we are back at the initial depth of this messages' tag
            context.XmlTextReader.Read();
            // Text, whitespace and end tags at this depth are ignored. Only elements are sent on
            // to ReadFromXMLElem.
            if ((context.XmlTextReader.Depth == initialDepth) &&
                    (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)) {
                // Pushes the tag name so any warnings or errors raised while reading this child
                // are reported under it. Pop must stay balanced with Push even when no reader
                // matches.
                context.ErrorBag.PushContext(context.XmlTextReader.Name);
                if (!ReadFromXMLElem(context)) {
                    // An unknown tag only raises a warning. Its subtree is not skipped, but the
                    // loop passes over its descendants because they are deeper than initialDepth.
                    context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                }
                context.ErrorBag.PopContext();

            } else if (context.XmlTextReader.Depth < initialDepth) {
                // until we no longer see the tags which are the children of this message
                break;
            }
        }
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    /// <returns>true if a tag has been found and read. false otherwise</returns>
    protected virtual bool ReadFromXMLElem(DeserializationContext context)  {
        switch (context.XmlTextReader.Name) {
        case "notified":
            Notified = XMLTools.ReadMandatoryStringInElement(context);
            return true;
        case "group":
            // A mandatory read: the element has to hold a boolean value.
            Group = XMLTools.ReadMandatoryBoolInElement(context);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MAuthorityListEntryNotificationLogInfo");
        }
        // Adds sdstype only when the runtime type differs from what the reader will expect. This
        // lets the reader create the right subclass. For example, an
        // MAuthorityListEntryUpdateLogInfo written where MLoggingDetail is expected gets
        // sdstype="MAuthorityListEntryUpdateLogInfo". With a null defaultType, no attribute is
        // written.
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            // Only the short type name is written, not the namespace, so two message types with
            // the same name cannot be told apart.
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
        }

        WriteToXMLElem(context);

        context.XmlTextWriter.WriteEndElement();
    }


    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    protected virtual void WriteToXMLElem(SerializationContext context) {
    XMLTools.WriteMandatoryStringInElement(Notified, context, "notified");
    XMLTools.WriteMandatoryBoolInElement(Group, context, "group");
}


    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
        context.JsonTextWriter.WriteStartObject();
        // sdstype is written as the first property so a reader can pick the concrete type before
        // any fields are read.
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
        // This overload writes a property name before the object, so it must be called inside an
        // enclosing object. The other overload writes a bare object value, for use in arrays or at
        // the root.
        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MAuthorityListEntryNotificationLogInfo");
        }
        // sdstype must follow WriteStartObject so it stays the first member.
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object's fields to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected virtual void WriteToJSONElem(SerializationContext context) {
    JSONTools.WriteMandatoryStringInElement(Notified, context, "notified");
    JSONTools.WriteMandatoryBoolInElement(Group, context, "group");
}


        


    /// <summary>
    /// Read the object from an <i>already opened</i> JSON document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the JSON document being read.</param>
    public virtual void ReadFromJSON(DeserializationContext context) {
        // Expects the reader to be inside the object, just past StartObject. If it starts on
        // StartObject, that token is not a property and is skipped by the Read at the bottom.
        // Stopping at the first EndObject is safe because nested values are consumed by the
        // element readers or by Skip.
        while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
            // read all the tags that we can, until we run out of tags
            if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    // Unknown property: Skip consumes its whole value, including nested objects or
                    // arrays, so their EndObject cannot end this loop too early. No warning is
                    // raised, unlike the XML path.
                    context.JsonTextReader.Skip();
                }
            }
            // Moves past the current token. After a known or skipped property this leaves the
            // reader on the next property name or on the closing EndObject.
            if (!context.JsonTextReader.Read()) {
                break;
            }
        }
    }

    /// <summary>
    /// Read the object's fields from JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
        // Only called when the token is a PropertyName, so Value is not null here. Calling it in
        // any other position would throw on ToString.
        switch (context.JsonTextReader.Value.ToString()) {
        case "notified":
            Notified = JSONTools.ReadMandatoryStringInElement(context);
            return true;
        case "group":
            // The value has to be a boolean.
            Group = JSONTools.ReadMandatoryBoolInElement(context);
            return true;
        }

        return false;
    }
}

/// <summary>
/// Message to hold a logging detail
/// </summary>
[Serializable]
public class MLoggingDetail : TorroVan.LowLevel.IMessage {
    public MLoggingDetail() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Object to copy</param>
    public MLoggingDetail(
        MLoggingDetail toCopy
        ) {
    }

    /// <summary>
    /// Initialize the object to default values.
    /// </summary>
    /// <example>
    /// MyObject::Initialize()
    /// {
    ///     base.Initialize();
    ///     MySubField.Initialize();
    /// }
    /// </example>
    public virtual void Initialize() {
        InitializeSpecificFields();
    }

    private void InitializeSpecificFields() {
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    public virtual void ReadFromXML(DeserializationContext context) {
        // Same child-depth rule as the other messages. With no fields, every child element
        // produces an "Unknown tag read" warning.
        int initialDepth = context.XmlTextReader.Depth+1;

        if (context.XmlTextReader.IsEmptyElement) {
            // empty message, no need to do anything else
            return;
        }

        while (true) {
            // read all the tags that we can, until we are back at the initial depth of this messages' tag
            context.XmlTextReader.Read();
            // Only direct child elements are sent on; with an empty switch, each one produces a
            // warning.
            if ((context.XmlTextReader.Depth == initialDepth) &&
                    (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)) {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);
                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                }
                context.ErrorBag.PopContext();

            } else if (context.XmlTextReader.Depth < initialDepth) {
                // until we no longer see the tags which are the children of this message
                break;
            }
        }
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    /// <returns>true if a tag has been found and read. false otherwise</returns>
    protected virtual bool ReadFromXMLElem(DeserializationContext context)  {
        switch (context.XmlTextReader.Name) {
        }

        return false;
    }

    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MLoggingDetail");
        }
        // Type marker only when the runtime type differs from defaultType.
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
        }

        WriteToXMLElem(context);

        context.XmlTextWriter.WriteEndElement();
    }


    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    protected virtual void WriteToXMLElem(SerializationContext context) {
}


    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
        // Property-name form for use inside an object, as in the base message.
        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MLoggingDetail");
        }
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object's fields to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected virtual void WriteToJSONElem(SerializationContext context) {
}


        


    /// <summary>
    /// Read the object from an <i>already opened</i> JSON document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the JSON document being read.</param>
    public virtual void ReadFromJSON(DeserializationContext context) {
        // Has no fields of its own, so every property is skipped. Subclasses override
        // ReadFromJSONElem to accept their names.
        while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
            // read all the tags that we can, until we run out of tags
            if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    context.JsonTextReader.Skip();
                }
            }
            context.JsonTextReader.Read();
        }
    }

    /// <summary>
    /// Read the object's fields from JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
        // Value is only read while the reader sits on a property name, so it is not null.
        switch (context.JsonTextReader.Value.ToString()) {
        }

        return false;
    }
}


/// <summary>
/// Message to hold a logging detail for MLoggingDetailBase
/// </summary>
[Serializable]
public class MLoggingDetailBaseInfo : MLoggingDetail {
    public System.String Code;

    public IList<MLocalizedValueChangeInfo> Labels = new List<MLocalizedValueChangeInfo>();

    public IList<MLocalizedValueChangeInfo> Descriptions = new List<MLocalizedValueChangeInfo>();

    public MLoggingDetailBaseInfo() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Object to copy</param>
    public MLoggingDetailBaseInfo(
        MLoggingDetailBaseInfo toCopy
        ) : base (toCopy) {
        this.Code = toCopy.Code;
        // Makes a new list holding the same element references, so adding or removing labels on
        // the copy leaves the source list unchanged. The MLocalizedValueChangeInfo items
        // themselves are shared, so editing one changes it in both.
        this.Labels = new List<MLocalizedValueChangeInfo>(toCopy.Labels);
        // Shallow copy with the same element sharing as Labels.
        this.Descriptions = new List<MLocalizedValueChangeInfo>(toCopy.Descriptions);
    }

    /// <summary>
    /// Initialize the object to default values.
    /// </summary>
    /// <example>
    /// MyObject::Initialize()
    /// {
    ///     base.Initialize();
    ///     MySubField.Initialize();
    /// }
    /// </example>
    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    private void InitializeSpecificFields() {
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    public override void ReadFromXML(DeserializationContext context) {
        // Repeats the base reader. The virtual ReadFromXMLElem decides which class claims each
        // tag.
        int initialDepth = context.XmlTextReader.Depth+1;

        if (context.XmlTextReader.IsEmptyElement) {
            // empty message, no need to do anything else
            return;
        }

        while (true) {
            // read all the tags that we can, until we are back at the initial depth of this messages' tag
            context.XmlTextReader.Read();
            if ((context.XmlTextReader.Depth == initialDepth) &&
                    (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)) {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);
                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                }
                context.ErrorBag.PopContext();

            } else if (context.XmlTextReader.Depth < initialDepth) {
                // until we no longer see the tags which are the children of this message
                break;
            }
        }
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    /// <returns>true if a tag has been found and read. false otherwise</returns>
    protected override bool ReadFromXMLElem(DeserializationContext context)  {
        // Inherited tags are tried first, so a tag name reused here would be read by the base
        // class.
        if (base.ReadFromXMLElem(context)) {
            return true;
        }

        switch (context.XmlTextReader.Name) {
        case "code":
            Code = XMLTools.ReadMandatoryStringInElement(context);
            return true;
        case "labels":
            // The "labels" wrapper holds "label" items. Items are appended to the current list, so
            // reading into an object that already has entries adds to them rather than replacing
            // them.
            ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
            return true;
        case "descriptions":
            // Items are appended the same way as for labels.
            ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
            return true;
        }

        return false;
    }

    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MLoggingDetailBaseInfo");
        }
        // Type marker only when needed, as in the base class.
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
        }

        WriteToXMLElem(context);

        context.XmlTextWriter.WriteEndElement();
    }


    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    protected override void WriteToXMLElem(SerializationContext context) {
    // Base fields are written first. The readers match by name, not position, so this order is for
    // output consistency only.
    base.WriteToXMLElem(context);
    XMLTools.WriteMandatoryStringInElement(Code, context, "code");
    // The wrapper element is always written, even for an empty list. The reader then sees an empty
    // "labels" element and leaves the list as it is.
    context.XmlTextWriter.WriteStartElement("labels");
    foreach ( MLocalizedValueChangeInfo el in Labels) {
        // Passing the element type as defaultType means sdstype appears only for subclasses of
        // MLocalizedValueChangeInfo.
        el.WriteToXML(context, "label", typeof(MLocalizedValueChangeInfo));
    }
    context.XmlTextWriter.WriteEndElement();
    context.XmlTextWriter.WriteStartElement("descriptions");
    foreach ( MLocalizedValueChangeInfo el in Descriptions) {
        el.WriteToXML(context, "description", typeof(MLocalizedValueChangeInfo));
    }
    context.XmlTextWriter.WriteEndElement();
}


    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    public override void WriteToJSON(SerializationContext context, Type defaultType) {
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
        // Property-name form; must be called inside an open object.
        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MLoggingDetailBaseInfo");
        }
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object's fields to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected override void WriteToJSONElem(SerializationContext context) {
    // Base fields first, then this class's own fields.
    base.WriteToJSONElem(context);
    JSONTools.WriteMandatoryStringInElement(Code, context, "code");
    context.JsonTextWriter.WritePropertyName("labels");
    // Empty lists are written as [] rather than left out.
    context.JsonTextWriter.WriteStartArray();
    foreach ( MLocalizedValueChangeInfo el in Labels ) {
        // The no-name overload is used because array items are bare objects. The type marker
        // appears only for subclasses.
        el.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
    }
    context.JsonTextWriter.WriteEndArray();
    context.JsonTextWriter.WritePropertyName("descriptions");
    context.JsonTextWriter.WriteStartArray();
    foreach ( MLocalizedValueChangeInfo el in Descriptions ) {
        el.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
    }
    context.JsonTextWriter.WriteEndArray();
}


        


    /// <summary>
    /// Read the object from an <i>already opened</i> JSON document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the JSON document being read.</param>
    public override void ReadFromJSON(DeserializationContext context) {
        // Same loop as the base. It is repeated here only because every ReadFromJSON in this file
        // is generated the same way; name lookup still goes through the virtual ReadFromJSONElem.
        while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
            // read all the tags that we can, until we run out of tags
            if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    context.JsonTextReader.Skip();
                }
            }
            context.JsonTextReader.Read();
        }
    }

    /// <summary>
    /// Read the object's fields from JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected override bool ReadFromJSONElem(DeserializationContext context) {
        if (base.ReadFromJSONElem(context)) {
            return true;
        }

        // The base class gets the name first, so a derived field with the same name as an
        // inherited one would never be read.
        switch (context.JsonTextReader.Value.ToString()) {
        case "code":
            Code = JSONTools.ReadMandatoryStringInElement(context);
            return true;
        case "labels":
            ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
            return true;
        case "descriptions":
            ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
            return true;
        }

        return false;
    }
}


/// <summary>
/// Message to hold an AuthorityListEntry update
/// </summary>
[Serializable]
public class MAuthorityListEntryUpdateLogInfo : MLoggingDetailBaseInfo {
    /// <summary>
    /// New state.
    /// </summary>
    public MValueChangeInfo State;

    /// <summary>
    /// Updated notification information
    /// </summary>
    public MAuthorityListEntryNotificationChangeInfo Notifications;

    public MAuthorityListEntryUpdateLogInfo() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Object to copy</param>
    public MAuthorityListEntryUpdateLogInfo(
        MAuthorityListEntryUpdateLogInfo toCopy
        ) : base (toCopy) {
        // Clones through the runtime type's copy constructor, so a subclass of MValueChangeInfo
        // stays that subclass. Every type stored here needs a public constructor taking one
        // argument of its own type, or Activator.CreateInstance throws. Null stays null.
        this.State = toCopy.State == null ? null : (MValueChangeInfo) Activator.CreateInstance(toCopy.State.GetType(), new object[] {toCopy.State});
        // Same rule as State: the concrete type of Notifications must expose a copy constructor,
        // and the copy keeps that concrete type instead of falling back to the declared one.
        this.Notifications = toCopy.Notifications == null ? null : (MAuthorityListEntryNotificationChangeInfo) Activator.CreateInstance(toCopy.Notifications.GetType(), new object[] {toCopy.Notifications});
    }

    /// <summary>
    /// Initialize the object to default values.
    /// </summary>
    /// <example>
    /// MyObject::Initialize()
    /// {
    ///     base.Initialize();
    ///     MySubField.Initialize();
    /// }
    /// </example>
    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    private void InitializeSpecificFields() {
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    public override void ReadFromXML(DeserializationContext context) {
        // Same child-depth loop, through the virtual ReadFromXMLElem.
        int initialDepth = context.XmlTextReader.Depth+1;

        if (context.XmlTextReader.IsEmptyElement) {
            // empty message, no need to do anything else
            return;
        }

        while (true) {
            // read all the tags that we can, until we are back at the initial depth of this messages' tag
            context.XmlTextReader.Read();
            if ((context.XmlTextReader.Depth == initialDepth) &&
                    (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)) {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);
                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                }
                context.ErrorBag.PopContext();

            } else if (context.XmlTextReader.Depth < initialDepth) {
                // until we no longer see the tags which are the children of this message
                break;
            }
        }
    }

    /// <summary>
    /// Read the object from an <i>already opened</i> XML document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the XML document being read.</param>
    /// <returns>true if a tag has been found and read. false otherwise</returns>
    protected override bool ReadFromXMLElem(DeserializationContext context)  {
        // Inherited tags (code, labels, descriptions) are tried first, so they take precedence.
        if (base.ReadFromXMLElem(context)) {
            return true;
        }

        switch (context.XmlTextReader.Name) {
        case "state":
            // The element may carry an sdstype attribute naming a subclass. The result is cast
            // back to the declared type.
            State = (MValueChangeInfo) XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
            return true;
        case "notifications":
            Notifications = (MAuthorityListEntryNotificationChangeInfo) XMLTools.ReadCompatibleObject(context, typeof(MAuthorityListEntryNotificationChangeInfo));
            return true;
        }

        return false;
    }

    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MAuthorityListEntryUpdateLogInfo");
        }
        // Type marker only when needed, so readers expecting MLoggingDetail or
        // MLoggingDetailBaseInfo can still recover this type.
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
        }

        WriteToXMLElem(context);

        context.XmlTextWriter.WriteEndElement();
    }


    /// <summary>
    /// Write the object to XML.
    /// </summary>
    /// <param name="context">information regarding the target XML document.</param>
    protected override void WriteToXMLElem(SerializationContext context) {
    base.WriteToXMLElem(context);
    // The declared type is passed so the helper can mark any subclass instance with sdstype.
    XMLTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
    XMLTools.WriteMessageInElement(Notifications, context, "notifications", typeof(MAuthorityListEntryNotificationChangeInfo));
}


    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    public override void WriteToJSON(SerializationContext context, Type defaultType) {
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    /// <param name="rootTagOverride">tag to use for that message. If null, use a default tag</param>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
        // Property-name form; must be called inside an open object.
        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MAuthorityListEntryUpdateLogInfo");
        }
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        WriteToJSONElem(context);

        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Write the object's fields to JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected override void WriteToJSONElem(SerializationContext context) {
    base.WriteToJSONElem(context);
    // The declared type is passed so subclasses can be identified when read back.
    JSONTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
    JSONTools.WriteMessageInElement(Notifications, context, "notifications", typeof(MAuthorityListEntryNotificationChangeInfo));
}


        


    /// <summary>
    /// Read the object from an <i>already opened</i> JSON document. This function
    /// should not be called directly. 
    /// </summary>
    /// <param name="context">information regarding the JSON document being read.</param>
    public override void ReadFromJSON(DeserializationContext context) {
        // Same loop; the virtual ReadFromJSONElem handles names from this class and all its bases.
        while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
            // read all the tags that we can, until we run out of tags
            if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    context.JsonTextReader.Skip();
                }
            }
            context.JsonTextReader.Read();
        }
    }

    /// <summary>
    /// Read the object's fields from JSON.
    /// </summary>
    /// <param name="context">information regarding the target JSON document.</param>
    protected override bool ReadFromJSONElem(DeserializationContext context) {
        if (base.ReadFromJSONElem(context)) {
            return true;
        }

        // Inherited names are taken first by base.ReadFromJSONElem, so these cases only see names
        // the base chain rejected.
        switch (context.JsonTextReader.Value.ToString()) {
        case "state":
            // Moves the reader from the property name onto the value token before
            // ReadCompatibleObject reads it. The inherited fields are read without this step, so
            // each helper expects the reader at a different position.
            context.JsonTextReader.Read();
            State = (MValueChangeInfo) JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
            return true;
        case "notifications":
            // Moves onto the value token of "notifications", as for "state".
            context.JsonTextReader.Read();
            Notifications = (MAuthorityListEntryNotificationChangeInfo) JSONTools.ReadCompatibleObject(context, typeof(MAuthorityListEntryNotificationChangeInfo));
            return true;
        }

        return false;
    }
}

}
