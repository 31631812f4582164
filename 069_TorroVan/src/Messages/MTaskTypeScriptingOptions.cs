/*
 * Holds one nullable string path and 21 boolean flags, most paired as before/after for nine named
 * task events, and moves them between memory and XML or JSON. Each field maps to one named child
 * element or property, and each reader dispatches on that name through a switch, so input order
 * does not matter and absent fields keep their current values. The writers emit every field in a
 * fixed order and add an "sdstype" marker when the runtime type differs from the expected type.
 * Unknown XML tags raise a warning in the error bag, while unknown JSON properties are skipped
 * silently.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// Marked serializable for .NET runtime serialization; the XML and JSON methods below are
    /// hand-written and do not depend on this attribute.
    /// </summary>
    [System.Serializable()]
    public class MTaskTypeScriptingOptions : IMessage
    {
        /// <summary>
        /// Declared nullable in the schema tags below, yet it is written and read through the
        /// mandatory string helpers, so null handling rests on those helpers.
        /// </summary>
        public string RelativeScriptPath;
        /// <summary>
        /// All flags start at false through CLR defaults, because neither constructor nor
        /// initializer assigns them. Adding a field requires matching edits in the copy
        /// constructor, both read switches and both write methods.
        /// </summary>
        public bool BeforeCreate;
        public bool AfterCreate;
        public bool BeforeReject;
        public bool AfterReject;
        public bool BeforeReassign;
        public bool AfterReassign;
        public bool BeforeAccept;
        public bool AfterAccept;
        public bool BeforeFinish;
        public bool AfterFinish;
        public bool BeforeUnassign;
        public bool AfterUnassign;
        public bool BeforeSplit;
        public bool AfterSplit;
        public bool BeforeTransfer;
        public bool AfterTransfer;
        public bool BeforeDiffusion;
        public bool AfterDiffusion;
        /// <summary>
        /// These three flags have no before/after partner, but they are serialized exactly like the
        /// paired ones.
        /// </summary>
        public bool OnOpportunityDate;
        public bool Limit1Expiration;
        public bool Limit2Expiration;

        /// <summary>
        /// Leaves every field at its default: the path is null and all 21 flags are false, since
        /// InitializeSpecificFields assigns nothing.
        /// </summary>
        public MTaskTypeScriptingOptions()
        {
            this.InitializeSpecificFields();
        }
        /// <summary>
        /// Copies field by field, and the string reference is shared, which is harmless because
        /// strings are immutable. A null toCopy throws NullReferenceException on the first access.
        /// Unlike the default constructor, this one does not call InitializeSpecificFields.
        /// </summary>
        public MTaskTypeScriptingOptions(MTaskTypeScriptingOptions toCopy) {
            this.RelativeScriptPath = toCopy.RelativeScriptPath;
            this.BeforeCreate = toCopy.BeforeCreate;
            this.AfterCreate = toCopy.AfterCreate;
            this.BeforeReject = toCopy.BeforeReject;
            this.AfterReject = toCopy.AfterReject;
            this.BeforeReassign = toCopy.BeforeReassign;
            this.AfterReassign = toCopy.AfterReassign;
            this.BeforeAccept = toCopy.BeforeAccept;
            this.AfterAccept = toCopy.AfterAccept;
            this.BeforeFinish = toCopy.BeforeFinish;
            this.AfterFinish = toCopy.AfterFinish;
            this.BeforeUnassign = toCopy.BeforeUnassign;
            this.AfterUnassign = toCopy.AfterUnassign;
            this.BeforeSplit = toCopy.BeforeSplit;
            this.AfterSplit = toCopy.AfterSplit;
            this.BeforeTransfer = toCopy.BeforeTransfer;
            this.AfterTransfer = toCopy.AfterTransfer;
            this.BeforeDiffusion = toCopy.BeforeDiffusion;
            this.AfterDiffusion = toCopy.AfterDiffusion;
            this.OnOpportunityDate = toCopy.OnOpportunityDate;
            this.Limit1Expiration = toCopy.Limit1Expiration;
            this.Limit2Expiration = toCopy.Limit2Expiration;
        }

        /// <summary>
        /// Virtual hook that runs InitializeSpecificFields. As that method assigns nothing, calling
        /// Initialize on a populated instance leaves its values unchanged.
        /// </summary>
        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Shared by the default constructor and Initialize. Anything put here also runs when
        /// Initialize is called later, but not in the copy constructor.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }


        #region 'XML' Methods

        /// <summary>
        /// Precondition: the reader sits on this object's start element. On return it sits on the
        /// matching end element, or on the start element itself when the element is empty. Child
        /// elements are handed to ReadFromXMLElem one at a time, and fields with no matching
        /// element keep their prior values.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Child elements sit one level deeper than the object's own element. For example, an
            // object element at depth 2 has its fields at depth 3, so restoreNodeDepth is 3.
            int restoreNodeDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag. Without this return, the loop would read past
            // the object into the parent's content.
            if (context.XmlTextReader.IsEmptyElement) { return; }
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched. Whitespace, text and end tags at this
                // depth are ignored, as are deeper nodes, such as the contents of an unknown tag.
                if (context.XmlTextReader.Depth == restoreNodeDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushed before dispatch and popped after it, so any warning or error raised
                    // while reading this tag is labeled with its name.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!this.ReadFromXMLElem(context))
                    {
                        // The unknown element is not consumed here. Its descendants are deeper
                        // than restoreNodeDepth and its end tag is not an Element node, so the
                        // loop passes over them without effect.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth < restoreNodeDepth)
                {
                    // Reached on the object's own end tag, one level shallower than its children.
                    // Stopping here leaves the parent reader positioned right after this object.
                    break;
                }
            }

        }

        /// <summary>
        /// Returns true when the current tag name matches a known field, after reading its value.
        /// Overrides in subclasses can handle extra tags and fall back to this switch. Matching is
        /// ordinal and case-sensitive, and a repeated tag overwrites the earlier value.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                // The tag names in this switch must match those in WriteToXMLElem exactly, or the
                // value written out will come back as an unknown tag.
                case "relativeScriptPath": {
            /** @title String @isNullable @type string */
            
                    this.RelativeScriptPath = XMLTools.ReadMandatoryStringInElement(context); return true; }
                case "beforeCreate": {
            /** @title Boolean @type boolean */
            
                    this.BeforeCreate = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterCreate": {
            /** @title Boolean @type boolean */
            
                    this.AfterCreate = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeReject": {
            /** @title Boolean @type boolean */
            
                    this.BeforeReject = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterReject": {
            /** @title Boolean @type boolean */
            
                    this.AfterReject = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeReassign": {
            /** @title Boolean @type boolean */
            
                    this.BeforeReassign = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterReassign": {
            /** @title Boolean @type boolean */
            
                    this.AfterReassign = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeAccept": {
            /** @title Boolean @type boolean */
            
                    this.BeforeAccept = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterAccept": {
            /** @title Boolean @type boolean */
            
                    this.AfterAccept = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeFinish": {
            /** @title Boolean @type boolean */
            
                    this.BeforeFinish = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterFinish": {
            /** @title Boolean @type boolean */
            
                    this.AfterFinish = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeUnassign": {
            /** @title Boolean @type boolean */
            
                    this.BeforeUnassign = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterUnassign": {
            /** @title Boolean @type boolean */
            
                    this.AfterUnassign = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeSplit": {
            /** @title Boolean @type boolean */
            
                    this.BeforeSplit = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterSplit": {
            /** @title Boolean @type boolean */
            
                    this.AfterSplit = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeTransfer": {
            /** @title Boolean @type boolean */
            
                    this.BeforeTransfer = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterTransfer": {
            /** @title Boolean @type boolean */
            
                    this.AfterTransfer = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "beforeDiffusion": {
            /** @title Boolean @type boolean */
            
                    this.BeforeDiffusion = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "afterDiffusion": {
            /** @title Boolean @type boolean */
            
                    this.AfterDiffusion = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "onOpportunityDate": {
            /** @title Boolean @type boolean */
            
                    this.OnOpportunityDate = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "limit1Expiration": {
            /** @title Boolean @type boolean */
            
                    this.Limit1Expiration = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                case "limit2Expiration": {
            /** @title Boolean @type boolean */
            
                    this.Limit2Expiration = XMLTools.ReadMandatoryBoolInElement(context); return true; }
                // False makes ReadFromXML log a warning under the pushed tag context.
                default: return false;
            }
        }

        /// <summary>
        /// Wraps the fields in one element named rootTagOverride, or in the class name when the
        /// override is null. The caller supplies defaultType, the type the reader expects at this
        /// position.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) { context.XmlTextWriter.WriteStartElement(rootTagOverride); }
            else { context.XmlTextWriter.WriteStartElement("MTaskTypeScriptingOptions"); }
            // The marker is written only when the caller gives a defaultType that differs from the
            // runtime type. For example, a subclass instance written where this class is expected
            // gets sdstype set to the subclass name, while a null defaultType never writes it.
            if ((defaultType != null) && !defaultType.Equals(this.GetType())) { context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name); }
            // Attributes must be written before any child content, so the sdstype marker has to
            // come before the field elements.
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes every field, including all 21 flags whatever their value, in declaration order.
        /// The readers dispatch by name and do not depend on this order.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(this.RelativeScriptPath, context, "relativeScriptPath");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeCreate, context, "beforeCreate");
            XMLTools.WriteMandatoryBoolInElement(this.AfterCreate, context, "afterCreate");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeReject, context, "beforeReject");
            XMLTools.WriteMandatoryBoolInElement(this.AfterReject, context, "afterReject");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeReassign, context, "beforeReassign");
            XMLTools.WriteMandatoryBoolInElement(this.AfterReassign, context, "afterReassign");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeAccept, context, "beforeAccept");
            XMLTools.WriteMandatoryBoolInElement(this.AfterAccept, context, "afterAccept");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeFinish, context, "beforeFinish");
            XMLTools.WriteMandatoryBoolInElement(this.AfterFinish, context, "afterFinish");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeUnassign, context, "beforeUnassign");
            XMLTools.WriteMandatoryBoolInElement(this.AfterUnassign, context, "afterUnassign");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeSplit, context, "beforeSplit");
            XMLTools.WriteMandatoryBoolInElement(this.AfterSplit, context, "afterSplit");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeTransfer, context, "beforeTransfer");
            XMLTools.WriteMandatoryBoolInElement(this.AfterTransfer, context, "afterTransfer");
            XMLTools.WriteMandatoryBoolInElement(this.BeforeDiffusion, context, "beforeDiffusion");
            XMLTools.WriteMandatoryBoolInElement(this.AfterDiffusion, context, "afterDiffusion");
            XMLTools.WriteMandatoryBoolInElement(this.OnOpportunityDate, context, "onOpportunityDate");
            XMLTools.WriteMandatoryBoolInElement(this.Limit1Expiration, context, "limit1Expiration");
            XMLTools.WriteMandatoryBoolInElement(this.Limit2Expiration, context, "limit2Expiration");
        }

        #endregion

        #region 'JSON' Methods

        /// <summary>
        /// Writes an anonymous object, for use as an array item or a top-level value, whereas the
        /// overload below first writes a property name inside an enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            // The same rule applies as for the XML attribute: sdstype is emitted only when
            // defaultType is given and differs from the runtime type. It comes first among the
            // properties.
            if ((defaultType != null) && !defaultType.Equals(this.GetType())) { context.JsonTextWriter.WritePropertyName("sdstype"); context.JsonTextWriter.WriteValue(this.GetType().Name); }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Precondition: the writer is inside a JSON object, since a property name is written
        /// before the object value.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) { context.JsonTextWriter.WritePropertyName(rootTagOverride); }
            else { context.JsonTextWriter.WritePropertyName("MTaskTypeScriptingOptions"); }
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && !defaultType.Equals(this.GetType())) { context.JsonTextWriter.WritePropertyName("sdstype"); context.JsonTextWriter.WriteValue(this.GetType().Name); }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Uses the same property names and order as the XML element names, so both formats share
        /// one vocabulary with ReadFromJSONElem.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(this.RelativeScriptPath, context, "relativeScriptPath");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeCreate, context, "beforeCreate");
            JSONTools.WriteMandatoryBoolInElement(this.AfterCreate, context, "afterCreate");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeReject, context, "beforeReject");
            JSONTools.WriteMandatoryBoolInElement(this.AfterReject, context, "afterReject");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeReassign, context, "beforeReassign");
            JSONTools.WriteMandatoryBoolInElement(this.AfterReassign, context, "afterReassign");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeAccept, context, "beforeAccept");
            JSONTools.WriteMandatoryBoolInElement(this.AfterAccept, context, "afterAccept");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeFinish, context, "beforeFinish");
            JSONTools.WriteMandatoryBoolInElement(this.AfterFinish, context, "afterFinish");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeUnassign, context, "beforeUnassign");
            JSONTools.WriteMandatoryBoolInElement(this.AfterUnassign, context, "afterUnassign");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeSplit, context, "beforeSplit");
            JSONTools.WriteMandatoryBoolInElement(this.AfterSplit, context, "afterSplit");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeTransfer, context, "beforeTransfer");
            JSONTools.WriteMandatoryBoolInElement(this.AfterTransfer, context, "afterTransfer");
            JSONTools.WriteMandatoryBoolInElement(this.BeforeDiffusion, context, "beforeDiffusion");
            JSONTools.WriteMandatoryBoolInElement(this.AfterDiffusion, context, "afterDiffusion");
            JSONTools.WriteMandatoryBoolInElement(this.OnOpportunityDate, context, "onOpportunityDate");
            JSONTools.WriteMandatoryBoolInElement(this.Limit1Expiration, context, "limit1Expiration");
            JSONTools.WriteMandatoryBoolInElement(this.Limit2Expiration, context, "limit2Expiration");
        }

        /// <summary>
        /// Consumes tokens until this object's EndObject and leaves the reader on it. It works
        /// whether it starts on the StartObject token, which is passed over by the first Read, or
        /// on the first property name.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Acts only on property names. Value tokens are expected to have been consumed by
                // the element readers or by Skip before the next Read.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // For an unknown property, Skip on a PropertyName token moves past its whole
                    // value, nested objects and arrays included. After that, the Read below lands
                    // on the next property or on EndObject.
                    if (!this.ReadFromJSONElem(context)) { context.JsonTextReader.Skip(); }
                }
                // Runs after every token, handled or not. A known property's reader must therefore
                // leave the reader on the value's last token, or one token is lost.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Returns true when the current property name matches a field and its value was read.
        /// Names are matched ordinally and case-sensitively, and a repeated property overwrites the
        /// earlier value.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value holds the property name here, because ReadFromJSON calls this only on
            // PropertyName tokens.
            switch (context.JsonTextReader.Value.ToString())
            {
                // The property names in this switch must match those in WriteToJSONElem exactly,
                // or the value written out is skipped on reading.
                case "relativeScriptPath":
                {
                    /*
                     @title String
                    @isNullable
                    @type string
                     */
                    this.RelativeScriptPath = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                }
                case "beforeCreate":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeCreate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterCreate":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterCreate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeReject":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeReject = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterReject":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterReject = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeReassign":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeReassign = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterReassign":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterReassign = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeAccept":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeAccept = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterAccept":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterAccept = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeFinish":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeFinish = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterFinish":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterFinish = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeUnassign":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeUnassign = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterUnassign":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterUnassign = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeSplit":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeSplit = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterSplit":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterSplit = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeTransfer":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeTransfer = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterTransfer":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterTransfer = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "beforeDiffusion":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.BeforeDiffusion = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "afterDiffusion":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.AfterDiffusion = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "onOpportunityDate":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.OnOpportunityDate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "limit1Expiration":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.Limit1Expiration = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                case "limit2Expiration":
                {
                    /*
                     @title Boolean
                    @type boolean
                     */
                    this.Limit2Expiration = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                }
                // False makes ReadFromJSON skip the property's value without logging anything,
                // unlike the warning given for an unknown XML tag.
                default: return false;
            }
        }

        #endregion
    }
}
