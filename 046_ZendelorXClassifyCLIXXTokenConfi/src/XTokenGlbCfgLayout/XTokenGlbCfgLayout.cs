/*
 * Holds the global layout settings for an XToken as an XML-serializable object: a start page, a
 * page bound and a mode string. Each value lives in a public double-underscore field that carries
 * the XML mapping, with a plain property in front of it. The two integer fields pair with a
 * Specified flag that the property setters raise. The constructor assigns the defaults through
 * those setters.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout {    
    /// <remarks/>
    [System.Xml.Serialization.XmlRootAttribute("XTokenGlbCfgLayout", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd", IsNullable=false)]
    [System.Serializable()]
    public class XTokenGlbCfgLayout : Zendelor.XClassify.CLIX.Config.XToken.IXTokenConfigurationBase {
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)] // Advanced Default not allowed for no null types
        [System.Xml.Serialization.XmlElementAttribute(ElementName="StartPage", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd")]
        public int __StartPage;
        /// <summary>
        /// XmlSerializer treats a bool named after a member plus Specified as that member's
        /// presence flag; while it is false, __StartPage is left out of the output.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)] // Advanced Default not allowed for no null types
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __StartPageSpecified;
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)] // Advanced Default not allowed for no null types
        [System.Xml.Serialization.XmlElementAttribute(ElementName="PageBound", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd")]
        public int __PageBound;
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)] // Advanced Default not allowed for no null types
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __PageBoundSpecified;
        
        /// <summary>
        /// Mode has no presence flag; as a string it is left out only when null.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)] // Advanced Default not allowed for no null types
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Mode", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="string", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgLayout.xsd")]
        public string __Mode;

        /// <summary>
        /// XmlIgnore keeps the property out of the XML mapping, so each value is serialized only
        /// once, through its field.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int StartPage
        {
            get
            {
                return this.__StartPage;
            }
            set
            {
                this.__StartPage = value;
                // Assigning through the property always marks the value as present, even when it
                // equals the default.
                this.__StartPageSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int PageBound
        {
            get
            {
                return this.__PageBound;
            }
            set
            {
                this.__PageBound = value;
                // Same rule as StartPage: any assignment makes PageBound present in the output.
                this.__PageBoundSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Mode
        {
            get
            {
                return this.__Mode;
            }
            set
            {
                this.__Mode = value;
            }
        }

        /// <summary>
        /// Because the setters run here, a new instance already has both Specified flags true and
        /// writes StartPage 0, PageBound -1 and Mode Exists unless they are changed.
        /// </summary>
        public XTokenGlbCfgLayout()
        {
            this.StartPage = 0;
            this.PageBound = -1;
            this.Mode = "Exists";
        }
        
        public void MakeSchemaCompliant() {
        }
    }    
}
