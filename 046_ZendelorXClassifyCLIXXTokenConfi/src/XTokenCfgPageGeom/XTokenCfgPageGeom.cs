/*
 * Defines the page geometry token configuration that XmlSerializer maps to the XTokenCfgPageGeom
 * root element: StartPage and PageBound child objects plus four integer bounds for width and
 * height. Child objects are created on first read of their properties. Each integer has a
 * Specified flag that the serializer checks before writing it and that the setters raise. The
 * constructor raises all four flags, so a new instance writes every bound, and MakeSchemaCompliant
 * forwards to both children.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom
{
    [Serializable()]
    [XmlRoot(ElementName = "XTokenCfgPageGeom", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd", IsNullable = false)]
    public class XTokenCfgPageGeom : Zendelor.XClassify.CLIX.Config.XToken.IXTokenConfigurationBase {
        /// <summary>
        /// StartPage here cannot be the Layout type of the same name, since the XTokenCfgLayout
        /// namespace is not imported.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type=typeof(StartPage), ElementName = "StartPage", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
        public StartPage __StartPage;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type=typeof(PageBound), ElementName = "PageBound", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
        public PageBound __PageBound;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "MinWidth", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
        public int __MinWidth;
        
        /// <summary>
        /// Linked by name to __MinWidth. While it is false the serializer leaves MinWidth out of
        /// the output, and it is set to true when the element is read; the other three flags work
        /// the same way.
        /// </summary>
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __MinWidthSpecified;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "MaxWidth", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
        public int __MaxWidth;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __MaxWidthSpecified;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "MinHeight", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
        public int __MinHeight;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __MinHeightSpecified;
        
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "MaxHeight", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
        public int __MaxHeight;
        
        [XmlIgnore()]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool __MaxHeightSpecified;


        /// <summary>
        /// Never returns null: a missing StartPage is created and kept on first read, which also
        /// makes it appear in the next serialization.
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
        
        /// <summary>
        /// Setting a bound raises its flag, so for example MinWidth = 0 is still written as an
        /// element.
        /// </summary>
        [XmlIgnore()]
        public int MinWidth {
            get {
                return this.__MinWidth;
            }
            set {
                this.__MinWidth = value;
                this.__MinWidthSpecified = true;
            }
        }
        
        [XmlIgnore()]
        public int MaxWidth {
            get {
                return this.__MaxWidth;
            }
            set {
                this.__MaxWidth = value;
                this.__MaxWidthSpecified = true;
            }
        }
        
        [XmlIgnore()]
        public int MinHeight {
            get {
                return this.__MinHeight;
            }
            set {
                this.__MinHeight = value;
                this.__MinHeightSpecified = true;
            }
        }
        
        [XmlIgnore()]
        public int MaxHeight {
            get {
                return this.__MaxHeight;
            }
            set {
                this.__MaxHeight = value;
                this.__MaxHeightSpecified = true;
            }
        }

        /// <summary>
        /// Raises every flag without assigning any values, so a fresh instance writes MinWidth,
        /// MaxWidth, MinHeight and MaxHeight all as 0.
        /// </summary>
        public XTokenCfgPageGeom() {
            this.__MinWidthSpecified = true;
            this.__MaxWidthSpecified = true;
            this.__MinHeightSpecified = true;
            this.__MaxHeightSpecified = true;
        }

        /// <summary>
        /// Reads through the properties, so both children exist before their own
        /// MakeSchemaCompliant runs.
        /// </summary>
        public void MakeSchemaCompliant() {
            this.StartPage.MakeSchemaCompliant();
            this.PageBound.MakeSchemaCompliant();
        }
    }
}
