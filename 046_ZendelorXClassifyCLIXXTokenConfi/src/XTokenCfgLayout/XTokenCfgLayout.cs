/*
 * Defines the layout token configuration that XmlSerializer reads and writes as the
 * XTokenCfgLayout root element, with an integer ClusterId and three child elements StartPage,
 * PageBound and Mode. Each child holds a Global attribute and a text value, and the root creates
 * each child lazily so its properties never return null. Numeric and boolean members pair with a
 * Specified flag that the serializer checks before writing them. The property setters raise that
 * flag, and the constructors set defaults through the setters so those defaults get written.
 * MakeSchemaCompliant on the root forwards to each child, whose own methods are empty.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout
{
    [Serializable()]
    [XmlRoot(ElementName = "XTokenCfgLayout", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd", IsNullable = false)]
    public class XTokenCfgLayout : IXTokenConfigurationBase {
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "ClusterId", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
        public int __ClusterId;
        
        /// <summary>
        /// The serializer writes ClusterId only while this flag is true and sets it when it reads
        /// the element; its name must stay the field name plus "Specified" for the serializer to
        /// link the two.
        /// </summary>
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __ClusterIdSpecified;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type = typeof(StartPage), ElementName = "StartPage", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
        public StartPage __StartPage;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type=typeof(PageBound), ElementName = "PageBound", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
        public PageBound __PageBound;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type=typeof(Mode), ElementName = "Mode", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
        public Mode __Mode;


        /// <summary>
        /// Assigning through the property also raises the flag, so any value set here, even 0, is
        /// emitted; writing the field directly leaves the flag unchanged.
        /// </summary>
        [XmlIgnore()]
        public int ClusterId {
            get {
                return this.__ClusterId;
            }
            set {
                this.__ClusterId = value;
                this.__ClusterIdSpecified = true;
            }
        }
        
        /// <summary>
        /// Creates an empty StartPage on first read, so reading the property alone is enough to
        /// have the element written.
        /// </summary>
        [XmlIgnore()]
        public StartPage StartPage {
            get {
                if ((this.__StartPage == null)) {
                    this.__StartPage = new StartPage();
                }
                return this.__StartPage;
            }
            set {
                this.__StartPage = value;
            }
        }
        
        [XmlIgnore()]
        public PageBound PageBound {
            get {
                if ((this.__PageBound == null)) {
                    this.__PageBound = new PageBound();
                }
                return this.__PageBound;
            }
            set {
                this.__PageBound = value;
            }
        }
        
        [XmlIgnore()]
        public Mode Mode {
            get {
                if ((this.__Mode == null)) {
                    this.__Mode = new Mode();
                }
                return this.__Mode;
            }
            set {
                this.__Mode = value;
            }
        }

        /// <summary>
        /// Sets ClusterId through the property, so -1 is the default and the flag is already true.
        /// A document without ClusterId therefore loads as -1 and writes ClusterId -1 back out.
        /// </summary>
        public XTokenCfgLayout() {
            this.ClusterId = (int)-1;
        }

        /// <summary>
        /// Uses the properties, so any missing child is created before its MakeSchemaCompliant is
        /// called.
        /// </summary>
        public void MakeSchemaCompliant() {
            this.StartPage.MakeSchemaCompliant();
            this.PageBound.MakeSchemaCompliant();
            this.Mode.MakeSchemaCompliant();
        }
    }
    
    /// <summary>
    /// Global maps to an XML attribute and Value to the element's text; for example, Global true
    /// with Value 3 gives Global="true" on the element with text 3.
    /// </summary>
    [Serializable()]
    [XmlType(TypeName = "StartPage", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
    public class StartPage {
        
        [XmlAttribute(AttributeName = "Global", DataType = "boolean")]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __Global;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __GlobalSpecified;
        
        [XmlText(DataType = "int")]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public int __Value;
        
        /// <summary>
        /// Records whether Value has been assigned through the property; the constructor leaves it
        /// false.
        /// </summary>
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __ValueSpecified;


        [XmlIgnore()]
        public bool Global {
            get {
                return this.__Global;
            }
            set {
                this.__Global = value;
                this.__GlobalSpecified = true;
            }
        }
        
        [XmlIgnore()]
        public int Value {
            get {
                return this.__Value;
            }
            set {
                this.__Value = value;
                this.__ValueSpecified = true;
            }
        }

        /// <summary>
        /// Global defaults to true and its flag is raised, so the Global attribute appears on every
        /// new StartPage.
        /// </summary>
        public StartPage () {
            this.Global = true;
        }

        /// <summary>
        /// Empty; the root's MakeSchemaCompliant calls it, so each child takes part in the same
        /// pass.
        /// </summary>
        public void MakeSchemaCompliant() {

        }
    }
    
    [Serializable()]
    [XmlType(TypeName = "PageBound", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
    public class PageBound {
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlAttribute(AttributeName = "Global", DataType = "boolean")]
        public bool __Global;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __GlobalSpecified;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlText(DataType = "int")]
        public int __Value;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __ValueSpecified;


        [XmlIgnore()]
        public bool Global {
            get {
                return this.__Global;
            }
            set {
                this.__Global = value;
                this.__GlobalSpecified = true;
            }
        }
        
        [XmlIgnore()]
        public int Value {
            get {
                return this.__Value;
            }
            set {
                this.__Value = value;
                this.__ValueSpecified = true;
            }
        }

        /// <summary>
        /// Same defaults as StartPage: Global true with its flag raised, and Value 0 with its flag
        /// left false.
        /// </summary>
        public PageBound() {
            this.Global = true;
        }

        public void MakeSchemaCompliant() {

        }
    }
    
    [Serializable()]
    [XmlType(TypeName = "Mode", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgLayout.xsd")]
    public class Mode {
        
        [XmlAttribute(AttributeName = "Global", DataType = "boolean")]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __Global;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __GlobalSpecified;
        
        /// <summary>
        /// Unlike StartPage and PageBound, Value is a string with no Specified flag, so the setter
        /// only stores it.
        /// </summary>
        [XmlText(DataType = "string")]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public string __Value;


        [XmlIgnore()]
        public bool Global {
            get {
                return this.__Global;
            }
            set {
                this.__Global = value;
                this.__GlobalSpecified = true;
            }
        }
        
        [XmlIgnore()]
        public string Value {
            get {
                return this.__Value;
            }
            set {
                this.__Value = value;
            }
        }

        /// <summary>
        /// Global is set through the property so the attribute is written; Value stays null.
        /// </summary>
        public Mode() {
            this.Global = true;
        }

        public void MakeSchemaCompliant() {

        }
    }

}
