/*
 * Defines the XML-serializable model for a word token configuration: an XTokenCfgWord root with a
 * Word string and four limit objects, MaxLocDist, MaxMappedLocDist, MaxPercent and
 * MaxMappedPercent. Each limit class has the same shape: an integer written as the element's text
 * and a Global boolean written as an attribute, for example <MaxPercent
 * Global="true">20</MaxPercent>. XmlSerializer reads and writes only the double-underscore fields.
 * The public properties either create a missing child on first read or set the ...Specified flag
 * of the value they change. Calling MakeSchemaCompliant on the root ensures all four limit objects
 * exist.
 */
using System;
using System.Xml.Serialization;
using System.ComponentModel;

using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord
{
	/// <summary>
	/// Word has no constructor default, so it stays null until set.
	/// </summary>
	[SerializableAttribute()]
	[XmlRootAttribute(ElementName="XTokenCfgWord",Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", IsNullable=false)]
	public class XTokenCfgWord : global::Zendelor.XClassify.CLIX.Config.XToken.IXTokenConfigurationBase
	{
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(ElementName="Word",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", IsNullable=false, DataType="string")]
		public string __Word;
		
		/// <summary>
		/// Null until MaxLocDist is read or assigned; its getter fills it with a default instance,
		/// as do the getters of the other three limits.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(MaxLocDist), ElementName="MaxLocDist",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", IsNullable=false)]
		public MaxLocDist __MaxLocDist;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(MaxMappedLocDist), ElementName="MaxMappedLocDist",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", IsNullable=false)]
		public MaxMappedLocDist __MaxMappedLocDist;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(MaxPercent), ElementName="MaxPercent",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", IsNullable=false)]
		public MaxPercent __MaxPercent;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlElement(Type = typeof(MaxMappedPercent), ElementName="MaxMappedPercent",Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd", IsNullable=false)]
		public MaxMappedPercent __MaxMappedPercent;
		
		[XmlIgnore()]
		public string Word
		{
			get { return __Word; }
			set {
				__Word = value;
			}
		}
		
		[XmlIgnore()]
		public MaxLocDist MaxLocDist
		{
			get {
				if (__MaxLocDist == null)	{
					__MaxLocDist = new MaxLocDist();
				}
				return __MaxLocDist;
			}
			set { 
				__MaxLocDist = value;
			}
		}
		
		[XmlIgnore()]
		public MaxMappedLocDist MaxMappedLocDist
		{
			get {
				if (__MaxMappedLocDist == null)	{
					__MaxMappedLocDist = new MaxMappedLocDist();
				}
				return __MaxMappedLocDist;
			}
			set { 
				__MaxMappedLocDist = value;
			}
		}
		
		[XmlIgnore()]
		public MaxPercent MaxPercent
		{
			get {
				if (__MaxPercent == null)	{
					__MaxPercent = new MaxPercent();
				}
				return __MaxPercent;
			}
			set { 
				__MaxPercent = value;
			}
		}
		
		[XmlIgnore()]
		public MaxMappedPercent MaxMappedPercent
		{
			get {
				if (__MaxMappedPercent == null)	{
					__MaxMappedPercent = new MaxMappedPercent();
				}
				return __MaxMappedPercent;
			}
			set { 
				__MaxMappedPercent = value;
			}
		}
		/// <summary>
		/// Leaves every field null; the children appear only through their getters or
		/// MakeSchemaCompliant.
		/// </summary>
		public XTokenCfgWord() {
		}
		
		/// <summary>
		/// Each line reads a lazy getter, so after this call all four limit objects exist and will
		/// be serialized; their own MakeSchemaCompliant methods change nothing.
		/// </summary>
		public void MakeSchemaCompliant()
		{
			MaxLocDist.MakeSchemaCompliant();
			MaxMappedLocDist.MakeSchemaCompliant();
			MaxPercent.MakeSchemaCompliant();
			MaxMappedPercent.MakeSchemaCompliant();
		}
	}
	
	/// <summary>
	/// Global is serialized as an XML attribute and Value as the element's integer text content.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="MaxLocDist", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd")]
	public class MaxLocDist {
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlAttributeAttribute(AttributeName="Global",DataType="boolean")]
		public bool __Global;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;
		
		/// <summary>
		/// XmlText puts the integer directly inside the element rather than in a child element.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlTextAttribute(DataType="int")]
		public int __Value;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnoreAttribute()]
		public bool __ValueSpecified;
		
		[XmlIgnore()]
		public bool Global
		{
			get { return __Global; }
			set {
				__Global = value;
				__GlobalSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Value
		{
			get { return __Value; }
			set {
				__Value = value;
				__ValueSpecified = true;
			}
		}
		/// <summary>
		/// Sets Global through its setter, so both __Global and __GlobalSpecified start true. Value
		/// is not assigned, so __Value is 0 and __ValueSpecified stays false until the Value setter
		/// runs.
		/// </summary>
		public MaxLocDist() {
			Global = true;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
	
	/// <summary>
	/// Same shape and constructor defaults as MaxLocDist, under the MaxMappedLocDist element name.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="MaxMappedLocDist", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd")]
	public class MaxMappedLocDist {
		
		[XmlAttributeAttribute(AttributeName="Global",DataType="boolean")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __Global;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlTextAttribute(DataType="int")]
		public int __Value;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;
		
		[XmlIgnore()]
		public bool Global
		{
			get { return __Global; }
			set {
				__Global = value;
				__GlobalSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Value
		{
			get { return __Value; }
			set {
				__Value = value;
				__ValueSpecified = true;
			}
		}
		
		public MaxMappedLocDist() {
			Global = true;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
	
	/// <summary>
	/// Same shape and constructor defaults as MaxLocDist, under the MaxPercent element name.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="MaxPercent", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd")]
	public class MaxPercent {
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlAttributeAttribute(AttributeName="Global",DataType="boolean")]
		public bool __Global;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlTextAttribute(DataType="int")]
		public int __Value;
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnore()]
		public bool __ValueSpecified;
		
		[XmlIgnore()]
		public bool Global
		{
			get { return __Global; }
			set {
				__Global = value;
				__GlobalSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Value
		{
			get { return __Value; }
			set {
				__Value = value;
				__ValueSpecified = true;
			}
		}
		public MaxPercent() {
			Global = true;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
	
	/// <summary>
	/// Same shape and constructor defaults as MaxLocDist, under the MaxMappedPercent element name.
	/// </summary>
	[SerializableAttribute()]
	[XmlTypeAttribute(TypeName="MaxMappedPercent", Namespace="http://schema.zendelor.de/XClassify/CLIX/XTokenCfgWord.xsd")]
	public class MaxMappedPercent {
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlAttributeAttribute(AttributeName="Global",DataType="boolean")]
		public bool __Global;
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __GlobalSpecified;
		
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlTextAttribute(DataType="int")]
		public int __Value;
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[XmlIgnore()]
		public bool __ValueSpecified;
		
		[XmlIgnore()]
		public bool Global
		{
			get { return __Global; }
			set {
				__Global = value;
				__GlobalSpecified = true;
			}
		}
		
		[XmlIgnore()]
		public int Value
		{
			get { return __Value; }
			set {
				__Value = value;
				__ValueSpecified = true;
			}
		}
		
		public MaxMappedPercent() {
			Global = true;
		}
		
		public void MakeSchemaCompliant()
		{
		}
	}
}
