namespace Zendelor.XClassify.CLIX.Config.MatchResult {
	using System;
	using System.Xml.Serialization;
	using System.ComponentModel;

	/// <summary>
	/// Defines the comparison data for the given classification.
	/// </summary>
	/// <example>
	///   <Classifier Id="0">
	///     <MatchItemCollection>
	///       <MatchItem>
	///         <EngineId>0</EngineId>
	///         <ClassId>0</ClassId>
	///         <Conf>0.76410852527522886</Conf>
	///         <DocId>0</DocId>
	///         <CustomRuleId>0</CustomRuleId>
	///         <WordSetId>0</WordSetId>
	///       </MatchItem>
	///       <MatchItem>
	///         <EngineId>0</EngineId>
	///         <ClassId>1</ClassId>
	///         <Conf>0.21752218956485874</Conf>
	///         <DocId>0</DocId>
	///         <CustomRuleId>0</CustomRuleId>
	///         <WordSetId>0</WordSetId>
	///       </MatchItem>
	///       <MatchItem>
	///         <EngineId>0</EngineId>
	///         <ClassId>2</ClassId>
	///         <Conf>0.10937775487089403</Conf>
	///         <DocId>0</DocId>
	///         <CustomRuleId>0</CustomRuleId>
	///         <WordSetId>0</WordSetId>
	///       </MatchItem>
	///     </MatchItemCollection>
	///     <Matches>1</Matches>
	///     <ResultClassId>0</ResultClassId>
	///   </Classifier>
	/// </example>
	[Serializable()]
	[System.Xml.Serialization.XmlType(TypeName="Classifier", Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class Classifier {

		/// <summary>Classifier Id</summary>
		[XmlAttribute(AttributeName="Id", DataType="int")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __Id;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __IdSpecified;

		/// <summary>Classifier name. May be null</summary>
		[XmlAttribute(AttributeName="Name", DataType="string")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public string __Name;

		/// <summary>A collection of all matches. For each class there are as many MathItems as there are documents</summary>
		[XmlElement(Type=typeof(MatchItem), ElementName="MatchItem", Form=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public MatchItemCollection __MatchItemCollection;

		/// <summary>The number of MatchItems in the MatchItemCollection.</summary>
		[XmlElement(ElementName="Matches", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __Matches;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __MatchesSpecified;

		/// <summary>The class this classifire reports as the best choice.  If there are inconsistent results, this Id is -1.</summary>
		[XmlElement(ElementName="ResultClassId", Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="int", IsNullable=false, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __ResultClassId;

		///<remarks/>
		[XmlIgnore]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ResultClassIdSpecified;

		/// <summary>Classifier Id</summary>
		[XmlIgnore]
		public int Id {
			get {
				return this.__Id;
			}
			set {
				this.__Id = value;
				this.__IdSpecified = true;
			}
		}

		/// <summary>Classifier name. May be null</summary>
		[XmlIgnore]
		public string Name {
			get {
				return this.__Name;
			}
			// Name has no Specified flag; a null name leaves the attribute out.
			set {
				this.__Name = value;
			}
		}

		/// <summary>A collection of all matches. For each class there are as many MathItems as there are documents</summary>
		[XmlIgnore]
		public MatchItemCollection MatchItemCollection {
			get {
				// Created on first read, so the getter never returns null; the field itself stays
				// null until then.
				if (this.__MatchItemCollection == null) {
					this.__MatchItemCollection = new MatchItemCollection();
				}
				return this.__MatchItemCollection;
			}
			set {
				this.__MatchItemCollection = value;
			}
		}

		/// <summary>The number of MatchItems in the MatchItemCollection.</summary>
		[XmlIgnore]
		public int Matches {
			get {
				return this.__Matches;
			}
			// Matches is stored separately and not computed; keeping it equal to the collection
			// count is left to the caller.
			set {
				this.__Matches = value;
				this.__MatchesSpecified = true;
			}
		}

		/// <summary>The class this classifire reports as the best choice.  If there are inconsistent results, this Id is -1.</summary>
		[XmlIgnore]
		public int ResultClassId {
			get {
				return this.__ResultClassId;
			}
			set {
				this.__ResultClassId = value;
				this.__ResultClassIdSpecified = true;
			}
		}

		/// <remarks/>
		public Classifier() {
			// Id and ResultClassId start at -1 and are written as such; Matches starts at 0 and is
			// marked specified.
			this.Id = -1;
			this.__MatchesSpecified = true;
			this.ResultClassId = -1;
		}

		public void MakeSchemaCompliant() {}
	}
}
