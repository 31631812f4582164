/*
 * Extends the update payload with a Code field and appends code after all inherited fields in both
 * XML and JSON. Construction, copying and Initialize each do the base class's part before this
 * class's part. The read hooks ask the base hook first, so code is matched here only when no class
 * further up recognised the name. The drivers repeat the base pattern but use this class's root
 * name.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;

    using TorroVan.LowLevel;

    using Newtonsoft.Json;

    using ZalmeZa.Tools;
//<HeaderAndNameSpace>

using System;

//</HeaderAndNameSpace>
//<UsingsNameSpaces>

//</UsingsNameSpaces>

    [Serializable]
    public class MUserGroupCreateData : MUserGroupUpdateData
    {
        /// <summary>
        /// Deep-copied through its runtime type's copy constructor; null is kept.
        /// </summary>
        public MCode Code;
        //<AttributesOrDeclarations>
//</AttributesOrDeclarations>

        #region Initialization
        public MUserGroupCreateData()
        {
            //<ConstructorCustom>
//</ConstructorCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// base(toCopy) copies every inherited field, including the security rules, before Code is
        /// copied here.
        /// </summary>
        public MUserGroupCreateData(MUserGroupCreateData toCopy) : base(toCopy)
        {
            //<CopyCustom0>
//</CopyCustom0>
            Code = (toCopy.Code != null)?((MCode)toCopy.Code.GetType().GetConstructor(new Type[] { toCopy.Code.GetType() }).Invoke(new object[] { toCopy.Code })):null;
            //<CopyCustom99>
//</CopyCustom99>
        }
        
        /// <summary>
        /// base.Initialize() runs first, so inherited setup is finished before this class's setup
        /// runs.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            //<InitializeCustom>
//</InitializeCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// This method is private and separate from the same-named methods of the base classes.
        /// Only this class's constructor and Initialize call it.
        /// </summary>
        private void InitializeSpecificFields()
        {
            //<InitializeSpecificFieldsCustom>
//</InitializeSpecificFieldsCustom>
        }
        #endregion Initialization

        #region Xml Serialization
        /// <summary>
        /// Same walk as the base driver. Each direct child (this element's depth + 1) goes to the
        /// virtual ReadFromXMLElem, and the loop stops at the first shallower node.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            //<ReadFromXMLCustom_Begin>
//</ReadFromXMLCustom_Begin>
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has nothing to read, so every field keeps its current value.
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
                    // Must be paired with the PopContext below so that error-bag entries stay
                    // scoped to this child.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    //<ReadFromXMLCustomInLoop>
//</ReadFromXMLCustomInLoop>
                    if (!ReadFromXMLElem(context))
                    {
                        // Unknown children are only warned about; their nested content is passed
                        // over by the depth check.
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
        /// Inherited names such as securityRules are tried by the base hook first. Only a name that
        /// no base class accepts reaches the switch below.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            //<ReadFromXMLCustomElem_Begin>
//</ReadFromXMLCustomElem_Begin>
            if (base.ReadFromXMLElem(context))
            {
                // The base class consumed the element, so it must not be matched again here.
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
            case "code":
                // A repeated code element overwrites the earlier value.
                Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                //<ReadXMLAttributeCustom_code>
//</ReadXMLAttributeCustom_code>
                return true;
            //<ReadFromXMLCustomAdditional>
//</ReadFromXMLCustomAdditional>
            }
            //<ReadFromXMLCustomElem_AfterCaseStatement>
//</ReadFromXMLCustomElem_AfterCaseStatement>
            return false;
        }

        /// <summary>
        /// The root element defaults to "MUserGroupCreateData". The fields come from the runtime
        /// type's WriteToXMLElem.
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
                context.XmlTextWriter.WriteStartElement("MUserGroupCreateData");
            }
            // Example: with defaultType MUserGroupUpdateData the element gets
            // sdstype="MUserGroupCreateData"; with defaultType MUserGroupCreateData it gets no
            // attribute.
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
        /// Base fields first, then code last, so in the output code comes after securityRules.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            //<WriteToXMLCustomElem_Begin>
//</WriteToXMLCustomElem_Begin>
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            //<WriteXMLAttributeCustom_code>
//</WriteXMLAttributeCustom_code>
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
        /// Named form; the writer must be inside an enclosing object when this is called.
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
                context.JsonTextWriter.WritePropertyName("MUserGroupCreateData");
            }
            context.JsonTextWriter.WriteStartObject();
            // sdstype comes first, ahead of every field property.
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
        /// Same order as the XML form: inherited properties first, then code.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            //<WriteToJSONCustomElem_Begin>
//</WriteToJSONCustomElem_Begin>
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            //<WriteJSONAttributeCustom_code>
//</WriteJSONAttributeCustom_code>
            //<WriteToJSONCustomElem_End>
//</WriteToJSONCustomElem_End>
        }

        /// <summary>
        /// Same token walk as the base type. The loop ends at the first EndObject reached between
        /// properties, and unknown properties are skipped whole.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            //<ReadFromJSONCustom_Begin>
//</ReadFromJSONCustom_Begin>
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // When every hook up the chain declines, the reader is still on the name, and
                    // Skip drops that property's value.
                    if (!ReadFromJSONElem(context))
                    {
                        //<ReadFromJSONCustomError>
//</ReadFromJSONCustomError>
                        context.JsonTextReader.Skip();
                    }
                }
                // Moves to the next token; the loop condition then checks for this object's
                // EndObject.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// The switch reads the name from the reader's Value, so a base hook that declines must
        /// leave the reader on the property name.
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
            case "code":
                // Steps from the name onto the value that ReadCompatibleObject reads.
                context.JsonTextReader.Read();
                Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                //<ReadJSONAttributeCustom_code>
//</ReadJSONAttributeCustom_code>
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
