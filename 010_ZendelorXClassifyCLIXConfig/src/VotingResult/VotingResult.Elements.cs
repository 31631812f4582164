/*
 * Defines the object model of a voting result XML document: a VotingResult root holding Classifier
 * entries, which hold Class entries, which hold Covariance values. Each schema value is a public
 * double-underscore field carrying XmlSerializer attributes. Every int and double field is paired
 * with a bool field of the same name plus "Specified"; XmlSerializer reads that flag by naming
 * convention to decide whether to emit the value. The matching public property is marked
 * XmlIgnore, returns the field, and on set also raises the flag. Collection properties create an
 * empty collection on first read, so their callers never get null, although the raw field may
 * still be null.
 */
namespace Zendelor.XClassify.CLIX.Config.VotingResult {
	using System.Xml.Serialization;

	/// <summary>
	/// The constructor raises all six flags, so a new Class writes Id, Confidence, DocCount,
	/// HitCount, MatchCount and RestConfidence as zero even if none was assigned; to drop one from
	/// the output, clear its flag.
	/// </summary>
	[System.Xml.Serialization.XmlTypeAttribute(TypeName="Class", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
	[System.SerializableAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
	public class Class {
    
		/// <summary>
		/// Written as an attribute with no namespace; when __IdSpecified is false the attribute is
		/// left out.
		/// </summary>
		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Id", DataType="int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Id;
    
		/// <summary>
		/// XmlIgnore keeps the flag out of the XML itself; the serializer still reads it to decide
		/// whether __Id is written.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __IdSpecified;
    
		/// <summary>
		/// Qualified form places the Confidence element in the voting result namespace, and it is
		/// written only while __ConfidenceSpecified is true.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(ElementName="Confidence", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="double", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public double __Confidence;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ConfidenceSpecified;
    
		/// <summary>
		/// Each Covariance item becomes its own Covariance element directly under Class, with no
		/// wrapper element; a null field writes none.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(Type=typeof(Covariance), ElementName="Covariance", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public CovarianceCollection __CovarianceCollection;
    
		[System.Xml.Serialization.XmlElementAttribute(ElementName="DocCount", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __DocCount;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __DocCountSpecified;
    
		[System.Xml.Serialization.XmlElementAttribute(ElementName="HitCount", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __HitCount;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __HitCountSpecified;
    
		[System.Xml.Serialization.XmlElementAttribute(ElementName="MatchCount", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __MatchCount;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __MatchCountSpecified;
    
		[System.Xml.Serialization.XmlElementAttribute(ElementName="RestConfidence", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="double", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public double __RestConfidence;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __RestConfidenceSpecified;
    
		/// <summary>
		/// Assigning any value, 0 included, marks Id as present, so setting a property is the
		/// normal way to make sure it is serialized.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public int Id {
		get {
				return this.__Id;
			}
			set {
				this.__Id = value;
				this.__IdSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public double Confidence {
		get {
				return this.__Confidence;
			}
			set {
				this.__Confidence = value;
				this.__ConfidenceSpecified = true;
			}
		}
    
		/// <summary>
		/// Reading this property creates an empty collection when the field is null, so a getter
		/// call alone turns a null field into an empty one.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public CovarianceCollection CovarianceCollection {
		get {
				if ((this.__CovarianceCollection == null)) {
					this.__CovarianceCollection = new CovarianceCollection();
				}
				return this.__CovarianceCollection;
			}
			set {
				this.__CovarianceCollection = value;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public int DocCount {
		get {
				return this.__DocCount;
			}
			set {
				this.__DocCount = value;
				this.__DocCountSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public int HitCount {
		get {
				return this.__HitCount;
			}
			set {
				this.__HitCount = value;
				this.__HitCountSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public int MatchCount {
		get {
				return this.__MatchCount;
			}
			set {
				this.__MatchCount = value;
				this.__MatchCountSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public double RestConfidence {
		get {
				return this.__RestConfidence;
			}
			set {
				this.__RestConfidence = value;
				this.__RestConfidenceSpecified = true;
			}
		}

		public Class() {
			__IdSpecified = true;
			__ConfidenceSpecified = true;
			__DocCountSpecified = true;
			__HitCountSpecified = true;
			__MatchCountSpecified = true;
			__RestConfidenceSpecified = true;
		}

		public void MakeSchemaCompliant() {
		}
	}
    
	/// <summary>
	/// The constructor sets Id to -1 through the property, so a new Classifier writes Id="-1" until
	/// Id is assigned. Hits, Rejects and Substitutions start flagged, and therefore written as
	/// zero.
	/// </summary>
	[System.Xml.Serialization.XmlTypeAttribute(TypeName="Classifier", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
	[System.SerializableAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
	public class Classifier {
    
		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Id", DataType="int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Id;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __IdSpecified;
    
		/// <summary>
		/// Name and Engine have no Specified flag; as strings they are left out of the XML only
		/// when null.
		/// </summary>
		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Name", DataType="string")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public string __Name;
    
		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Engine", DataType="string")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public string __Engine;
    
		/// <summary>
		/// Each entry becomes a repeated Class element directly under Classifier; the
		/// ClassCollection property below creates the collection on first read.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(Type=typeof(Class), ElementName="Class", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public ClassCollection __ClassCollection;
    
		/// <summary>
		/// Hits, Rejects and Substitutions are doubles written as qualified child elements whenever
		/// their Specified flag is set.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(ElementName="Hits", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="double", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public double __Hits;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __HitsSpecified;
    
		[System.Xml.Serialization.XmlElementAttribute(ElementName="Rejects", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="double", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public double __Rejects;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __RejectsSpecified;
    
		[System.Xml.Serialization.XmlElementAttribute(ElementName="Substitutions", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="double", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public double __Substitutions;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __SubstitutionsSpecified;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public int Id {
		get {
				return this.__Id;
			}
			set {
				this.__Id = value;
				this.__IdSpecified = true;
			}
		}
    
		/// <summary>
		/// Setting Name only stores the string; whether the attribute appears depends solely on
		/// whether the value is null.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public string Name {
		get {
				return this.__Name;
			}
			set {
				this.__Name = value;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public string Engine {
		get {
				return this.__Engine;
			}
			set {
				this.__Engine = value;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public ClassCollection ClassCollection {
		get {
				if ((this.__ClassCollection == null)) {
					this.__ClassCollection = new ClassCollection();
				}
				return this.__ClassCollection;
			}
			set {
				this.__ClassCollection = value;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public double Hits {
		get {
				return this.__Hits;
			}
			set {
				this.__Hits = value;
				this.__HitsSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public double Rejects {
		get {
				return this.__Rejects;
			}
			set {
				this.__Rejects = value;
				this.__RejectsSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public double Substitutions {
		get {
				return this.__Substitutions;
			}
			set {
				this.__Substitutions = value;
				this.__SubstitutionsSpecified = true;
			}
		}

		/// <summary>
		/// Using the Id property rather than the field here also raises __IdSpecified.
		/// </summary>
		public Classifier() {
			this.Id = -1;
			__HitsSpecified = true;
			__RejectsSpecified = true;
			__SubstitutionsSpecified = true;
		}

		public void MakeSchemaCompliant() {
		}
	}

	/// <summary>
	/// Covariance carries its number as the text of the element, with Id as an attribute. The
	/// constructor raises only __IdSpecified, so a new Covariance is written with Id and empty
	/// content until Value is assigned.
	/// </summary>
	[System.Xml.Serialization.XmlTypeAttribute(TypeName="Covariance", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
	[System.SerializableAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
	public class Covariance {
    
		[System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Id", DataType="int")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __Id;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __IdSpecified;
    
		/// <summary>
		/// XmlText makes this double the element's own text content, written only while
		/// __ValueSpecified is true.
		/// </summary>
		[System.Xml.Serialization.XmlTextAttribute(DataType="double")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public double __Value;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __ValueSpecified;
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public int Id {
		get {
				return this.__Id;
			}
			set {
				this.__Id = value;
				this.__IdSpecified = true;
			}
		}
    
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public double Value {
		get {
				return this.__Value;
			}
			// Setting Value is what makes the text appear; assigning the field directly leaves the
			// flag false.
			set {
				this.__Value = value;
				this.__ValueSpecified = true;
			}
		}
    
		/// <summary>
		/// __ValueSpecified stays false here on purpose of the schema default, so only Id is
		/// present on a fresh instance.
		/// </summary>
		public Covariance() {
			__IdSpecified = true;
		}

		public void MakeSchemaCompliant() {
		}
	}

	/// <summary>
	/// Root type of the document. The members below forward to ClassifierCollection, so the result
	/// can be used as a list of Classifier entries.
	/// </summary>
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlRootAttribute(ElementName="VotingResult", Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", IsNullable=false)]
	public class VotingResult  {
		/// <summary>
		/// Each entry becomes a repeated Classifier element directly under the root; a null field
		/// writes no Classifier elements.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(Type=typeof(Classifier), ElementName="Classifier", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public ClassifierCollection __ClassifierCollection;

		// Methoden für Zugriff als Kollektion ////////////////////////////////////////////////////
		[System.Runtime.InteropServices.DispId(-4)]
		public System.Collections.IEnumerator GetEnumerator() {
			// Goes through the ClassifierCollection property, so enumerating a fresh result
			// creates an empty collection instead of failing on null. DispId(-4) exposes this
			// method as the enumerator for COM clients.
			return this.ClassifierCollection.GetEnumerator();
		}

		/// <summary>
		/// Uses the property as well, so the first Add creates the collection.
		/// </summary>
		public Classifier Add(Classifier obj) {
			return this.ClassifierCollection.Add(obj);
		}
           
		[System.Xml.Serialization.XmlIgnore]
		public Classifier this[int index] {
			get {
				return this.ClassifierCollection[index];
			}
		}
    
		[System.Xml.Serialization.XmlIgnore]
		public int Count {
			get {
				return this.ClassifierCollection.Count;
			}
		}
    
		public void Clear() {
			this.ClassifierCollection.Clear();
		}
    
		/// <summary>
		/// Fetches the entry before removing it, so the caller gets back the Classifier that was
		/// taken out.
		/// </summary>
		public Classifier Remove(int index) {
			Classifier temp = this.ClassifierCollection[index];
			this.ClassifierCollection.Remove(temp);
			return temp;
		}
    
		/// <summary>
		/// Casts the collection to ArrayList, so this overload needs ClassifierCollection to be an
		/// ArrayList; unlike Remove(int) it returns nothing.
		/// </summary>
		public void Remove(object obj) {
			((System.Collections.ArrayList)this.ClassifierCollection).Remove(obj);
		}

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		public ClassifierCollection ClassifierCollection {
			get {
				if ((this.__ClassifierCollection == null)) {
					this.__ClassifierCollection = new ClassifierCollection();
				}
				return this.__ClassifierCollection;
			}
			set {
				this.__ClassifierCollection = value;
			}
		}

		/// <summary>
		/// Leaves the collection field null; an untouched VotingResult is serialized with no
		/// Classifier elements until any collection member is used.
		/// </summary>
		public VotingResult() { }

		public void MakeSchemaCompliant() {
		}
	}
}
