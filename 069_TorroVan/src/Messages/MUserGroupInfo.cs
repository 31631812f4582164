/*
 * Adds a nested Data payload to the base info. Data is typed as MUserGroupUpdateData but may hold
 * a subclass such as MUserGroupCreateData at run time. Serialization reuses the base field hooks
 * and then adds a "data" child. Reading asks the base hook first and only then matches "data".
 * Copying and Initialize run the base class's part before handling Data.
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
    public class MUserGroupInfo : MUserGroupBaseInfo
    {
        /// <summary>
        /// Null is allowed; it is passed as it is to the writer helpers, and the copy constructor
        /// keeps it null.
        /// </summary>
        public MUserGroupUpdateData Data;
        //<AttributesOrDeclarations>
//</AttributesOrDeclarations>

        #region Initialization
        public MUserGroupInfo()
        {
            //<ConstructorCustom>
//</ConstructorCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// Data is copied through the constructor of its runtime type that takes that same type. If
        /// Data holds an MUserGroupCreateData, MUserGroupCreateData(MUserGroupCreateData) runs, and
        /// the copy keeps Code plus its own list of the same rule objects. base(toCopy) has already
        /// copied code, state and creationDate.
        /// </summary>
        public MUserGroupInfo(MUserGroupInfo toCopy) : base(toCopy)
        {
            //<CopyCustom0>
//</CopyCustom0>
            Data = (toCopy.Data != null)?((MUserGroupUpdateData)toCopy.Data.GetType().GetConstructor(new Type[] { toCopy.Data.GetType() }).Invoke(new object[] { toCopy.Data })):null;
            //<CopyCustom99>
//</CopyCustom99>
        }
        
        /// <summary>
        /// base.Initialize() runs first, so the base setup happens before this class's setup.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            //<InitializeCustom>
//</InitializeCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// This method is private, so it does not replace the base class's method of the same name.
        /// </summary>
        private void InitializeSpecificFields()
        {
            //<InitializeSpecificFieldsCustom>
//</InitializeSpecificFieldsCustom>
        }
        #endregion Initialization

        #region Xml Serialization
        /// <summary>
        /// Same walk as the base driver: only direct children are dispatched, and the loop stops at
        /// this element's end tag.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            //<ReadFromXMLCustom_Begin>
//</ReadFromXMLCustom_Begin>
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element leaves every field unchanged, including Data.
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
        /// The names code, state and creationDate are handled by the base hook; this hook only adds
        /// data.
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
            case "data":
                // The nested payload is read with MUserGroupUpdateData as the expected type. The
                // result is cast to that type, so it must be assignable to MUserGroupUpdateData.
                Data = (MUserGroupUpdateData)XMLTools.ReadCompatibleObject(context, typeof(MUserGroupUpdateData));
                //<ReadXMLAttributeCustom_data>
//</ReadXMLAttributeCustom_data>
                return true;
            //<ReadFromXMLCustomAdditional>
//</ReadFromXMLCustomAdditional>
            }
            //<ReadFromXMLCustomElem_AfterCaseStatement>
//</ReadFromXMLCustomElem_AfterCaseStatement>
            return false;
        }

        /// <summary>
        /// The root element defaults to "MUserGroupInfo".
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
                context.XmlTextWriter.WriteStartElement("MUserGroupInfo");
            }
            // Written only when the caller expects some other type than this instance's runtime
            // type.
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
        /// Resulting order: code, state, creationDate, then data.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            //<WriteToXMLCustomElem_Begin>
//</WriteToXMLCustomElem_Begin>
            base.WriteToXMLElem(context);
            // typeof(MUserGroupUpdateData) is passed as the expected type of the nested payload.
            XMLTools.WriteMessageInElement(Data, context, "data", typeof(MUserGroupUpdateData));
            //<WriteXMLAttributeCustom_data>
//</WriteXMLAttributeCustom_data>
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
                context.JsonTextWriter.WritePropertyName("MUserGroupInfo");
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

        /// <summary>
        /// Inherited properties first, then data, matching the XML order.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            //<WriteToJSONCustomElem_Begin>
//</WriteToJSONCustomElem_Begin>
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(Data, context, "data", typeof(MUserGroupUpdateData));
            //<WriteJSONAttributeCustom_data>
//</WriteJSONAttributeCustom_data>
            //<WriteToJSONCustomElem_End>
//</WriteToJSONCustomElem_End>
        }

        /// <summary>
        /// Loops until the first EndObject reached between properties, so each nested value,
        /// including data, must be fully consumed by its hook.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            //<ReadFromJSONCustom_Begin>
//</ReadFromJSONCustom_Begin>
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Unknown properties are dropped whole with Skip.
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
            case "data":
                // Steps from the name onto the nested object before reading it.
                context.JsonTextReader.Read();
                Data = (MUserGroupUpdateData)JSONTools.ReadCompatibleObject(context, typeof(MUserGroupUpdateData));
                //<ReadJSONAttributeCustom_data>
//</ReadJSONAttributeCustom_data>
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
