/*
 * Holds the PostProcessingSettings section of FieldSettings as a typed LINQ to XSD element: five
 * xs:boolean flags, a PurgeChars string and a repeated OutputFields list of OutputField items. The
 * scalar properties read and write their child elements directly in the XML. The list goes through
 * a wrapper that is kept in an instance field and created on first use. Static setup builds the
 * shared name-to-type dictionary and the seven-entry content model once, and the IXMetaData
 * members expose both to the library. FieldSettings.SetDefaultValues creates an instance when the
 * section is missing.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Xml.Linq;
using System.Xml.Schema;
using Xml.Schema.Linq;
using System.Runtime.InteropServices;

namespace TalneNo.X4D.SearchFieldConfig.Settings
{
    /// <summary>
    /// Post (data) processing helper flags
    /// </summary>
    [ComVisible(false)]
    public class PostProcessingConfig : XTypedElement, IXMetaData
    {
        private const string SchemaNamespace = "http://TalneNo/X4D/SearchFieldConfig/Settings";

        /// <summary>
        /// Holds the cached list wrapper for OutputFields. It stays null until OutputFields is
        /// first read or assigned, and assigning null resets it to null.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private XTypedList<OutputField> OutputFieldsField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static Dictionary<XName, Type> localElementDictionary;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static ContentModelEntity contentModel;

        /// <summary>
        /// Set default values of items in element/attribute that are not explicitly specified.
        /// Some items are not always persisted IF they contains a "deafult value"
        /// </summary>
        private void SetDefaultValues()
        {
        }

        public static explicit operator PostProcessingConfig(XElement xe)
        {
            return XTypedServices.ToXTypedElement<PostProcessingConfig>(xe, LinqToXsdTypeManager.Instance);
        }

        static PostProcessingConfig()
        {
            // Must exist before BuildElementDictionary adds to it, so these two lines have to stay
            // in this order.
            localElementDictionary = new Dictionary<XName, Type>();
            BuildElementDictionary();
            // Lists seven names in schema sequence, matching the seven dictionary entries;
            // OutputFields sits third, between RemoveBlanks and PurgeChars.
            contentModel = new SequenceContentModelEntity(new ContentModelEntity[]
            {
                new NamedContentModelEntity(XName.Get("CollectAlternatives", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("RemoveBlanks", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("OutputFields", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("PurgeChars", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("SearchOnlyIfTargetEmpty", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("FormatDate_As_US_Date", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("DontFilterByRowId", SchemaNamespace))
            });
        }

        public PostProcessingConfig()
        {
            // Because SetDefaultValues has an empty body, construction sets no child values.
            SetDefaultValues();
        }

        public bool CollectAlternatives
        {
            get
            {
                XElement element = GetElement(XName.Get("CollectAlternatives", SchemaNamespace));
                // xs:boolean accepts "true", "false", "1" and "0"; for example,
                // <CollectAlternatives>1</CollectAlternatives> reads as true.
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("CollectAlternatives", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        public bool RemoveBlanks
        {
            get
            {
                XElement element = GetElement(XName.Get("RemoveBlanks", SchemaNamespace));
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("RemoveBlanks", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        public IList<OutputField> OutputFields
        {
            get
            {
                // On first read the wrapper is built against this element, the type manager and
                // the OutputFields name. It is then cached, so later reads return the same
                // wrapper.
                if (null == OutputFieldsField)
                    OutputFieldsField = new XTypedList<OutputField>(this, LinqToXsdTypeManager.Instance, XName.Get("OutputFields", SchemaNamespace));
                return OutputFieldsField;
            }
            set
            {
                // A null value only clears the cached wrapper and changes no XML here; the next
                // read builds a fresh wrapper.
                if (null == value)
                {
                    OutputFieldsField = null;
                    return;
                }
                // When no wrapper exists yet, Initialize builds one from this element, the type
                // manager, the given items and the OutputFields name in a single step.
                if (null == OutputFieldsField)
                {
                    OutputFieldsField = XTypedList<OutputField>.Initialize(this, LinqToXsdTypeManager.Instance, value, XName.Get("OutputFields", SchemaNamespace));
                    return;
                }
                // A wrapper already exists, so it is updated from the given items through SetList
                // and no second wrapper is created.
                XTypedServices.SetList<OutputField>(OutputFieldsField, value);
            }
        }

        public string PurgeChars
        {
            get
            {
                XElement element = GetElement(XName.Get("PurgeChars", SchemaNamespace));
                // Parsed with the xs:string datatype, which preserves whitespace.
                return XTypedServices.ParseValue<string>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.String).Datatype);
            }
            set
            {
                SetElement(XName.Get("PurgeChars", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.String).Datatype);
            }
        }

        public bool SearchOnlyIfTargetEmpty
        {
            get
            {
                XElement element = GetElement(XName.Get("SearchOnlyIfTargetEmpty", SchemaNamespace));
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("SearchOnlyIfTargetEmpty", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        public bool FormatDate_As_US_Date
        {
            get
            {
                XElement element = GetElement(XName.Get("FormatDate_As_US_Date", SchemaNamespace));
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("FormatDate_As_US_Date", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        public bool DontFilterByRowId
        {
            get
            {
                XElement element = GetElement(XName.Get("DontFilterByRowId", SchemaNamespace));
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("DontFilterByRowId", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        Dictionary<XName, Type> IXMetaData.LocalElementsDictionary
        {
            get { return localElementDictionary; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        XName IXMetaData.SchemaName
        {
            // This is the schema type name PostProcessingConfig, not PostProcessingSettings, which
            // is the element name FieldSettings uses for it.
            get { return XName.Get("PostProcessingConfig", SchemaNamespace); }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        SchemaOrigin IXMetaData.TypeOrigin
        {
            // Reports Fragment, as DesignConfig does, while the FieldSettings root reports
            // Element.
            get { return SchemaOrigin.Fragment; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        ILinqToXsdTypeManager IXMetaData.TypeManager
        {
            get { return LinqToXsdTypeManager.Instance; }
        }

        public override XTypedElement Clone()
        {
            // The library builds the copy as a PostProcessingConfig, but the override signature
            // returns it as the base XTypedElement, so callers must cast it to reach its
            // properties.
            return XTypedServices.CloneXTypedElement<PostProcessingConfig>(this);
        }

        private static void BuildElementDictionary()
        {
            localElementDictionary.Add(XName.Get("CollectAlternatives", SchemaNamespace), typeof(bool));
            localElementDictionary.Add(XName.Get("RemoveBlanks", SchemaNamespace), typeof(bool));
            // OutputFields maps to the item type OutputField: each OutputFields child element is
            // one list item, matching the XTypedList<OutputField> used by the property.
            localElementDictionary.Add(XName.Get("OutputFields", SchemaNamespace), typeof(OutputField));
            localElementDictionary.Add(XName.Get("PurgeChars", SchemaNamespace), typeof(string));
            localElementDictionary.Add(XName.Get("SearchOnlyIfTargetEmpty", SchemaNamespace), typeof(bool));
            localElementDictionary.Add(XName.Get("FormatDate_As_US_Date", SchemaNamespace), typeof(bool));
            localElementDictionary.Add(XName.Get("DontFilterByRowId", SchemaNamespace), typeof(bool));
        }

        ContentModelEntity IXMetaData.GetContentModel()
        {
            // Returns the shared static sequence, so every instance reports the same content
            // model.
            return contentModel;
        }
    }
}
