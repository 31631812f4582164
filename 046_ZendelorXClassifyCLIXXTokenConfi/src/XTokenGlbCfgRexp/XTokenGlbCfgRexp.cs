/*
 * Holds the global settings for regular-expression tokens as an XML-serializable object. Each
 * setting is a public double-underscore field that carries the XML element attributes, and most
 * fields are paired with a bool "...Specified" flag. The public properties are marked XmlIgnore
 * and wrap those fields, and every setter except IgnoreChars' also raises the flag. Because the
 * constructor assigns its defaults through these setters, a new object already has all nine
 * flagged fields marked as present.
 */
using System.Xml.Serialization;
using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp
{
/// <summary>
/// Serializable enables runtime serialization, and XmlRoot fixes the document element as
/// XTokenGlbCfgRexp in the XTokenGlbCfgRexp.xsd namespace. Changing the name or namespace breaks
/// the reading of XML written before the change.
/// </summary>
[System.Serializable]
[System.Xml.Serialization.XmlRootAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd", IsNullable=false, ElementName="XTokenGlbCfgRexp")]
public class XTokenGlbCfgRexp : IXTokenConfigurationBase {
    
    /// <summary>
    /// This field, not the StartPage property, is what XmlSerializer maps: a namespace-qualified
    /// StartPage element typed as xsd int. The other fields below follow the same pattern,
    /// differing only in element name and schema type.
    /// </summary>
    [System.Xml.Serialization.XmlElementAttribute(ElementName="StartPage", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __StartPage;

    /// <summary>
    /// By XmlSerializer's naming convention, a bool called "&lt;member&gt;Specified" controls its
    /// partner member "__StartPage": when the flag is false, the element is left out on write.
    /// XmlIgnore keeps the flag itself out of the XML. Each "...Specified" field below plays the
    /// same role for the field just above it.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __StartPageSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="PageBound", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __PageBound;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __PageBoundSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxMatches", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxMatches;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxMatchesSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxDist", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxDist;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxDistSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxLocDist", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxLocDist;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxLocDistSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="MaxPercent", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="int",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public int __MaxPercent;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __MaxPercentSpecified;
    
    /// <summary>
    /// Typed as xsd boolean, so the element text is "true" or "false" rather than a number.
    /// </summary>
    [System.Xml.Serialization.XmlElementAttribute(ElementName="IgnoreCase", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="boolean",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __IgnoreCase;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __IgnoreCaseSpecified;
    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="IgnoreBlanks", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="boolean",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __IgnoreBlanks;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __IgnoreBlanksSpecified;
    
    /// <summary>
    /// This string has no Specified companion, so whether it is written depends only on null. With
    /// IsNullable=false, a null value is omitted entirely rather than written as an xsi:nil
    /// element.
    /// </summary>
    [System.Xml.Serialization.XmlElementAttribute(ElementName="IgnoreChars", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="string",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public string __IgnoreChars;

    
    [System.Xml.Serialization.XmlElementAttribute(ElementName="WordBoundOnly", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false,DataType="boolean",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenGlbCfgRexp.xsd")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __WordBoundOnly;

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public bool __WordBoundOnlySpecified;
    
    
    /// <summary>
    /// The property is XmlIgnore so the value is not serialized a second time under the property
    /// name. The setter marks the field as specified, so any value assigned here, even 0, will be
    /// emitted. Clearing __StartPageSpecified directly is the only way to suppress the element
    /// again. The properties below work the same way, apart from IgnoreChars.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int StartPage {
        get {
            return this.__StartPage;
        }
        set {
            this.__StartPage = value;
            this.__StartPageSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int PageBound {
        get {
            return this.__PageBound;
        }
        set {
            this.__PageBound = value;
            this.__PageBoundSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int MaxMatches {
        get {
            return this.__MaxMatches;
        }
        set {
            this.__MaxMatches = value;
            this.__MaxMatchesSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int MaxDist {
        get {
            return this.__MaxDist;
        }
        set {
            this.__MaxDist = value;
            this.__MaxDistSpecified = true;
        }
    }
    
    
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
    public bool IgnoreCase {
        get {
            return this.__IgnoreCase;
        }
        set {
            this.__IgnoreCase = value;
            this.__IgnoreCaseSpecified = true;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool IgnoreBlanks {
        get {
            return this.__IgnoreBlanks;
        }
        set {
            this.__IgnoreBlanks = value;
            this.__IgnoreBlanksSpecified = true;
        }
    }
    
    
    /// <summary>
    /// No flag is touched here: assigning a non-null string makes the element appear, and assigning
    /// null removes it.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string IgnoreChars {
        get {
            return this.__IgnoreChars;
        }
        set {
            this.__IgnoreChars = value;
        }
    }
    
    
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool WordBoundOnly {
        get {
            return this.__WordBoundOnly;
        }
        set {
            this.__WordBoundOnly = value;
            this.__WordBoundOnlySpecified = true;
        }
    }

    // Default constructor
    public XTokenGlbCfgRexp() : base() {    
        // Each default is assigned through its property setter, so every Specified flag starts out
        // true and a freshly constructed object writes all nine value elements. IgnoreChars is not
        // assigned here, so it stays null and its element is omitted until it is set.
        this.StartPage = 0;
        this.PageBound = -1;
        this.MaxMatches = -1;
        this.MaxDist = -1;
        this.MaxLocDist = 2;
        this.MaxPercent = 10;
        this.IgnoreCase = false;
        this.IgnoreBlanks = false;
        this.WordBoundOnly = false;
    }

    /// <summary>
    /// The method body is empty, so calling it leaves the object unchanged.
    /// </summary>
    public void MakeSchemaCompliant() {
    }
}
}
