/*
 * Stores the parameters of an action message: an object type and a fixed root, both MCode, plus a
 * root-type code, a root expression, a path expression and two name strings. It moves them to and
 * from XML and JSON. In each format the public method opens or walks the enclosing element or
 * object. It then hands each member to a protected per-member method, which offers the member to
 * MAction before trying these seven. Writers and readers use the same camelCase member names, so a
 * written message can be read back.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    // ReSharper disable once RedundantDefaultMemberInitializer
    [Serializable]
    public class MActionCreatePath : MAction
    {
        #region Fields

        public MCode ObjectType;
        public string RootType;
        public MCode FixedRoot;
        public string RootExpression;
        public string PathExpression;
        public string ResultVariableName;
        public string LastPathElementName;

        #endregion

        #region Construction

        public MActionCreatePath()
        {
            InitializeSpecificFields();
        }

        public MActionCreatePath(MActionCreatePath toCopy)
            : base(toCopy)
        {
            // Activator.CreateInstance passes the source member to a one-argument constructor of
            // its runtime class. An MCode subclass is therefore duplicated as that subclass rather
            // than shared with toCopy, and a null member stays null. The strings are assigned
            // directly because strings are immutable.
            ObjectType = toCopy.ObjectType == null ? null : (MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType);
            RootType = toCopy.RootType;
            FixedRoot = toCopy.FixedRoot == null ? null : (MCode)Activator.CreateInstance(toCopy.FixedRoot.GetType(), toCopy.FixedRoot);
            RootExpression = toCopy.RootExpression;
            PathExpression = toCopy.PathExpression;
            ResultVariableName = toCopy.ResultVariableName;
            LastPathElementName = toCopy.LastPathElementName;
        }

        /// <summary>
        /// Resets the inherited members first and then this class's own, the same base-then-derived
        /// order the constructors follow.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        #endregion

        #region XML

        /// <summary>
        /// Single-letter codes for RootType, with ALL_ROOTTYPE holding both, fixed code first.
        /// Nothing in this class checks RootType against them.
        /// </summary>
        public static readonly string ROOTTYPE_FIXED_ROOT = "F";
        public static readonly string ROOTTYPE_COMPUTED_ROOT = "C";
        public static readonly string[] ALL_ROOTTYPE = { ROOTTYPE_FIXED_ROOT, ROOTTYPE_COMPUTED_ROOT };

        public override void ReadFromXML(DeserializationContext context)
        {
            // Children of this element sit one level below the reader's current node. Example:
            // with the reader on this element at depth 2, depth becomes 3.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so looping would run into the
            // nodes that follow it. Returning leaves every field at its current value.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                // Only elements exactly at child depth are dispatched, and other nodes are simply
                // read past. Example: with depth 3, a child at 3 is handled, the inside of an
                // unknown tag at 4 is passed over, and the closing tag back at 2 ends the loop.
                if (context.XmlTextReader.Depth == depth
                    && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The child's tag name is pushed while it is read, so the unknown-tag warning
                    // and anything reported while parsing that child are filed under it. The pop
                    // restores the outer context.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // MAction gets the first chance at every tag, so an inherited member with the same tag
            // name would win over the cases below. Returning false makes the caller log the
            // unknown-tag warning.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "objectType":
                    // The expected type given is MCode and the result is cast to it, so the
                    // element must describe MCode or a subclass.
                    ObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "rootType":
                    RootType = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "fixedRoot":
                    FixedRoot = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "rootExpression":
                    RootExpression = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "pathExpression":
                    PathExpression = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "lastPathElementName":
                    LastPathElementName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // A caller that nests this message under a member name passes that name; otherwise the
            // class name is the tag.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionCreatePath");
            // When the caller's declared type differs from the runtime class, the class name is
            // stored in an sdstype attribute. A null defaultType, or an object exactly of
            // defaultType, writes no attribute.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Inherited members come first, then these seven in the same order as the JSON writer.
            // The reader dispatches by tag name, so reading back does not depend on this order.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(RootType, context, "rootType");
            XMLTools.WriteMessageInElement(FixedRoot, context, "fixedRoot", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(RootExpression, context, "rootExpression");
            XMLTools.WriteMandatoryStringInElement(PathExpression, context, "pathExpression");
            XMLTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
            XMLTools.WriteOptionalStringInElement(LastPathElementName, context, "lastPathElementName");
        }

        #endregion


        #region JSON

        /// <summary>
        /// Writes an unnamed object, the form needed for an element of a JSON array. The overload
        /// below first writes a property name so the object can sit inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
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
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionCreatePath");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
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
            JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(RootType, context, "rootType");
            JSONTools.WriteMessageInElement(FixedRoot, context, "fixedRoot", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(RootExpression, context, "rootExpression");
            JSONTools.WriteMandatoryStringInElement(PathExpression, context, "pathExpression");
            JSONTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
            JSONTools.WriteOptionalStringInElement(LastPathElementName, context, "lastPathElementName");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Walks tokens until this object's EndObject, acting only on property names; each pass
            // ends with one Read.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            // The reader is on a property name, whose Value is the name text.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "objectType":
                    // For the MCode members the reader is moved from the name onto the value
                    // before ReadCompatibleObject. The string helpers are handed the reader still
                    // on the name.
                    context.JsonTextReader.Read();
                    ObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "rootType":
                    RootType = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "fixedRoot":
                    context.JsonTextReader.Read();
                    FixedRoot = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "rootExpression":
                    RootExpression = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "pathExpression":
                    PathExpression = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "lastPathElementName":
                    LastPathElementName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
        #endregion
    }
}
