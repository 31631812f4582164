/*
 * Carries search filters for task types on top of the inherited MSearchCriteria fields: three
 * optional text values, nine lists of MCode entries and a set of sort column names, and it
 * serializes all of them to and from XML and JSON. The writers emit the base fields first and then
 * this class's fields, and the readers try the base class on each element or property before their
 * own cases. Whenever the runtime type differs from the declared default type, the writers record
 * it in an "sdstype" attribute or property. Unknown XML tags become warnings in the context's
 * ErrorBag, while unknown JSON properties are skipped.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;

using ZalmeZa.Tools;

using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
[Serializable]
public class MTaskTypeSearchCriteria : MSearchCriteria
{
    #region fields
    /// <summary>
    /// Sort column identifiers, which the shown code only gathers into ALL_SORTING_SORTCOLUMN and
    /// never reads elsewhere.
    /// </summary>
    public const string SORTING_SORTCOLUMN_CODE = "CODE";
    public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
    public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
    /// <summary>
    /// These three strings stay null from the default constructor and pass through the Optional
    /// string helpers in both XML and JSON, so a null value is a valid state.
    /// </summary>
    public String CodeContaining;
    public String LabelContaining;
    public String DescriptionContaining;
    /// <summary>
    /// This is an instance field rather than a constant, so each object builds its own array, in
    /// the order code, label, description.
    /// </summary>
    public string[] ALL_SORTING_SORTCOLUMN = new string[] {
        SORTING_SORTCOLUMN_CODE,
        SORTING_SORTCOLUMN_LABEL,
        SORTING_SORTCOLUMN_DESCRIPTION
    };
    /// <summary>
    /// Every list starts empty and non-null, so the serialization loops can iterate without null
    /// checks. If a caller assigns null, the copy constructor's List constructor throws
    /// ArgumentNullException and the write loops fail. The lists come in three groups of Users,
    /// Groups and an unqualified list, and each list has its own XML item tag.
    /// </summary>
    public IList<MCode> AllowedToUsers = new List<MCode>();
    public IList<MCode> AllowedToGroups = new List<MCode>();
    public IList<MCode> AllowedTo = new List<MCode>();
    public IList<MCode> SupervisedByUsers = new List<MCode>();
    public IList<MCode> SupervisedByGroups = new List<MCode>();
    public IList<MCode> SupervisedBy = new List<MCode>();
    public IList<MCode> CreatableByUsers = new List<MCode>();
    public IList<MCode> CreatableByGroups = new List<MCode>();
    public IList<MCode> CreatableBy = new List<MCode>();
    #endregion

    #region constructors & destructor
    /// <summary>
    /// After construction the strings are null and the lists are empty, and then the same hook that
    /// Initialize calls runs.
    /// </summary>
    public MTaskTypeSearchCriteria()
    {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Copies the inherited state through the base constructor. The strings are shared, which is
    /// harmless because strings are immutable. Each list is a new List holding the same MCode
    /// references, so adding to or removing from the copy leaves toCopy unchanged, but changing an
    /// MCode element is visible from both objects.
    /// </summary>
    public MTaskTypeSearchCriteria(MTaskTypeSearchCriteria toCopy) : base(toCopy)
    {
        CodeContaining = toCopy.CodeContaining;
        LabelContaining = toCopy.LabelContaining;
        DescriptionContaining = toCopy.DescriptionContaining;
        AllowedToUsers = new List<MCode>(toCopy.AllowedToUsers);
        AllowedToGroups = new List<MCode>(toCopy.AllowedToGroups);
        AllowedTo = new List<MCode>(toCopy.AllowedTo);
        SupervisedByUsers = new List<MCode>(toCopy.SupervisedByUsers);
        SupervisedByGroups = new List<MCode>(toCopy.SupervisedByGroups);
        SupervisedBy = new List<MCode>(toCopy.SupervisedBy);
        CreatableByUsers = new List<MCode>(toCopy.CreatableByUsers);
        CreatableByGroups = new List<MCode>(toCopy.CreatableByGroups);
        CreatableBy = new List<MCode>(toCopy.CreatableBy);
    }
    #endregion

    #region components of IInitializable
    #region implementation of IInitializable

    /// <summary>
    /// The base class resets first and then the specific hook runs. Neither step clears the filter
    /// strings or the nine lists, so their values survive Initialize.
    /// </summary>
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
    /// Expects the reader to be positioned on this object's own start element and reads its direct
    /// children, which sit one level deeper. For example, if the element is at depth 2, the
    /// children are at depth 3, and the loop ends when the reader returns to depth 2 on the end
    /// tag.
    /// </summary>
    public override void ReadFromXML(DeserializationContext context)
    {
        int readingDepth = context.XmlTextReader.Depth + 1;
        // A self-closing element has no children and no end tag, so reading further here would
        // consume the nodes of the parent element.
        if (context.XmlTextReader.IsEmptyElement)
            return;
        while (true)
        {
            context.XmlTextReader.Read();
            // Only elements at exactly the child depth are dispatched. Text, whitespace and deeper
            // nodes fall through, and because neither branch matches them, the unread contents of
            // an unknown tag are skipped by the loop.
            if ((context.XmlTextReader.Depth == readingDepth)
                && (context.XmlTextReader.NodeType == XmlNodeType.Element))
            {
                // Pushes the tag name onto the error context so that any warning or error raised
                // while reading this child is reported under it, and pops it after the child is
                // handled.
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
    /// The base class gets the first chance at every tag, so a tag name it handles can never reach
    /// the cases below. Returning false tells ReadFromXML to log the "Unknown tag read" warning.
    /// </summary>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
        if (base.ReadFromXMLElem(context))
            return true;
        switch (context.XmlTextReader.Name)
        {
            case "codeContaining":
                CodeContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                return true;
            case "labelContaining":
                LabelContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                return true;
            case "descriptionContaining":
                DescriptionContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                return true;
            case "allowedToUsers":
                // Each item tag name passed here must match the one used in WriteToXMLElem, or a
                // written file will not read back.
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(AllowedToUsers, context, "allowedToUser", typeof(MCode));
                return true;
            case "allowedToGroups":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(AllowedToGroups, context, "allowedToGroup", typeof(MCode));
                return true;
            case "allowedTo":
                // The item tag here is "user", not a singular form of the wrapper name. Likewise
                // supervisedBy uses "supervisor" and creatableBy uses "creator".
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(AllowedTo, context, "user", typeof(MCode));
                return true;
            case "supervisedByUsers":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(SupervisedByUsers, context, "supervisedByUser", typeof(MCode));
                return true;
            case "supervisedByGroups":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(SupervisedByGroups, context, "supervisedByGroup", typeof(MCode));
                return true;
            case "supervisedBy":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(SupervisedBy, context, "supervisor", typeof(MCode));
                return true;
            case "creatableByUsers":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(CreatableByUsers, context, "creatableByUser", typeof(MCode));
                return true;
            case "creatableByGroups":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(CreatableByGroups, context, "creatableByGroup", typeof(MCode));
                return true;
            case "creatableBy":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(CreatableBy, context, "creator", typeof(MCode));
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// With no rootTagOverride the element is named after the class. The sdstype attribute lets a
    /// reader that expects defaultType recognize a subclass instance. When defaultType is null, no
    /// attribute is written.
    /// </summary>
    public override void WriteToXML(SerializationContext context, String? rootTagOverride, Type? defaultType)
    {
        if (rootTagOverride != null)
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        else
            context.XmlTextWriter.WriteStartElement("MTaskTypeSearchCriteria");
        if ((defaultType is not null) && !defaultType.Equals(GetType()))
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// The order is base fields, then the three strings, then the nine list wrappers. Each wrapper
    /// is written even when its list is empty. For example, an empty AllowedToUsers still produces
    /// an empty allowedToUsers element containing no allowedToUser children.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context)
    {
        base.WriteToXMLElem(context);
        ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
        ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
        ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
        context.XmlTextWriter.WriteStartElement("allowedToUsers");
        foreach (MCode anonVar in AllowedToUsers)
        {
            // Passing typeof(MCode) as the default type gives each item the same type marking rule
            // as WriteToXML above.
            anonVar.WriteToXML(context, "allowedToUser", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("allowedToGroups");
        foreach (MCode anonVar1 in AllowedToGroups)
        {
            anonVar1.WriteToXML(context, "allowedToGroup", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("allowedTo");
        foreach (MCode anonVar2 in AllowedTo)
        {
            anonVar2.WriteToXML(context, "user", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("supervisedByUsers");
        foreach (MCode anonVar3 in SupervisedByUsers)
        {
            anonVar3.WriteToXML(context, "supervisedByUser", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("supervisedByGroups");
        foreach (MCode anonVar4 in SupervisedByGroups)
        {
            anonVar4.WriteToXML(context, "supervisedByGroup", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("supervisedBy");
        foreach (MCode anonVar5 in SupervisedBy)
        {
            anonVar5.WriteToXML(context, "supervisor", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("creatableByUsers");
        foreach (MCode anonVar6 in CreatableByUsers)
        {
            anonVar6.WriteToXML(context, "creatableByUser", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("creatableByGroups");
        foreach (MCode anonVar7 in CreatableByGroups)
        {
            anonVar7.WriteToXML(context, "creatableByGroup", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
        context.XmlTextWriter.WriteStartElement("creatableBy");
        foreach (MCode anonVar8 in CreatableBy)
        {
            anonVar8.WriteToXML(context, "creator", typeof(MCode));
        }
        context.XmlTextWriter.WriteEndElement();
    }
    #endregion

    #region Json Serialization
    /// <summary>
    /// Writes an unnamed object, the form used for array items such as the MCode entries in
    /// WriteToJSONElem. The overload below writes a property name first, so that the object can sit
    /// as a named member of an enclosing object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type? defaultType)
    {
        context.JsonTextWriter.WriteStartObject();
        // The type marker is written as the object's first property, ahead of all field values.
        if ((defaultType is not null) && !defaultType.Equals(GetType()))
        {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
        WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// With no rootTagOverride the property is named after the class. The caller must already have
    /// an object open, because a property name is only valid inside a JSON object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, String? rootTagOverride, Type? defaultType)
    {
        if (rootTagOverride != null)
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        else
            context.JsonTextWriter.WritePropertyName("MTaskTypeSearchCriteria");
        context.JsonTextWriter.WriteStartObject();
        if ((defaultType is not null) && !defaultType.Equals(GetType()))
        {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
        WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Mirrors WriteToJSONElem's XML counterpart, except that each list becomes a JSON array with
    /// no item names. An empty list still writes its property with an empty array, for example
    /// "allowedToUsers": [].
    /// </summary>
    protected override void WriteToJSONElem(SerializationContext context)
    {
        base.WriteToJSONElem(context);
        ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
        ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
        ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
        context.JsonTextWriter.WritePropertyName("allowedToUsers");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar in AllowedToUsers)
        {
            anonVar.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("allowedToGroups");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar1 in AllowedToGroups)
        {
            anonVar1.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("allowedTo");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar2 in AllowedTo)
        {
            anonVar2.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("supervisedByUsers");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar3 in SupervisedByUsers)
        {
            anonVar3.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("supervisedByGroups");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar4 in SupervisedByGroups)
        {
            anonVar4.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("supervisedBy");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar5 in SupervisedBy)
        {
            anonVar5.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("creatableByUsers");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar6 in CreatableByUsers)
        {
            anonVar6.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("creatableByGroups");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar7 in CreatableByGroups)
        {
            anonVar7.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
        context.JsonTextWriter.WritePropertyName("creatableBy");
        context.JsonTextWriter.WriteStartArray();
        foreach (MCode anonVar8 in CreatableBy)
        {
            anonVar8.WriteToJSON(context, typeof(MCode));
        }
        context.JsonTextWriter.WriteEndArray();
    }

    /// <summary>
    /// Walks tokens until the closing EndObject. When the loop ends, the reader is left on that
    /// token and not past it.
    /// </summary>
    public override void ReadFromJSON(DeserializationContext context)
    {
        while (context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
            {
                // For an unrecognized property, Newtonsoft's Skip on a PropertyName token moves
                // past that property's whole value, including nested objects and arrays. The
                // following Read then advances to the next property.
                if (!ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
            }
            context.JsonTextReader.Read();
        }
    }

    /// <summary>
    /// The property name comes from the reader's Value while it sits on the PropertyName token. The
    /// base class is tried first, and unlike the reader in MTaskUpdateCommentLogInfo, the string
    /// and list helpers here are called with the reader still on the property name.
    /// </summary>
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
        if (base.ReadFromJSONElem(context))
            return true;
        switch (context.JsonTextReader.Value.ToString())
        {
            case "codeContaining":
                CodeContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "labelContaining":
                LabelContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "descriptionContaining":
                DescriptionContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                return true;
            case "allowedToUsers":
                // The item names are not present in the JSON that WriteToJSONElem writes, but they
                // are still passed to the list reader and are kept the same as in the XML cases.
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(AllowedToUsers, context, "allowedToUser", typeof(MCode));
                return true;
            case "allowedToGroups":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(AllowedToGroups, context, "allowedToGroup", typeof(MCode));
                return true;
            case "allowedTo":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(AllowedTo, context, "user", typeof(MCode));
                return true;
            case "supervisedByUsers":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(SupervisedByUsers, context, "supervisedByUser", typeof(MCode));
                return true;
            case "supervisedByGroups":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(SupervisedByGroups, context, "supervisedByGroup", typeof(MCode));
                return true;
            case "supervisedBy":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(SupervisedBy, context, "supervisor", typeof(MCode));
                return true;
            case "creatableByUsers":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(CreatableByUsers, context, "creatableByUser", typeof(MCode));
                return true;
            case "creatableByGroups":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(CreatableByGroups, context, "creatableByGroup", typeof(MCode));
                return true;
            case "creatableBy":
                ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(CreatableBy, context, "creator", typeof(MCode));
                return true;
            default:
                return false;
        }
    }
    #endregion
    #endregion
}
}
