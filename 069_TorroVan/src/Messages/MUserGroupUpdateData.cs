/*
 * Extends MUserGroupBaseData with a list of MSecurityRule entries. The list is serialized as a
 * wrapper holding one item per rule: an XML securityRules element with securityRule children, or a
 * JSON securityRules array. The drivers follow the same pattern as the other message classes, with
 * inherited fields handled first through the virtual per-field hooks. Copying creates a new list
 * that shares the rule objects with the source.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using System.Collections.Generic;

    using TorroVan.LowLevel;

    using Newtonsoft.Json;

    using ZalmeZa.Tools;
//<HeaderAndNameSpace>

using System;

//</HeaderAndNameSpace>
//<UsingsNameSpaces>

//</UsingsNameSpaces>

    [Serializable]
    public class MUserGroupUpdateData : MUserGroupBaseData
    {
        /// <summary>
        /// Starts as an empty List, so a new instance writes an empty wrapper. Each entry must be
        /// non-null, because writing calls a method on it.
        /// </summary>
        public IList<MSecurityRule> SecurityRules = new List<MSecurityRule>();
        //<AttributesOrDeclarations>
//</AttributesOrDeclarations>

        #region Initialization
        public MUserGroupUpdateData()
        {
            //<ConstructorCustom>
//</ConstructorCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// new List&lt;MSecurityRule&gt;(…) copies references only. The copy gets its own list, so
        /// adding or removing rules does not affect the source, but the MSecurityRule objects are
        /// shared. toCopy.SecurityRules must not be null.
        /// </summary>
        public MUserGroupUpdateData(MUserGroupUpdateData toCopy) : base(toCopy)
        {
            //<CopyCustom0>
//</CopyCustom0>
            SecurityRules = new List<MSecurityRule>(toCopy.SecurityRules);
            //<CopyCustom99>
//</CopyCustom99>
        }
        
        /// <summary>
        /// base.Initialize() runs first, so inherited setup comes before this class's setup.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            //<InitializeCustom>
//</InitializeCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// This method is private, so the base class's method of the same name still runs through
        /// base.Initialize().
        /// </summary>
        private void InitializeSpecificFields()
        {
            //<InitializeSpecificFieldsCustom>
//</InitializeSpecificFieldsCustom>
        }
        #endregion Initialization

        #region Xml Serialization
        /// <summary>
        /// Same walk as the base driver: direct children only, stopping at this element's end tag.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            //<ReadFromXMLCustom_Begin>
//</ReadFromXMLCustom_Begin>
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element leaves SecurityRules as it was.
            if (context.XmlTextReader.IsEmptyElement)
            {
                //<ReadFromXMLCustomIsEmptyElement>
//</ReadFromXMLCustomIsEmptyElement>
                return;
            }
            //<ReadFromXMLCustomAfterIsEmptyElement>
//</ReadFromXMLCustomAfterIsEmptyElement>
            while (context.XmlTextReader.Read())
            {
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    // Scopes error-bag entries to this child until the PopContext below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    //<ReadFromXMLCustomInLoop>
//</ReadFromXMLCustomInLoop>
                    if (!ReadFromXMLElem(context))
                    {
                        // Unknown children raise a warning and are then passed over.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                    continue;
                }
                // Reached this element's end tag or the end of input.
                if (context.XmlTextReader.Depth < depth)
                {
                    //<ReadFromXMLCustomAfterInLoop>
//</ReadFromXMLCustomAfterInLoop>
                    break;
                }
            }
            //<ReadFromXMLCustom_End>
//</ReadFromXMLCustom_End>
        }

        /// <summary>
        /// Inherited names go to the base hook first; only securityRules is matched here.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            //<ReadFromXMLCustomElem_Begin>
//</ReadFromXMLCustomElem_Begin>
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
            case "securityRules":
                // The existing list instance is passed to the helper instead of a new list being
                // assigned. "securityRule" is the item tag and MSecurityRule the expected item
                // type.
                ListTools<MSecurityRule>.ReadListInElement(this.SecurityRules, context, "securityRule", typeof(MSecurityRule));
                //<ReadXMLAttributeCustom_securityRules>
//</ReadXMLAttributeCustom_securityRules>
                return true;
            //<ReadFromXMLCustomAdditional>
//</ReadFromXMLCustomAdditional>
            }
            //<ReadFromXMLCustomElem_AfterCaseStatement>
//</ReadFromXMLCustomElem_AfterCaseStatement>
            return false;
        }

        /// <summary>
        /// The root element defaults to "MUserGroupUpdateData".
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //<WriteToXMLCustom_Begin>
//</WriteToXMLCustom_Begin>
            if (rootTagOverride != null)
            {
                // override forced
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MUserGroupUpdateData");
            }
            // Written only when the expected type differs from this instance's runtime type.
            if ((defaultType != null) && !defaultType.Equals(this.GetType()))
            {
                // type is not guessed and need to be clarified since it is not the default one
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            //<WriteToXMLCustomAfterOpenStart>
//</WriteToXMLCustomAfterOpenStart>
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
            //<WriteToXMLCustom_End>
//</WriteToXMLCustom_End>
        }

        /// <summary>
        /// Inherited fields first, then the securityRules wrapper.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            //<WriteToXMLCustomElem_Begin>
//</WriteToXMLCustomElem_Begin>
            base.WriteToXMLElem(context);
            // The wrapper is always written; with zero rules it is an empty securityRules element.
            context.XmlTextWriter.WriteStartElement("securityRules");
            foreach (MSecurityRule cur_securityRule in SecurityRules)
            {
                // Each rule writes its own element under the tag securityRule, with MSecurityRule
                // passed as the expected type.
                cur_securityRule.WriteToXML(context, "securityRule", typeof(MSecurityRule));
                //<WriteXMLElementCustomG_securityRule>
//</WriteXMLElementCustomG_securityRule>
            }
            //<WriteXMLElementCustomF_securityRules>
//</WriteXMLElementCustomF_securityRules>
            context.XmlTextWriter.WriteEndElement();
            //<WriteToXMLCustomElem_End>
//</WriteToXMLCustomElem_End>
        }
        #endregion Xml Serialization

        #region Json Serialization
        /// <summary>
        /// Unnamed form, for array items or places where the name is already written.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            //<WriteToJSONCustom_Begin>
//</WriteToJSONCustom_Begin>
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && !defaultType.Equals(this.GetType()))
            {
                // type is not guessed and need to be clarified since it is not the default one
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            //<WriteToJSONCustomAfterOpenStart>
//</WriteToJSONCustomAfterOpenStart>
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
            //<WriteToJSONCustom_End>
//</WriteToJSONCustom_End>
        }

        /// <summary>
        /// Named form; the writer must be inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //<WriteToJSONCustom_Begin>
//</WriteToJSONCustom_Begin>
            if (rootTagOverride != null)
            {
                // override forced
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MUserGroupUpdateData");
            }
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && !defaultType.Equals(this.GetType()))
            {
                // type is not guessed and need to be clarified since it is not the default one
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            //<WriteToJSONCustomAfterOpenStart>
//</WriteToJSONCustomAfterOpenStart>
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
            //<WriteToJSONCustom_End>
//</WriteToJSONCustom_End>
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            //<WriteToJSONCustomElem_Begin>
//</WriteToJSONCustomElem_Begin>
            base.WriteToJSONElem(context);
            // Always written; zero rules produce an empty array.
            context.JsonTextWriter.WritePropertyName("securityRules");
            context.JsonTextWriter.WriteStartArray();
            foreach (MSecurityRule cur_securityRule in SecurityRules)
            {
                // The overload without a name is used because array items carry no property names.
                cur_securityRule.WriteToJSON(context, typeof(MSecurityRule));
                //<WriteJSONElementCustomG_securityRule>
//</WriteJSONElementCustomG_securityRule>
            }
            //<WriteJSONElementCustomF_securityRules>
//</WriteJSONElementCustomF_securityRules>
            context.JsonTextWriter.WriteEndArray();
            //<WriteToJSONCustomElem_End>
//</WriteToJSONCustomElem_End>
        }

        /// <summary>
        /// Loops until the first EndObject reached between properties, so the rules array must be
        /// fully consumed by its helper.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            //<ReadFromJSONCustom_Begin>
//</ReadFromJSONCustom_Begin>
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // When every hook declines, Skip drops the property's whole value.
                    if (!ReadFromJSONElem(context))
                    {
                        //<ReadFromJSONCustomError>
//</ReadFromJSONCustomError>
                        context.JsonTextReader.Skip();
                    }
                }
                // Moves on to the next token; the loop condition then checks for this object's
                // EndObject.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// The base hook is tried first and must leave the reader on the name if it declines.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            //<ReadFromJSONCustomElem_Begin>
//</ReadFromJSONCustomElem_Begin>
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString())
            {
            case "securityRules":
                // No Read is done first, so the helper starts with the reader still on the
                // securityRules name. Rules are read into the existing list instance.
                ListTools<MSecurityRule>.ReadListInJsonElement(this.SecurityRules, context, "securityRule", typeof(MSecurityRule));
                //<ReadJSONAttributeCustom_securityRules>
//</ReadJSONAttributeCustom_securityRules>
                return true;
            //<ReadFromJSONCustomAdditional>
//</ReadFromJSONCustomAdditional>
                //<ReadJSONAttributeCustomLast>
//</ReadJSONAttributeCustomLast>
            }
            //<ReadFromJSONCustomElem_AfterCaseStatement>
//</ReadFromJSONCustomElem_AfterCaseStatement>
            return false;
        }
        //<AdditionalCode>
//</AdditionalCode>

        #endregion Json Serialization

    }
}
