/*
 * Carries the filters of a link-category search on top of the general criteria from
 * MSearchCriteria. These are three substring filters, on code, description and inverse
 * description, and three object-type codes. In both formats, the outer read loop walks child
 * elements or properties. Each Elem method first offers the name to the base class and then
 * matches its own names. Writing likewise emits the inherited fields before this class's own. The
 * text filters go through the optional string helpers. The codes are nested objects with MCode as
 * the default type, so a subclass instance is marked by sdstype.
 */
using System;
using System.Xml;
using ZalmeZa;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using ZalmeZa.Tools;
using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLinkCategorySearchCriteria : MSearchCriteria
    {
        // Parameters

        public string CodeContaining;
        public string DescriptionContaining;
        public string InverseDescriptionContaining;
        public MCode AllowedFromObjectType;
        public MCode AllowedToObjectType;
        public MCode ConcerningObjectType;

        // SortColumn values

        public const string SORTING_SORTCOLUMN_CODE = "CODE";
        public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
        public const string SORTING_SORTCOLUMN_INVERSE_DESCRIPTION = "INVERSE_DESCRIPTION";
        /// <summary>
        /// Gathers the three sort column constants in declaration order. Because it is an instance
        /// field rather than a constant, each criteria object holds its own array.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = { SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_DESCRIPTION, SORTING_SORTCOLUMN_INVERSE_DESCRIPTION };

        // Constructors

        public MLinkCategorySearchCriteria()
        {
            InitializeSpecificFields();
        }

        public MLinkCategorySearchCriteria(MLinkCategorySearchCriteria toCopy)
            : base((MSearchCriteria)toCopy)
        {
            // Strings are immutable, so sharing the references with the source is enough.
            CodeContaining = toCopy.CodeContaining;
            DescriptionContaining = toCopy.DescriptionContaining;
            InverseDescriptionContaining = toCopy.InverseDescriptionContaining;
            // A non-null code is rebuilt through Activator from its own runtime type, with the
            // source code as the sole constructor argument. A subclass of MCode is therefore
            // copied as that subclass. The runtime type needs a public constructor accepting that
            // argument, or Activator throws MissingMethodException. A null code stays null.
            AllowedFromObjectType = (toCopy.AllowedFromObjectType != null) ? (MCode)Activator.CreateInstance(toCopy.AllowedFromObjectType.GetType(), new object[] { toCopy.AllowedFromObjectType }) : null;
            AllowedToObjectType = (toCopy.AllowedToObjectType != null) ? (MCode)Activator.CreateInstance(toCopy.AllowedToObjectType.GetType(), new object[] { toCopy.AllowedToObjectType }) : null;
            ConcerningObjectType = (toCopy.ConcerningObjectType != null) ? (MCode)Activator.CreateInstance(toCopy.ConcerningObjectType.GetType(), new object[] { toCopy.ConcerningObjectType }) : null;
        }

        public override void Initialize()
        {
            // Inherited fields are reset first, then this class's own; InitializeSpecificFields
            // sets nothing here.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields are read one level below the current element; deeper nodes are passed over by
            // the loop.
            int depth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading stops at once.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == depth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognised tag only adds a warning; its inner nodes are stepped
                        // over by later reads.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // Back at the starting depth means this element's end tag has been reached.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Tags known to MSearchCriteria are tried first, so a name handled there never reaches
            // this switch.
            if (base.ReadFromXMLElem(context)) { return true; }

            switch (context.XmlTextReader.Name)
            {
                case "codeContaining":
                    CodeContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "descriptionContaining":
                    DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "inverseDescriptionContaining":
                    InverseDescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "allowedFromObjectType":
                    // The nested code is read with MCode as the expected type, matching the
                    // default type the writer passes for it.
                    AllowedFromObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "allowedToObjectType":
                    AllowedToObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "concerningObjectType":
                    ConcerningObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MLinkCategorySearchCriteria");
            }
            // For example, a subclass written where MLinkCategorySearchCriteria is the default
            // type gets sdstype set to its class name; a null default type adds nothing.
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Inherited fields are emitted first, so they precede the three text filters and the
            // three codes in the output.
            base.WriteToXMLElem(context);

            XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
            XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
            XMLTools.WriteOptionalStringInElement(InverseDescriptionContaining, context, "inverseDescriptionContaining");
            // Each code is written with MCode as the default type, so only a code of a subclass
            // type carries an sdstype marker.
            XMLTools.WriteMessageInElement(AllowedFromObjectType, context, "allowedFromObjectType", typeof(MCode));
            XMLTools.WriteMessageInElement(AllowedToObjectType, context, "allowedToObjectType", typeof(MCode));
            XMLTools.WriteMessageInElement(ConcerningObjectType, context, "concerningObjectType", typeof(MCode));
        }

        /// <summary>
        /// Writes a bare object; the overload below prefixes it with a property name for nesting.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MLinkCategorySearchCriteria");
            }
            context.JsonTextWriter.WriteStartObject();
            if (!(defaultType == null || defaultType.Equals(GetType())))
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

            JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
            JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
            JSONTools.WriteOptionalStringInElement(InverseDescriptionContaining, context, "inverseDescriptionContaining");
            JSONTools.WriteMessageInElement(AllowedFromObjectType, context, "allowedFromObjectType", typeof(MCode));
            JSONTools.WriteMessageInElement(AllowedToObjectType, context, "allowedToObjectType", typeof(MCode));
            JSONTools.WriteMessageInElement(ConcerningObjectType, context, "concerningObjectType", typeof(MCode));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Walks properties until the object's EndObject token. Names that neither this class
            // nor its base accepts have their values skipped whole.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // The base class gets the property first, mirroring the XML path.
            if (base.ReadFromJSONElem(context)) { return true; }

            switch (context.JsonTextReader.Value.ToString())
            {
                case "codeContaining":
                    // The string helpers are called while the reader still rests on the property
                    // name.
                    CodeContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "descriptionContaining":
                    DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "inverseDescriptionContaining":
                    InverseDescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "allowedFromObjectType":
                    // Moves the reader from the property name onto the value token, so the object
                    // reader starts at the nested object itself.
                    context.JsonTextReader.Read();
                    AllowedFromObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "allowedToObjectType":
                    context.JsonTextReader.Read();
                    AllowedToObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "concerningObjectType":
                    context.JsonTextReader.Read();
                    ConcerningObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
    }
}
