/*
 * Holds the page-geometry settings for an XToken as an XML-serializable object with two integers,
 * a start page and a page bound. Each integer is stored in a public mapped field with a Specified
 * flag. The properties in front of the fields set that flag whenever a value is assigned.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom
{    
    /// <remarks/>
    [System.Xml.Serialization.XmlRootAttribute("XTokenGlbCfgPageGeom", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd", IsNullable=false)]
    [System.Serializable()]
    public class XTokenGlbCfgPageGeom : Zendelor.XClassify.CLIX.Config.XToken.IXTokenConfigurationBase
    {   
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), // Advanced Default not allowed for no null types
        System.Xml.Serialization.XmlElementAttribute(ElementName="StartPage", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd")]
        public int __StartPage;
        /// <summary>
        /// Presence flag read by XmlSerializer; while it is false, __StartPage is not written.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), // Advanced Default not allowed for no null types
        System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __StartPageSpecified;
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), // Advanced Default not allowed for no null types
        System.Xml.Serialization.XmlElementAttribute(ElementName="PageBound", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd")]
        public int __PageBound;
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), // Advanced Default not allowed for no null types
        System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __PageBoundSpecified;

        /// <summary>
        /// XmlIgnore keeps the property out of the mapping, so only the field is serialized.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore()]
        public int StartPage
        {
            get
            {
                return this.__StartPage;
            }
            set
            {
                this.__StartPage = value;
                // Any assignment, including the one in the constructor, marks the element as
                // present.
                this.__StartPageSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public int PageBound
        {
            get
            {
                return this.__PageBound;
            }
            set
            {
                this.__PageBound = value;
                this.__PageBoundSpecified = true;
            }
        }

        /// <summary>
        /// Defaults StartPage to 0 and PageBound to -1 through the setters, so both flags start out
        /// true and a fresh instance writes both elements.
        /// </summary>
        public XTokenGlbCfgPageGeom()
        {
            this.StartPage = 0;
            this.PageBound = -1;
        }

        public void MakeSchemaCompliant()
        {
        }
    }    
}
