/*
 * Two XML-serializable types, StartPage and PageBound, are defined with the same shape: an integer
 * written as the element's text, plus an optional boolean Global attribute. Each public property
 * writes its raw field and sets the matching flag, so XmlSerializer can tell a value that was
 * assigned from one left at its default. Both constructors assign Global through its property, so
 * every new instance begins with Global set to true and marked as present.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="StartPage", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
    public class StartPage {
        
        /// <summary>
        /// Raw storage for the Global attribute. Writing it directly skips the presence flag that
        /// the property sets.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Global", DataType="boolean")]
        public bool __Global;
        
        /// <summary>
        /// XmlSerializer pairs a bool named after a member plus "Specified" with that member. While
        /// this is false, the Global attribute is left out when writing.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __GlobalSpecified;
        
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlTextAttribute(DataType="int")]
        public int __Value;
        
        /// <summary>
        /// Only the Value setter sets this to true. A direct write to __Value leaves it false.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __ValueSpecified;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool Global {
            get {
                return this.__Global;
            }
            // The flag is set even when the value is false, so assigning false still writes
            // Global="false" rather than dropping the attribute.
            set {
                this.__Global = value;
                this.__GlobalSpecified = true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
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
        /// Going through the property rather than the field marks Global as present. For example, a
        /// StartPage that is never touched is written with Global="true".
        /// </summary>
        public StartPage() {
            this.Global = true;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// Same layout and behaviour as StartPage, under the XML type name PageBound.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="PageBound", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgPageGeom.xsd")]
    public class PageBound {
        
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Global", DataType="boolean")]
        public bool __Global;
        
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __GlobalSpecified;
        
        [System.Xml.Serialization.XmlTextAttribute(DataType="int")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Value;
        
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool __ValueSpecified;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool Global {
            get {
                return this.__Global;
            }
            set {
                this.__Global = value;
                this.__GlobalSpecified = true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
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
        /// Same as StartPage, so new instances are written with Global="true" unless it is changed.
        /// </summary>
        public PageBound() {
            this.Global = true;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
}
