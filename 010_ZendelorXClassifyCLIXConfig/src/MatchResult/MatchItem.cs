namespace Zendelor.XClassify.CLIX.Config.MatchResult {
	using System;
	using System.Xml.Serialization;
	using System.ComponentModel;

	/// <summary>
	/// Specifies classification information
	/// </summary>
	/// <example>
	///   <MatchItem>
	///     <EngineId>0</EngineId>
	///     <ClassId>0</ClassId>
	///     <Conf>0.76410852527522886</Conf>
	///     <DocId>0</DocId>
	///     <CustomRuleId>0</CustomRuleId>
	///     <WordSetId>0</WordSetId>
	///   </MatchItem>
	/// </example>
	[Serializable()]
	[System.Xml.Serialization.XmlType(TypeName="MatchItem", Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class MatchItem {

		/// <summary>Matches are always from a document.  This value decides wether the match is from the Learn- or Classify-Document</summary>
		[XmlElement(ElementName="EngineId", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __EngineId;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __EngineIdSpecified;

		/// <summary>The classId this data is from is specified in this value.</summary>
		[XmlElement(ElementName="ClassId", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __ClassId;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ClassIdSpecified;

		/// <summary>To make the classification more error tolerant, a relative comparison value is used.</summary>
		[XmlElement(ElementName="Conf", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="double", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public double __Conf;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ConfSpecified;

		/// <summary>An additional source docId can be set here. The Learned documents are numbered from 0 to (learnDocumentCount - 1), the Match-Document-Id starts thereafter. So classifying the first Document in addition to the learnDocument results in DocId = 0+1 = 1 (0 being the Id of the first learnDocument). If this parameter is given, the the DocId of the match is used. If there are several Matches for this specific document, the Best should match.</summary>
		[XmlElement(ElementName="DocId", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __DocId;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __DocIdSpecified;

		/// <summary>When the the CustomRule algorithm is used for classification, this value specifies where the match is from.</summary>
		[XmlElement(ElementName="CustomRuleId", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __CustomRuleId;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __CustomRuleIdSpecified;

		/// <summary>When a regular Expression is used in the Search-Method, this software engine uses single Regular Expressions to classify a page.  But more than one search can be defined with the Searches property.  Which search data is classified, is specified with the ClassSearchId property.  With this Id, users can match which searched part was found. </summary>
		[XmlElement(ElementName="WordSetId", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __WordSetId;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __WordSetIdSpecified;

		/// <summary>Matches are always from a document.  This value decides wether the match is from the Learn- or Classify-Document</summary>
		[XmlIgnore]
		public int EngineId {
			get {
				return this.__EngineId;
			}
			// Setting a property also sets its Specified flag so the value is written; assigning
			// the public field directly does not.
			set {
				this.__EngineId = value;
				this.__EngineIdSpecified = true;
			}
		}

		/// <summary>The classId this data is from is specified in this value.</summary>
		[XmlIgnore]
		public int ClassId {
			get {
				return this.__ClassId;
			}
			set {
				this.__ClassId = value;
				this.__ClassIdSpecified = true;
			}
		}

		/// <summary>To make the classification more error tolerant, a relative comparison value is used.</summary>
		[XmlIgnore]
		public double Conf {
			get {
				return this.__Conf;
			}
			set {
				this.__Conf = value;
				this.__ConfSpecified = true;
			}
		}

		/// <summary>An additional source docId can be set here. The Learned documents are numbered from 0 to (learnDocumentCount - 1), the Match-Document-Id starts thereafter. So classifying the first Document in addition to the learnDocument results in DocId = 0+1 = 1 (0 being the Id of the first learnDocument). If this parameter is given, the the DocId of the match is used. If there are several Matches for this specific document, the Best should match.</summary>
		[XmlIgnore]
		public int DocId {
			get {
				return this.__DocId;
			}
			set {
				this.__DocId = value;
				this.__DocIdSpecified = true;
			}
		}

		/// <summary>When the the CustomRule algorithm is used for classification, this value specifies where the match is from.</summary>
		[XmlIgnore]
		public int CustomRuleId {
			get {
				return this.__CustomRuleId;
			}
			set {
				this.__CustomRuleId = value;
				this.__CustomRuleIdSpecified = true;
			}
		}

		/// <summary>When a regular Expression is used in the Search-Method, this software engine uses single Regular Expressions to classify a page.  But more than one search can be defined with the Searches property.  Which search data is classified, is specified with the ClassSearchId property.  With this Id, users can match which searched part was found. </summary>
		[XmlIgnore]
		public int WordSetId {
			get {
				return this.__WordSetId;
			}
			set {
				this.__WordSetId = value;
				this.__WordSetIdSpecified = true;
			}
		}

		/// <remarks/>
		public MatchItem() {
			// Every id starts at -1 and is marked specified, so a fresh item writes -1 instead of
			// leaving the element out.
			this.EngineId = -1;
			// ClassId and Conf stay at 0 yet are marked specified, so both are written as 0 unless
			// set.
			this.__ClassIdSpecified = true;
			this.__ConfSpecified = true;
			this.DocId = -1;
			this.CustomRuleId = -1;
			this.WordSetId = -1;
		}

		public void MakeSchemaCompliant() {}
	}
}
