using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Zendelor.LibDGraph2.Interop;
using TalneNo.X4D.SearchFieldConfig.Settings;
using Xml.Schema.Linq;
using System.IO;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using System.Runtime.InteropServices;

namespace TalneNo.X4D.SearchFieldConfig.Settings
{
    /// <summary>
    /// SearchField2 extension configuration
    /// - Contains all possible settings but none are mandatory (or mandatory only in very special cases)
    /// - Will drive the behavior if the SearchField2 extension extension during runtime as well as appearance in DView configuration (later versions)
    /// - Can possibly be supplemented by an  "inheritance type field" (such as "Surface", where "masters, officially decorated and issued" would have to have the same field editing rules)
    /// - Contains "Service" functions to load / save extension from IKService(and ...?) extension arguments / reports
    /// - One set of "configuration settings"for DG12 built in "text fields" and one for (user) "added fields" 
    /// 	(this in later versions where it's possible to add user fields)
    /// </summary>
    [ComVisible(false)]
    public class FieldSettings : XTypedElement, IXMetaData
    {
        private const string SchemaNamespace = "http://TalneNo/X4D/SearchFieldConfig/Settings";

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static Dictionary<XName, Type> localElementDictionary;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static ContentModelEntity contentModel;

        #region Load / Save

        public static bool IsValidConfiguration(IDNode dn)
        {
            // Only the presence of the FIELDSETTINGS subnode and a non-empty version mark are
            // checked here, so LoadFromDNode can still throw for a version other than "1".
            var dnSub = dn.GetDescendant("FIELDSETTINGS");
            if (null == dnSub)
                return false;
            string s = dnSub.get_Attribute("FieldSettings_Version");
            return (!string.IsNullOrEmpty(s));
        }
        /// <summary>
        /// Load from IDNode. The "data location" for it is defined in an "include"  
        /// </summary>
        /// <param name="dn"></param>
        /// <returns></returns>
        public static FieldSettings LoadFromDNode(IDNode dn)
        {
            // The settings live in a FIELDSETTINGS descendant whose value string holds the whole
            // serialized XML document.
            var dnSub = dn.GetDescendant("FIELDSETTINGS");
            if (null == dnSub)
                throw new Exception("Invalid field setting data (missing subnode)");
            string s = dnSub.get_Attribute("FieldSettings_Version");
            if (string.IsNullOrEmpty(s))
                throw new Exception("Invalid field setting data");
            // Only format "1" is accepted. This must stay in step with the mark that SaveToDNode
            // writes.
            if (s != "1")
                throw new Exception("Invalid field setting data format " + s);

            return FieldSettings.LoadFromString(dnSub.GetValueString());
        }

        /// <summary>
        /// Load field settings from string
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static FieldSettings LoadFromString(string s)
        {
            StringReader sr = new StringReader(s);
            FieldSettings fs = FieldSettings.Load(sr);
            // The stored XML may lack the DbDialog or TableRow sections, so they are filled in
            // here. Callers then never get null for them.
            fs.checkAndFixAfterLoad();
            return fs;
        }
        /// <summary>
        /// Adds only the VerifySettings, DbDialogSettings and TableExtSettings sections, ensuring
        /// VerifySettings exists before DbDialogSettings is read.
        /// </summary>
        void checkAndFixAfterLoad()
        {
            if (null == this.VerifySettings)
                VerifySettings = new VerifyConfig();
            if (null == this.VerifySettings.DbDialogSettings)
            {
                // if needed add dbdialog settings
                VerifySettings.DbDialogSettings = new DbDialogConfig();
            }

            // check TableRow extension settings 
            if (null == TableExtSettings)
            {
                // Add settings item for new built in TableRow settings
                TableExtSettings = new TableExtConfig();
            }
        }

        /// <summary>
        /// Save as single string attribute. Mainly used to create "proof" of configuration items for IidResources
        /// </summary>
        /// <param name="dn"></param>
        /// <returns></returns>
        public string SaveToDNode(IDNode dn)
        {
            // The cast needs the concrete DNode type; any other IDNode implementation throws
            // InvalidCastException here.
            DNode dnSub = (DNode)dn.CreateDescendant("FIELDSETTINGS");
            // LoadFromDNode rejects the data unless this mark is present and equals "1".
            dnSub.set_Attribute("FieldSettings_Version", "1");

            string s = SaveToString();
            dnSub.SetValueString(s);

            // Returns exactly the string stored in the node, so callers can keep it as a copy of
            // what was saved.
            return s;
        }

        /// <summary>
        /// Save as string
        /// </summary>
        /// <returns></returns>
        public string SaveToString()
        {
            // Runs before serialization so any defaults added there end up in the saved text.
            checkAndFixBeforeSaving();
            StringWriter fsw = new StringWriter();
            this.Save(fsw);
            return fsw.ToString();
        }

        /// <summary>
        /// Last chance to set "default config" if there are missing settings, that might be considered "missing"
        /// There are lots of configuration with values that indicates that they has not been given a value during
        /// initial creation.
        /// </summary>
        void checkAndFixBeforeSaving()
        {
        }

        #endregion

        /// <summary>
        /// Fills every optional section that is missing. The order matters: VerifySettings must
        /// exist before its DbDialogSettings is read.
        /// </summary>
        internal void SetDefaultValues()
        {
            if (null == PostProcessingSettings)
                PostProcessingSettings = new PostProcessingConfig();
            if (null == VerifySettings)
                VerifySettings = new VerifyConfig();

            // Reading DbDialogSettings is only possible because the VerifySettings instance was
            // ensured just above.
            if (null == VerifySettings.DbDialogSettings)
                VerifySettings.DbDialogSettings = new DbDialogConfig();

            if (null == DesignSettings)
                DesignSettings = new DesignConfig();

            // check TableRow extension settings 
            if (null == TableExtSettings)
            {
                // Add settings item for new built in TableRow settings
                TableExtSettings = new TableExtConfig();
            }
        }

        /// <summary>
        /// Wraps an existing element as a typed FieldSettings through the shared type manager, so
        /// the other typed casts resolve the same way.
        /// </summary>
        public static explicit operator FieldSettings(XElement xe)
        {
            return XTypedServices.ToXTypedElement<FieldSettings>(xe, LinqToXsdTypeManager.Instance);
        }

        /// <summary>
        /// The sequence below fixes the order of the child elements. Adding, renaming or reordering
        /// a child must be matched in BuildElementDictionary and in the property names.
        /// </summary>
        static FieldSettings()
        {
            localElementDictionary = new Dictionary<XName, Type>();
            BuildElementDictionary();
            contentModel = new SequenceContentModelEntity(new ContentModelEntity[]
            {
                new NamedContentModelEntity(XName.Get("LayoutId", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("Comment", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("DesignSettings", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("PostProcessingSettings", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("VerifySettings", SchemaNamespace)),
                new NamedContentModelEntity(XName.Get("TableExtSettings", SchemaNamespace))
            });
        }

        /// <summary>
        /// A new instance always starts with DesignSettings, PostProcessingSettings, VerifySettings
        /// with DbDialogSettings, and TableExtSettings present. LayoutId and Comment start out
        /// unset.
        /// </summary>
        public FieldSettings()
        {
            SetDefaultValues();
        }

        public int LayoutId
        {
            get
            {
                // LayoutId is read from its element as xs:int.
                XElement element = GetElement(XName.Get("LayoutId", SchemaNamespace));
                return XTypedServices.ParseValue<int>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Int).Datatype);
            }
            set
            {
                SetElement(XName.Get("LayoutId", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.Int).Datatype);
            }
        }

        public string Comment
        {
            get
            {
                XElement element = GetElement(XName.Get("Comment", SchemaNamespace));
                return XTypedServices.ParseValue<string>(element, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.String).Datatype);
            }
            set
            {
                SetElement(XName.Get("Comment", SchemaNamespace), value, XmlSchemaType.GetBuiltInSimpleType(XmlTypeCode.String).Datatype);
            }
        }

        public DesignConfig DesignSettings
        {
            get
            {
                // Each section getter converts the child element through the explicit operator of
                // its typed class.
                XElement element = GetElement(XName.Get("DesignSettings", SchemaNamespace));
                return (DesignConfig)element;
            }
            set
            {
                SetElement(XName.Get("DesignSettings", SchemaNamespace), (XTypedElement)value);
            }
        }

        public PostProcessingConfig PostProcessingSettings
        {
            get
            {
                XElement element = GetElement(XName.Get("PostProcessingSettings", SchemaNamespace));
                return (PostProcessingConfig)element;
            }
            set
            {
                SetElement(XName.Get("PostProcessingSettings", SchemaNamespace), (XTypedElement)value);
            }
        }

        public VerifyConfig VerifySettings
        {
            get
            {
                XElement element = GetElement(XName.Get("VerifySettings", SchemaNamespace));
                return (VerifyConfig)element;
            }
            set
            {
                SetElement(XName.Get("VerifySettings", SchemaNamespace), (XTypedElement)value);
            }
        }

        public TableExtConfig TableExtSettings
        {
            get
            {
                XElement element = GetElement(XName.Get("TableExtSettings", SchemaNamespace));
                return (TableExtConfig)element;
            }
            set
            {
                SetElement(XName.Get("TableExtSettings", SchemaNamespace), (XTypedElement)value);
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
            // The root element name is FieldSettings in the settings namespace. Load and Parse
            // expect a document whose root has this name.
            get { return XName.Get("FieldSettings", SchemaNamespace); }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        SchemaOrigin IXMetaData.TypeOrigin
        {
            // Element origin makes this the document root type, while the sub-configs are
            // fragments.
            get { return SchemaOrigin.Element; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        ILinqToXsdTypeManager IXMetaData.TypeManager
        {
            get { return LinqToXsdTypeManager.Instance; }
        }

        public void Save(string xmlFile)
        {
            XTypedServices.Save(xmlFile, Untyped);
        }

        public void Save(TextWriter tw)
        {
            XTypedServices.Save(tw, Untyped);
        }

        public void Save(XmlWriter xmlWriter)
        {
            XTypedServices.Save(xmlWriter, Untyped);
        }

        public static FieldSettings Load(string xmlFile)
        {
            return XTypedServices.Load<FieldSettings>(xmlFile);
        }

        public static FieldSettings Load(TextReader xmlFile)
        {
            return XTypedServices.Load<FieldSettings>(xmlFile);
        }

        public static FieldSettings Parse(string xml)
        {
            return XTypedServices.Parse<FieldSettings>(xml);
        }

        public override XTypedElement Clone()
        {
            return XTypedServices.CloneXTypedElement<FieldSettings>(this);
        }

        /// <summary>
        /// Keys must match the names in the content model. Dictionary.Add throws on a duplicate
        /// key, which would fail the static constructor and make the type unusable.
        /// </summary>
        private static void BuildElementDictionary()
        {
            localElementDictionary.Add(XName.Get("LayoutId", SchemaNamespace), typeof(int));
            localElementDictionary.Add(XName.Get("Comment", SchemaNamespace), typeof(string));
            localElementDictionary.Add(XName.Get("DesignSettings", SchemaNamespace), typeof(DesignConfig));
            localElementDictionary.Add(XName.Get("PostProcessingSettings", SchemaNamespace), typeof(PostProcessingConfig));
            localElementDictionary.Add(XName.Get("VerifySettings", SchemaNamespace), typeof(VerifyConfig));
            localElementDictionary.Add(XName.Get("TableExtSettings", SchemaNamespace), typeof(TableExtConfig));
        }

        ContentModelEntity IXMetaData.GetContentModel()
        {
            return contentModel;
        }
    }
}
