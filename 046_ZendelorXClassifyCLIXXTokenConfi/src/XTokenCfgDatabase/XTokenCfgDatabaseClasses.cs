/*
 * Defines the XML-serializable object model for a token configuration. It names a table, a Column
 * with matching options, a MapColumn, and a list of Geometry entries, and each Geometry holds a
 * list of Range entries. XmlSerializer reads and writes only the double-underscore fields. The
 * public properties are XmlIgnore'd wrappers: reference-typed ones create a missing child on first
 * read, and value-typed ones set the matching ...Specified flag. MakeSchemaCompliant walks down
 * from the root, forcing child objects into existence and ensuring at least one Geometry, and
 * within each at least one Range, so these elements appear in the serialized output.
 */
using System;
using System.Xml.Serialization;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;

using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase {
	/// <summary>
	/// Typed wrapper over ArrayList whose Add, Insert, Remove and indexer take or return Range.
	/// Inherited ArrayList members still accept any object, and the indexer's cast throws
	/// InvalidCastException if a non-Range element was stored that way.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	[SerializableAttribute()]
	public class RangeCollection : ArrayList
	{
		public Range Add(Range 	obj)
		{
			base.Add(obj);
			return obj;
		}
		
		/// <summary>
		/// Creates a default Range, appends it and returns it so the caller can fill it in;
		/// Geometry.MakeSchemaCompliant uses this to add an entry to an empty list.
		/// </summary>
		public Range Add()
		{								
			return Add(new Range());
		}
		
		public void	Insert(int index, Range obj)
		{
			base.Insert(index, obj);
		}
		
		public void	Remove(Range obj)
		{
			// ArrayList.Remove drops the first element equal to obj and does nothing if no element
			// matches.
			base.Remove(obj);
		}
		
		public Range this[int index]
		{
			get { return (Range)base[index]; }
			set { base[index] = value;}
		}
	}
	
	/// <summary>
	/// Same typed ArrayList pattern as RangeCollection, holding Geometry items for
	/// XTokenCfgDatabase.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	[SerializableAttribute()]
	public class GeometryCollection : ArrayList
	{
		public Geometry Add(Geometry 	obj)
		{
			base.Add(obj);
			return obj;
		}
		
		public Geometry Add()
		{										
			return Add(new Geometry());
		}
		
		public void	Insert(int index, Geometry obj)
		{
			base.Insert(index, obj);
		}
		
		public void	Remove(Geometry obj)
		{
			base.Remove(obj);
		}
		
		public Geometry this[int index]
		{
			get { return (Geometry)base[index]; }
			set { base[index] = value;}
		}
	}
	
	
	/// <summary>
	/// Holds Left, Top, Width and Height as separate int elements, each paired with a Specified
	/// flag.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="Rectangle", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class Rectangle {
		
		[XmlElement(ElementName="Left",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="int")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __Left;
		/// <summary>
		/// XmlSerializer writes __Left only while this flag is true and sets it when it reads a
		/// Left element; the other ...Specified fields pair with their value fields by the same
		/// naming.
		/// </summary>
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __LeftSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="Top",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="int")]
		public int __Top;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __TopSpecified;
		
		[XmlElement(ElementName="Width",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="int")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __Width;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __WidthSpecified;
		
		[XmlElement(ElementName="Height",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="int")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __Height;
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnore()]
		public bool __HeightSpecified;
		
		[XmlIgnore()]
		public int Left
		{
			get { return __Left; }
			// Assigning through the property also marks the value as specified, so even 0 is
			// written out; writing __Left directly leaves the flag untouched.
			set {
				__Left = value;
				__LeftSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Top
		{
			get { return __Top; }
			set {
				__Top = value;
				__TopSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Width
		{
			get { return __Width; }
			set {
				__Width = value;
				__WidthSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Height
		{
			get { return __Height; }
			set {
				__Height = value;
				__HeightSpecified = true;
			}
		}
		
		/// <summary>
		/// All four flags start true, so a new Rectangle serializes all four elements, with value 0
		/// for any that are not assigned.
		/// </summary>
		public Rectangle() {
			__LeftSpecified = true;
			__TopSpecified = true;
			__WidthSpecified = true;
			__HeightSpecified = true;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
	
	/// <summary>
	/// Root element of the serialized document; only the double-underscore fields below take part
	/// in serialization.
	/// </summary>
	[SerializableAttribute()]
	[XmlRootAttribute(ElementName="XTokenCfgDatabase",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false)]
	public class XTokenCfgDatabase: IXTokenConfigurationBase {
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="Table",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="string")]
		public string __Table;
		
		/// <summary>
		/// May be null; the Column property replaces null with a default Column on first read.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(Column), ElementName="Column",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false)]
		public Column __Column;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(MapColumn), ElementName="MapColumn",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false)]
		public MapColumn __MapColumn;
		
		/// <summary>
		/// XmlElement on a collection makes each Geometry a direct child element with no wrapping
		/// list element; Type tells the serializer the untyped ArrayList items are Geometry.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(Geometry), ElementName="Geometry",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false)]
		public GeometryCollection __GeometryCollection;
		
		[XmlIgnore()]
		public string Table
		{
			get { return __Table; }
			set {
				__Table = value;}
		}
		
		[XmlIgnore()]
		public Column Column
		{
			// Never returns null: it creates and stores a default instance. As a result, merely
			// reading the property makes a Column element appear in later serialization.
			get {
				if (__Column==null)
				{
					__Column = new Column();
				}
				return __Column;
			}
			set { 
				__Column = value;
			}
		}
		
		[XmlIgnore()]
		public MapColumn MapColumn
		{
			get {
				if (__MapColumn == null)	{
					__MapColumn = new MapColumn();
				}
				return __MapColumn;
			}
			set { 
				__MapColumn = value;
			}
		}
		
		[XmlIgnore()]
		public GeometryCollection GeometryCollection
		{
			get {
				if (__GeometryCollection == null)	{
					__GeometryCollection = new GeometryCollection();
				}
				return __GeometryCollection;
			}
			set { 
				__GeometryCollection = value;
			}
		}
		public XTokenCfgDatabase() {
			// Table starts non-null, while Column, MapColumn and the geometry list stay null until
			// read or assigned.
			Table = string.Empty;
		}
		
		/// <summary>
		/// Goes through the lazy properties, so a missing Column or MapColumn is created here even
		/// though their own MakeSchemaCompliant bodies change nothing.
		/// </summary>
		public void MakeSchemaCompliant()
		{
			Column.MakeSchemaCompliant();
			MapColumn.MakeSchemaCompliant();
			// An empty list gets one default Geometry, which in turn gets one default Range;
			// otherwise each existing Geometry is processed. Example: with two Geometry entries,
			// one holding no Range, both are kept and the empty one gains one Range.
			if (GeometryCollection.Count == 0)
			{
				Geometry obj = GeometryCollection.Add();
				obj.MakeSchemaCompliant();
			}
			else
			{
				foreach (Geometry obj in GeometryCollection)
				{
					obj.MakeSchemaCompliant();
				}
			}
		}
		
		/// <summary>
		/// Reads the raw fields rather than the properties, so formatting never creates a Column as
		/// a side effect.
		/// </summary>
		public override string ToString()
		{
			string s = "[";
			// Example: Table "Orders", column name "Id" and Quality Accurate give "[Orders:Id]
			// Quality=Accurate"; with no column name the result is "[Orders]", and with nothing
			// set it is "[]".
			if (!String.IsNullOrEmpty(this.__Table)) s += this.__Table;
			if ((this.__Column != null) && (!String.IsNullOrEmpty(this.__Column.__Name))) {
				if(!String.IsNullOrEmpty(this.__Column.__Name)) s += ":" + this.__Column.__Name + "]";
				s = s + " Quality=" + this.__Column.__Quality;
			}
			else
				s += "]";
			return s;
		}
	}
	
	/// <summary>
	/// Settings for a named column: case handling, ignored characters, blanks, word start and stop
	/// flags, and a Quality value.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="Column", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
	public class Column {
		
		[XmlElement(ElementName="Name",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="string")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public string __Name;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="IgnoreCase",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="boolean")]
		public bool __IgnoreCase;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __IgnoreCaseSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="IgnoreChars",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="string")]
		public string __IgnoreChars;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="IgnoreBlanks",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="boolean")]
		public bool __IgnoreBlanks;
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnore()]
		public bool __IgnoreBlanksSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="StartAtWord",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="boolean")]
		public bool __StartAtWord;
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnore()]
		public bool __StartAtWordSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="StopAtWord",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="boolean")]
		public bool __StopAtWord;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __StopAtWordSpecified;
		
		/// <summary>
		/// No DataType is given, so the serializer formats this element by the Quality type itself.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="Quality",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false)]
		public Quality __Quality;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnore()]
		public bool __QualitySpecified;
		
		[XmlIgnore()]
		public string Name
		{
			get { return __Name; }
			set {
				__Name = value;
			}
		}
		
		[XmlIgnore()]
		public bool IgnoreCase
		{
			get { return __IgnoreCase; }
			set {
				__IgnoreCase = value;
				__IgnoreCaseSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public string IgnoreChars
		{
			get { return __IgnoreChars; }
			set {
				__IgnoreChars = value;
			}
		}
		
		[XmlIgnore()]
		public bool IgnoreBlanks
		{
			get { return __IgnoreBlanks; }
			set {
				__IgnoreBlanks = value;
				__IgnoreBlanksSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public bool StartAtWord
		{
			get { return __StartAtWord; }
			set {
				__StartAtWord = value;
				__StartAtWordSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public bool StopAtWord
		{
			get { return __StopAtWord; }
			set {
				__StopAtWord = value;
				__StopAtWordSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public Quality Quality
		{
			get { return __Quality; }
			set {
				__Quality = value;
				__QualitySpecified = true;
			}
		}
		/// <summary>
		/// Uses the property setters, so every ...Specified flag ends up true and each boolean and
		/// Quality element is written even at these defaults. Name and IgnoreChars start as empty
		/// strings rather than null.
		/// </summary>
		public Column() {
			Name = string.Empty;
			IgnoreCase = true;
			IgnoreChars = string.Empty;
			IgnoreBlanks = true;
			StartAtWord = true;
			StopAtWord = true;
			Quality = global::Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality.Accurate;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
	
	/// <summary>
	/// Holds Name, IgnoreCase and Value, using the same field, property and Specified pattern as
	/// Column.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="MapColumn", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
	public class MapColumn {
		
		[XmlElement(ElementName="Name",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="string")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public string __Name;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="IgnoreCase",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="boolean")]
		public bool __IgnoreCase;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __IgnoreCaseSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="Value",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false, DataType="string")]
		public string __Value;
		
		[XmlIgnore()]
		public string Name
		{
			get { return __Name; }
			set {
				__Name = value;
			}
		}
		
		[XmlIgnore()]
		public bool IgnoreCase
		{
			get { return __IgnoreCase; }
			set {
				__IgnoreCase = value;
				__IgnoreCaseSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public string Value
		{
			get { return __Value; }
			set {
				__Value = value;
			}
		}
		/// <summary>
		/// IgnoreCase defaults to true through its setter, which marks it specified; Name and Value
		/// start non-null.
		/// </summary>
		public MapColumn() {
			Name = string.Empty;
			IgnoreCase = true;
			Value = string.Empty;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
	
	/// <summary>
	/// Wraps a RangeCollection and exposes list operations that all go through the lazy
	/// RangeCollection property, so none of them sees a null list.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="Geometry", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
	public class Geometry {
		
		/// <summary>
		/// Serialized as repeated Range child elements with no wrapping list element.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(Range), ElementName="Range",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd", IsNullable=false)]
		public RangeCollection __RangeCollection;
		
		/// <summary>
		/// The public GetEnumerator lets C# foreach iterate a Geometry directly; DispId(-4) marks
		/// it as the enumeration member for COM clients.
		/// </summary>
		[DispId(-4)]
		public IEnumerator GetEnumerator()
		{
			return RangeCollection.GetEnumerator();
		}
		public Range	Add(Range obj)
		{
			return RangeCollection.Add(obj);
		}
		
		[XmlIgnore()]
		public Range this[int index]
		{
			get { return RangeCollection[index]; }
		}
		
		[XmlIgnore()]
		public int Count
		{
			get { return RangeCollection.Count; }
		}
		
		public void Clear()
		{
			RangeCollection.Clear();
		}
		
		/// <summary>
		/// Looks up the Range at index and then removes by value, so ArrayList.Remove drops the
		/// first equal element. An out-of-range index throws ArgumentOutOfRangeException before
		/// anything is removed.
		/// </summary>
		public Range Remove(int index)
		{
			Range obj = RangeCollection[index];
			RangeCollection.Remove(obj);
			return obj;
		}
		
		public void Remove(object obj)
		{
			RangeCollection.Remove(obj);
		}
		
		[XmlIgnore()]
		public RangeCollection RangeCollection
		{
			get {
				if (__RangeCollection == null)	{
					__RangeCollection = new RangeCollection();
				}
				return __RangeCollection;
			}
			set { 
				__RangeCollection = value;
			}
		}
		public Geometry() {
		}
		
		/// <summary>
		/// Same rule as the root: an empty list gets one new Range; otherwise every existing Range
		/// is passed to its own MakeSchemaCompliant.
		/// </summary>
		public void MakeSchemaCompliant()
		{
			if (RangeCollection.Count == 0)
			{
				Range obj = RangeCollection.Add();
				obj.MakeSchemaCompliant();
			}
			else
			{
				foreach (Range obj in RangeCollection)
				{
					obj.MakeSchemaCompliant();
				}
			}
		}
	}
}
