/*
 * Defines the XML-serializable object model for a barcode token configuration. Each class keeps
 * its data in public double-underscore fields that carry the XmlSerializer mapping, while
 * same-named properties are marked XmlIgnore and only wrap those fields. Setting a numeric or
 * boolean property also raises its matching Specified flag, which XmlSerializer reads to decide
 * whether to write that element. Constructors set defaults through the properties, so those
 * elements are written by default. Geometry holds a list of Range entries, each Range owns one
 * Rectangle region, and MakeSchemaCompliant walks that tree top-down to create children that must
 * exist before writing.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode {
  using System.Xml.Serialization;
  using System.Xml.Schema;
  using System.ComponentModel;
  using System.Collections;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Holds the namespace string that every XmlType and XmlElement attribute below repeats
  /// literally; changing it here does not change those attributes.
  /// </summary>
  public struct Declarations {
    public const string SchemaVersion = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd";
  }

  /// <remarks/>
  [System.SerializableAttribute()]
  [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", TypeName="Column")]
  public class Column {

    /// <summary>
    /// XmlSerializer reads and writes this public field, not the Name property, because the
    /// property is marked XmlIgnore.
    /// </summary>
    [System.Xml.Serialization.XmlElementAttribute(ElementName="Name", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="string", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public string __Name;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string Name {
      get { 
        return __Name;
      }
      set {
        __Name = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="IgnoreCase", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="boolean", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __IgnoreCase;
    /// <summary>
    /// Follows XmlSerializer's Specified convention: a bool named after __IgnoreCase plus Specified
    /// decides whether the element is written, and is set when the element is read. The setter
    /// below turns it on, so once IgnoreCase has been assigned, even to false, the element is
    /// emitted.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __IgnoreCaseSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool IgnoreCase {
      get { 
        return __IgnoreCase;
      }
      set {
        __IgnoreCase = value;
        __IgnoreCaseSpecified = true;
      }
    }

    /// <summary>
    /// Name starts as an empty string rather than null, and IgnoreCase is assigned through its
    /// property so its flag is already true; a new Column therefore writes both elements, Name
    /// empty and IgnoreCase true.
    /// </summary>
    public Column () {
      Name = "";

      IgnoreCase = true;
    }
    public void MakeSchemaCompliant() {
    }
  }

  /// <remarks/>
  [System.SerializableAttribute()]
  [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", TypeName="MapColumn")]
  public class MapColumn {

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    [System.Xml.Serialization.XmlElementAttribute(ElementName="Name", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="string", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    public string __Name;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string Name {
      get { 
        return __Name;
      }
      set {
        __Name = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="IgnoreCase", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="boolean", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __IgnoreCase;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __IgnoreCaseSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool IgnoreCase {
      get { 
        return __IgnoreCase;
      }
      set {
        __IgnoreCase = value;
        __IgnoreCaseSpecified = true;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="Value", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="string", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public string __Value;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string Value {
      get { 
        return __Value;
      }
      set {
        __Value = value;
      }
    }

    /// <summary>
    /// Uses the same pattern as Column, and Value also starts empty, so a freshly constructed
    /// instance writes all three elements.
    /// </summary>
    public MapColumn () {
      Name = "";

      IgnoreCase = true;

      Value = "";
    }
    public void MakeSchemaCompliant() {
    }
  }

  /// <remarks/>
  [System.SerializableAttribute()]
  [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", TypeName="Geometry")]
  public class Geometry {

    /// <summary>
    /// There is no XmlArray attribute, so each Range is written as a repeated Range element
    /// directly inside Geometry, with no wrapper element. The field stays null until the
    /// RangeCollection property is first read.
    /// </summary>
    [System.Xml.Serialization.XmlElementAttribute("Range", typeof(Range), Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", IsNullable=false)]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public RangeCollection __RangeCollection;

    /// <summary>
    /// DispId -4 is the COM identifier for a new-enumerator member, so COM clients can enumerate
    /// the ranges; in C# it also lets foreach run directly over a Geometry.
    /// </summary>
    [DispId(-4)]
    public System.Collections.IEnumerator GetEnumerator() {
      return RangeCollection.GetEnumerator();
    }

    /// <summary>
    /// Appends to the end and returns the same instance, so a caller can add and configure it in
    /// one expression.
    /// </summary>
    public Range Add(Range obj) {
      return RangeCollection.Add(obj);
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public Range this[int index] {
      get {
        return RangeCollection[index];
      }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int Count {
      get {
        return RangeCollection.Count;
      }
    }

    public void Clear() {
      RangeCollection.Clear();
    }

    /// <summary>
    /// Fetches the item by position first so it can be returned. An index outside 0 to Count minus
    /// 1 throws from the ArrayList indexer before anything is removed.
    /// </summary>
    public Range Remove(int index) {
      Range obj = RangeCollection[index];
      RangeCollection.Remove(obj);
      return obj;
    }

    /// <summary>
    /// With an object argument only ArrayList.Remove(object) applies, so any value is accepted, and
    /// one not in the list leaves it unchanged.
    /// </summary>
    public void Remove(object obj) {
      RangeCollection.Remove(obj);
    }

    /// <summary>
    /// Creates the list lazily, so every member above works on a new Geometry. Reading this
    /// property is what turns a null field into an empty list.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public RangeCollection RangeCollection {
      get {
        if(__RangeCollection == null)
        {
            __RangeCollection = new RangeCollection();
        }
        return __RangeCollection;
      }
      set {
        __RangeCollection = value;
      }
    }

    public Geometry () {
    }
    /// <summary>
    /// Makes sure at least one Range exists. An empty Geometry gets one default Range with
    /// StartPage 0, PageCount -1 and a zero Rectangle as ROI; otherwise each existing Range is
    /// completed instead. Example: with two ranges, nothing is added and each one gets its ROI
    /// created.
    /// </summary>
    public void MakeSchemaCompliant() {
      if(RangeCollection.Count == 0)
      {
        Range tmp1 = RangeCollection.Add();

        tmp1.MakeSchemaCompliant();
      }else
      {
      foreach(Range tmp2 in RangeCollection)
      {
        tmp2.MakeSchemaCompliant();
      }
      }
    }
  }

  /// <remarks/>
  [System.SerializableAttribute()]
  [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", TypeName="Range")]
  public class Range {

    [System.Xml.Serialization.XmlElementAttribute(ElementName="StartPage", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public int __StartPage;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __StartPageSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int StartPage {
      get { 
        return __StartPage;
      }
      set {
        __StartPage = value;
        __StartPageSpecified = true;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="PageCount", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public int __PageCount;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __PageCountSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int PageCount {
      get { 
        return __PageCount;
      }
      set {
        __PageCount = value;
        __PageCountSpecified = true;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("ROI", typeof(Rectangle), Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", IsNullable=false)]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public Rectangle __ROI;
    /// <summary>
    /// Created on first read; until then the field is null and XmlSerializer writes no ROI element.
    /// </summary>
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public Rectangle ROI {
      get {
        if(__ROI == null)
        {
            __ROI = new Rectangle();
        }
        return __ROI;
      }
      set {
        __ROI = value;
      }
    }

    /// <summary>
    /// Both values go through their setters, so StartPage 0 and PageCount -1 are flagged and
    /// written even if the caller never assigns them.
    /// </summary>
    public Range () {
      StartPage = 0;

      PageCount = -1;

    }
    /// <summary>
    /// Reading ROI here creates the Rectangle if it is missing, so a completed Range serializes a
    /// ROI with four coordinates.
    /// </summary>
    public void MakeSchemaCompliant() {
      ROI.MakeSchemaCompliant();
    }
  }

  /// <remarks/>
  [System.SerializableAttribute()]
  [EditorBrowsable(EditorBrowsableState.Advanced)]
  public class RangeCollection:System.Collections.ArrayList
  {
    /// <summary>
    /// Typed wrapper over ArrayList.Add that returns the added item instead of its index.
    /// </summary>
    public Range Add(Range obj) {
      base.Add(obj);
      return (Range)obj;
    }

    public Range Add() {
      return Add(new Range());
    }

    /// <summary>
    /// The new modifier hides the ArrayList members only for callers holding a RangeCollection
    /// reference. Through an ArrayList or IList reference, any object can still be stored.
    /// </summary>
    public new void Insert(int index, Range obj) {
      base.Insert(index, obj);
    }

    public void Remove(Range obj) {
      base.Remove(obj);
    }

    /// <summary>
    /// The getter casts, so an element that is not a Range, inserted through the base type, throws
    /// InvalidCastException here.
    /// </summary>
    public new Range this[int index] {
      get { return (Range) base[index]; }
      set { base[index] = value; }
    }
  }
  
  /// <remarks/>
  [System.SerializableAttribute()]
  [EditorBrowsable(EditorBrowsableState.Advanced)]
  public class GeometryCollection:System.Collections.ArrayList
  {
    /// <summary>
    /// Uses the same typed-list pattern as RangeCollection for Geometry items; Add() appends a new
    /// empty Geometry and returns it.
    /// </summary>
    public Geometry Add(Geometry obj) {
      base.Add(obj);
      return (Geometry)obj;
    }

    public Geometry Add() {
      return Add(new Geometry());
    }

    public new void Insert(int index, Geometry obj) {
      base.Insert(index, obj);
    }

    public void Remove(Geometry obj) {
      base.Remove(obj);
    }

    public new Geometry this[int index] {
      get { return (Geometry) base[index]; }
      set { base[index] = value; }
    }
  }

  /// <remarks/>
  [System.SerializableAttribute()]
  [EditorBrowsable(EditorBrowsableState.Advanced)]
  [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", TypeName="Rectangle")]
  public class Rectangle {

    [System.Xml.Serialization.XmlElementAttribute(ElementName="Left", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public int __Left;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __LeftSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int Left {
      get { 
        return __Left;
      }
      set {
        __Left = value;
        __LeftSpecified = true;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="Top", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public int __Top;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __TopSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int Top {
      get { 
        return __Top;
      }
      set {
        __Top = value;
        __TopSpecified = true;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="Width", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public int __Width;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public bool __WidthSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int Width {
      get { 
        return __Width;
      }
      set {
        __Width = value;
        __WidthSpecified = true;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute(ElementName="Height", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public int __Height;
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public bool __HeightSpecified;
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public int Height {
      get { 
        return __Height;
      }
      set {
        __Height = value;
        __HeightSpecified = true;
      }
    }

    /// <summary>
    /// Sets the four Specified flags directly and leaves the coordinates at 0, so a new Rectangle
    /// writes Left, Top, Width and Height as 0 rather than omitting them.
    /// </summary>
    public Rectangle () {
      __LeftSpecified = true;

      __TopSpecified = true;

      __WidthSpecified = true;

      __HeightSpecified = true;
    }
    public void MakeSchemaCompliant() {
    }
  }
}
