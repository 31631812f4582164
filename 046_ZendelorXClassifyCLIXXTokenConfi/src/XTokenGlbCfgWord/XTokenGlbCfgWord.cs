/*
 * Holds the global settings for word tokens as an XML-serializable object with the same layout as
 * the regular-expression variant. Four int fields each carry an element attribute in the
 * XTokenGlbCfgWord.xsd namespace, and each has a "...Specified" flag. XmlIgnore'd properties wrap
 * the fields and raise the flag on every set. The constructor assigns through these setters, so
 * all four elements are written for a new object.
 */
using System.Xml.Serialization;
using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord
{
[System.Serializable]
[System.Xml.Serialization.XmlRootAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd", IsNullable=false, ElementName="XTokenGlbCfgWord")]
public class XTokenGlbCfgWord : IXTokenConfigurationBase {
    
    /// <summary>
    /// XmlSerializer maps this field, not the MaxLocDist property, to a namespace-qualified
    /// MaxLocDist element typed as xsd int. The three fields below follow the same pattern.
    /// </summary>
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxLocDist", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxLocDist;

    /// <summary>
    /// XmlSerializer pairs this flag with "__MaxLocDist" by name, and a false value omits that
    /// element on write. XmlIgnore keeps the flag itself out of the XML.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxLocDistSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxMappedLocDist", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxMappedLocDist;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxMappedLocDistSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxPercent", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxPercent;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxPercentSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxMappedPercent", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgWord.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxMappedPercent;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxMappedPercentSpecified;
    
    
    /// <summary>
    /// The setter sets the Specified flag, so any assigned value is emitted, including -1. Only
    /// clearing __MaxLocDistSpecified directly suppresses the element. The other three properties
    /// behave identically.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int MaxLocDist {
        get {
            return this.__MaxLocDist;
        }
        set {
            this.__MaxLocDist = value;
            this.__MaxLocDistSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int MaxMappedLocDist {
        get {
            return this.__MaxMappedLocDist;
        }
        set {
            this.__MaxMappedLocDist = value;
            this.__MaxMappedLocDistSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int MaxPercent {
        get {
            return this.__MaxPercent;
        }
        set {
            this.__MaxPercent = value;
            this.__MaxPercentSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int MaxMappedPercent {
        get {
            return this.__MaxMappedPercent;
        }
        set {
            this.__MaxMappedPercent = value;
            this.__MaxMappedPercentSpecified = true;
        }
    }

    // Default constructor
    public XTokenGlbCfgWord() : base() {    
        // The defaults go through the setters, so all four Specified flags are true once
        // construction finishes.
        this.MaxLocDist = -1;
        this.MaxMappedLocDist = 2;
        this.MaxPercent = -1;
        this.MaxMappedPercent = 10;
    }

    /// <summary>
    /// The body is empty, so the call has no effect on the object.
    /// </summary>
    public void MakeSchemaCompliant() {
    }
}

}
