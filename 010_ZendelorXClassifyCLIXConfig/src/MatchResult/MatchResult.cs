/*
 * Represents a match result as an XML-serializable object: a list of classifiers, a list of match
 * items and the id of the resulting class. Both lists are written as repeated Classifier and
 * MatchItem elements directly under the root, with no wrapping list element. The properties create
 * each list on first read, so callers never receive a null list. The class id uses a paired
 * Specified flag that its setter raises, and the constructor sets it to -1.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchResult
{
	using System;
	using System.Xml.Serialization;
	using System.Xml.Schema;
	using System.ComponentModel;
	
	
	/// <summary>
	///This class is a strongly-typed class, created from the schema MatchResult.xsd.
	///</summary>
	[XmlRoot(ElementName="MatchResult", Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd", IsNullable=false)]
    [System.Serializable()]
	public class MatchResult
	{
		[XmlElement(Type=typeof(Classifier), ElementName="Classifier", IsNullable=false, Form=XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public ClassifierCollection __ClassifierCollection;

		[XmlElement(Type=typeof(MatchItem), ElementName="MatchItem", IsNullable=false, Form=XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public MatchItemCollection __MatchItemCollection;

		[XmlElement(ElementName="ResultClassId", IsNullable=false, Form=XmlSchemaForm.Qualified, DataType="int", Namespace="http://schema.zendelor.de/XClassify/CLIX/MatchResult.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public int __ResultClassId;

		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ResultClassIdSpecified;

		[XmlIgnore()]
		public ClassifierCollection ClassifierCollection
		{
			get
			{
				// A null field, whether never set or cleared through the setter, is replaced here
				// with a new empty collection, so even a plain read creates it.
				if (__ClassifierCollection == null)
					__ClassifierCollection = new ClassifierCollection();
				return this.__ClassifierCollection;
			}
			set
			{
				this.__ClassifierCollection = value;
			}
		}

		[XmlIgnore()]
		public MatchItemCollection MatchItemCollection
		{
			get
			{
				if (__MatchItemCollection == null)
					__MatchItemCollection = new MatchItemCollection();
				return this.__MatchItemCollection;
			}
			set
			{
				this.__MatchItemCollection = value;
			}
		}

		[XmlIgnore()]
		public int ResultClassId
		{
			get
			{
				return this.__ResultClassId;
			}
			set
			{
				this.__ResultClassId = value;
				this.__ResultClassIdSpecified = true;
			}
		}
        

        /// <summary>
        /// A default instance constructor.
        /// </summary>
        public MatchResult()
        {
			// -1 is the starting id. Going through the property marks it specified, so it is
			// written even if it is never changed.
			this.ResultClassId = -1;
        }

        /// <summary>
        /// This function modifies the current instance to be schema compliant
        /// </summary>
		public void MakeSchemaCompliant()
        {            
        }
    }
}
