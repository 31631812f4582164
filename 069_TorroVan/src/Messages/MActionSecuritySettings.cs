/*
 * Holds the access-control settings of an action: a type code, an optional fixed MCode, a list of
 * role entries, an expression string and a recursion flag. It moves these settings to and from XML
 * and JSON. Each format has an entry method that writes or walks the element or object shell, and
 * an Elem method that handles this class's fields after the base MAction has had its turn.
 * Inherited fields therefore come first on write, and on read the base class claims any tag names
 * it knows. Roles are written one by one through their own writers and read back by ListTools into
 * the existing AclRoles list.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionSecuritySettings : MAction
    {
        #region Public fields
        public String AclType;
        public MCode AclFixed;
        public IList<MActionACLRole> AclRoles = new List<MActionACLRole>();
        public String AclExpression;
        public Boolean AclRecursive;
        #endregion

        #region Constructors
        public MActionSecuritySettings() : base()
        {
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// The copy owns a new AclRoles list but holds the same MActionACLRole objects. Editing a
        /// role through the copy also changes the original, while adding or removing roles does
        /// not.
        /// </summary>
        public MActionSecuritySettings(MActionSecuritySettings toCopy) : base(toCopy)
        {
            AclType = toCopy.AclType;
            // AclFixed is cloned by reflection, calling the constructor of its runtime type that
            // accepts the source object, so a subclass of MCode stays that subclass. That type
            // needs such a constructor or Activator.CreateInstance throws. A null AclFixed stays
            // null.
            AclFixed = (toCopy.AclFixed != null)
                    ? (MCode)Activator.CreateInstance(toCopy.AclFixed.GetType(),
                                                       toCopy.AclFixed)
                    : null;
            AclRoles = new List<MActionACLRole>(toCopy.AclRoles);
            AclExpression = toCopy.AclExpression;
            AclRecursive = toCopy.AclRecursive;
        }
        #endregion

        #region Initializations
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// Shared by the default constructor and Initialize so both set up the same defaults. It
        /// assigns nothing, so the defaults come from the field initializers: an empty AclRoles,
        /// null strings and AclFixed, and false for AclRecursive.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }
        #endregion Initializations

        #region De/serialization XML

        /// <summary>
        /// Expects the reader on this object's start tag. If that tag is at depth 2, startDepth is
        /// 3, so children at depth 3 are dispatched. The matching end tag at depth 2 ends the loop
        /// and is left as the current node for the caller.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int startDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag. Reading on would move onto
            // the node after it, which belongs to the caller.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                //If depth is the same, then next element
                if (context.XmlTextReader.Depth == startDepth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the child's tag name makes any warning or error logged while it is
                    // read name that tag. The pop restores the outer context before the next
                    // child.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                //If depth decrease, then it is done
                else if (context.XmlTextReader.Depth < startDepth)
                {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited tags are offered to the base class first, so only names it rejects reach
            // this switch. Returning false makes ReadFromXML log the tag as unknown.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            switch (context.XmlTextReader.Name)
            {
                case "aclType":
                    AclType = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "aclFixed":
                    AclFixed = (MCode)XMLTools.ReadCompatibleObject(context,
                                                              typeof(MCode));
                    return true;
                case "aclRoles":
                    ListTools<MActionACLRole>.ReadListInElement(AclRoles, context, "role", typeof(MActionACLRole));
                    return true;
                case "aclExpression":
                    AclExpression = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "aclRecursive":
                    AclRecursive = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
            }

            return false;
        }

        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            // A container supplies rootTagOverride to name the element after its own field, as
            // WriteToXMLElem does with "role" for each entry.
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MActionSecuritySettings");
            }

            // sdstype records the subclass name only when the runtime type differs from the type
            // the container declared. It has to be written here, before any child element, because
            // XmlWriter accepts attributes only directly after a start tag.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(AclType, context, "aclType");
            XMLTools.WriteMessageInElement(AclFixed, context, "aclFixed", typeof(MCode));
            context.XmlTextWriter.WriteStartElement("aclRoles");
            foreach (MActionACLRole msg in AclRoles)
            {
                msg.WriteToXML(context, "role", typeof(MActionACLRole));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalStringInElement(AclExpression, context, "aclExpression");
            XMLTools.WriteMandatoryBoolInElement(AclRecursive, context, "aclRecursive");
        }
        #endregion

        #region De/serialization JSON

        /// <summary>
        /// Writes an unnamed object, the form each role takes inside the aclRoles array. The
        /// overload below writes a property name first, for use as a field of an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MActionSecuritySettings");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(AclType, context, "aclType");
            JSONTools.WriteMessageInElement(AclFixed, context, "aclFixed", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("aclRoles");
            context.JsonTextWriter.WriteStartArray();
            foreach (MActionACLRole msg in AclRoles)
            {
                msg.WriteToJSON(context, typeof(MActionACLRole));
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalStringInElement(AclExpression, context, "aclExpression");
            JSONTools.WriteMandatoryBoolInElement(AclRecursive, context, "aclRecursive");
        }

        /// <summary>
        /// Reads property by property until this object's EndObject. The Read at the end of each
        /// pass moves to the next token.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            switch (context.JsonTextReader.Value.ToString())
            {
                case "aclType":
                    AclType = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "aclFixed":
                    // Unlike the other cases, this one moves the reader from the property name
                    // onto its value before handing over to ReadCompatibleObject.
                    context.JsonTextReader.Read();
                    AclFixed = (MCode)JSONTools.ReadCompatibleObject(context,
                                                              typeof(MCode));
                    return true;
                case "aclRoles":
                    ListTools<MActionACLRole>.ReadListInJsonElement(AclRoles, context, "role", typeof(MActionACLRole));
                    return true;
                case "aclExpression":
                    AclExpression = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "aclRecursive":
                    AclRecursive = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
            }

            return false;
        }
        #endregion

        #region Predefined values
        /// <summary>
        /// ALL_ACLTYPE is declared after these two, and static field initializers run in textual
        /// order, so it holds their values. Declared above them, it would hold two nulls.
        /// </summary>
        public readonly static String ACLTYPE_FIXED = "F";
        public readonly static String ACLTYPE_EXPRESSION = "E";
        public readonly static String[] ALL_ACLTYPE = { ACLTYPE_FIXED, ACLTYPE_EXPRESSION };
        #endregion
    }
}
