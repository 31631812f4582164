/*
 * Logs a change to a task update comment as two MValueChangeInfo entries, one for the last update
 * date and one for the text, on top of the inherited MLoggingDetail fields. It follows the same
 * XML and JSON scheme as the other message classes: writers output base fields and then these two
 * nested messages, and readers let the base class claim each element or property before matching
 * "lastUpdateDate" or "text".
 */
using System;
using System.Xml;
using Newtonsoft.Json;

using ZalmeZa.Tools;

using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
[Serializable]
public class MTaskUpdateCommentLogInfo : MLoggingDetail
{
    #region fields
    /// <summary>
    /// Both fields start null and stay null unless they are set or read. The copy constructor keeps
    /// a null as null.
    /// </summary>
    public MValueChangeInfo LastUpdateDate;
    public MValueChangeInfo Text;
    #endregion

    #region constructors & destructor
    public MTaskUpdateCommentLogInfo()
    {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Activator.CreateInstance calls the runtime type's constructor that takes the source object,
    /// so a subclass of MValueChangeInfo is copied as that same subclass and not reduced to the
    /// base type. If that type has no constructor accepting such an argument, CreateInstance throws
    /// MissingMethodException.
    /// </summary>
    public MTaskUpdateCommentLogInfo(MTaskUpdateCommentLogInfo toCopy) : base(toCopy)
    {
        LastUpdateDate = toCopy.LastUpdateDate != null ? (MValueChangeInfo?)Activator.CreateInstance(toCopy.LastUpdateDate.GetType(), toCopy.LastUpdateDate) : null;
        Text = toCopy.Text != null ? (MValueChangeInfo?)Activator.CreateInstance(toCopy.Text.GetType(), toCopy.Text) : null;
    }
    #endregion

    #region components of IInitializable
    #region implementation of IInitializable

    public override void Initialize()
    {
        base.Initialize();
        InitializeSpecificFields();
    }
    #endregion
    #endregion

    #region private methods

    private void InitializeSpecificFields()
    {
    }
    #endregion

    #region standard serialization methods
    #region Xml Serialization
    /// <summary>
    /// Reads only the direct children of the current element. For an element at depth 1, the
    /// children are at depth 2, and the loop ends back at depth 1 on the closing tag. Deeper nodes
    /// left unread are passed over, and a self-closing element returns at once.
    /// </summary>
    public override void ReadFromXML(DeserializationContext context)
    {
        int readingDepth = context.XmlTextReader.Depth + 1;
        if (context.XmlTextReader.IsEmptyElement)
            return;
        while (true)
        {
            context.XmlTextReader.Read();
            if ((context.XmlTextReader.Depth == readingDepth)
                && (context.XmlTextReader.NodeType == XmlNodeType.Element))
            {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);
                if (!ReadFromXMLElem(context))
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                context.ErrorBag.PopContext();
            }
            else if (context.XmlTextReader.Depth < readingDepth)
                break;
        }
    }

    /// <summary>
    /// Tags handled by the base class are checked first. ReadCompatibleObject's result is cast
    /// explicitly, so an object that is not an MValueChangeInfo raises InvalidCastException instead
    /// of becoming null.
    /// </summary>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
        if (base.ReadFromXMLElem(context))
            return true;
        switch (context.XmlTextReader.Name)
        {
            case "lastUpdateDate":
                LastUpdateDate = (MValueChangeInfo?)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                return true;
            case "text":
                Text = (MValueChangeInfo?)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// The sdstype attribute is added only when defaultType is given and differs from the runtime
    /// type.
    /// </summary>
    public override void WriteToXML(SerializationContext context, String? rootTagOverride, Type? defaultType)
    {
        if (rootTagOverride != null)
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        else
            context.XmlTextWriter.WriteStartElement("MTaskUpdateCommentLogInfo");
        if ((defaultType is not null) && !defaultType.Equals(GetType()))
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Each nested message is written under its own tag, with MValueChangeInfo passed as the
    /// declared type for the helper.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context)
    {
        base.WriteToXMLElem(context);
        ZalmeZa.Tools.XMLTools.WriteMessageInElement(LastUpdateDate, context, "lastUpdateDate", typeof(MValueChangeInfo));
        ZalmeZa.Tools.XMLTools.WriteMessageInElement(Text, context, "text", typeof(MValueChangeInfo));
    }
    #endregion

    #region Json Serialization
    /// <summary>
    /// The unnamed form is for use where no property name precedes it, such as an array item. The
    /// overload below first writes a property name.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type? defaultType)
    {
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType is not null) && !defaultType.Equals(GetType()))
        {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
        WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, String? rootTagOverride, Type? defaultType)
    {
        if (rootTagOverride != null)
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        else
            context.JsonTextWriter.WritePropertyName("MTaskUpdateCommentLogInfo");
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType is not null) && !defaultType.Equals(GetType()))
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
        ZalmeZa.Tools.JSONTools.WriteMessageInElement(LastUpdateDate, context, "lastUpdateDate", typeof(MValueChangeInfo));
        ZalmeZa.Tools.JSONTools.WriteMessageInElement(Text, context, "text", typeof(MValueChangeInfo));
    }

    /// <summary>
    /// Stops on the object's EndObject token. Unknown properties have their values skipped so the
    /// loop stays aligned on property names.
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
    /// Each case first moves the reader from the property name onto its value token, and only then
    /// calls ReadCompatibleObject, so the helper starts on the value itself.
    /// </summary>
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
        if (base.ReadFromJSONElem(context))
            return true;
        switch (context.JsonTextReader.Value.ToString())
        {
            case "lastUpdateDate":
                context.JsonTextReader.Read();
                LastUpdateDate = (MValueChangeInfo?)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                return true;
            case "text":
                context.JsonTextReader.Read();
                Text = (MValueChangeInfo?)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                return true;
            default:
                return false;
        }
    }
    #endregion
    #endregion
}
}
