/*
 * Wraps the DesignSettings child of a FieldSettings document as a typed LINQ to XSD element
 * holding two xs:boolean values, AdvancedCfg and UseForBatchRun. Each property reads or writes its
 * child element directly in the underlying XML, and the class keeps no per-instance fields. The
 * static constructor fills the shared name-to-type dictionary and the content model once, and the
 * IXMetaData members hand both to the library. FieldSettings creates an instance in its
 * SetDefaultValues and reads one back through the explicit XElement conversion.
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
    /// Settings that is used when configuring the extension, but not during execution
    /// </summary>
    [ComVisible(false)]
    public class DesignConfig : XTypedElement, IXMetaData
    {
        /// <summary>
        /// Every XName in this class is built from this namespace: getters, setters, dictionary and
        /// content model. A child element in any other namespace is not found by GetElement.
        /// </summary>
        private const string SchemaNamespace = "http://TalneNo/X4D/SearchFieldConfig/Settings";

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

        public static explicit operator DesignConfig(XElement xe)
        {
            return XTypedServices.ToXTypedElement<DesignConfig>(xe, LinqToXsdTypeManager.Instance);
        }

        static DesignConfig()
        {
            // Must be created before BuildElementDictionary runs, because that method calls Add on
            // it and would otherwise hit a null reference.
            localElementDictionary = new Dictionary<XName, Type>();
            BuildElementDictionary();
            // Lists both child names in schema sequence; IXMetaData.GetContentModel returns this
            // shared object to the library.
            contentModel = new SequenceContentModelEntity(new ContentModelEntity[]
            {
                new NamedContentModelEntity(XName.Get("AdvancedCfg", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("UseForBatchRun", SchemaNamespace))
            });
        }

        public DesignConfig()
        {
            SetDefaultValues();
        }

        public bool AdvancedCfg
        {
            get
            {
                XElement element = GetElement(XName.Get("AdvancedCfg", SchemaNamespace));
                // Uses the xs:boolean datatype, so element text "1" or "true" reads as true, and
                // "0" or "false" reads as false.
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("AdvancedCfg", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        public bool UseForBatchRun
        {
            get
            {
                XElement element = GetElement(XName.Get("UseForBatchRun", SchemaNamespace));
                return XTypedServices.ParseValue<bool>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
            set
            {
                SetElement(XName.Get("UseForBatchRun", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Boolean).Datatype);
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        Dictionary<XName, Type> IXMetaData.LocalElementsDictionary
        {
            get { return localElementDictionary; }
        }

        /// <summary>
        /// This is the schema type name DesignConfig, not DesignSettings, which is the element name
        /// FieldSettings stores it under.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        XName IXMetaData.SchemaName
        {
            get { return XName.Get("DesignConfig", SchemaNamespace); }
        }

        /// <summary>
        /// Reports Fragment, whereas FieldSettings, the root class with Load and Save, reports
        /// Element.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        SchemaOrigin IXMetaData.TypeOrigin
        {
            get { return SchemaOrigin.Fragment; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        ILinqToXsdTypeManager IXMetaData.TypeManager
        {
            get { return LinqToXsdTypeManager.Instance; }
        }

        public override XTypedElement Clone()
        {
            return XTypedServices.CloneXTypedElement<DesignConfig>(this);
        }

        private static void BuildElementDictionary()
        {
            // Dictionary.Add throws on a repeated key, so each name appears here once; the mapped
            // type tells the library how to read that child.
            localElementDictionary.Add(XName.Get("AdvancedCfg", SchemaNamespace), typeof(bool));
            localElementDictionary.Add(XName.Get("UseForBatchRun", SchemaNamespace), typeof(bool));
        }

        ContentModelEntity IXMetaData.GetContentModel()
        {
            return contentModel;
        }
    }
}
