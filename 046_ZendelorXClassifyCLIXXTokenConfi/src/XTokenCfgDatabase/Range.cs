/*
 * Holds a page range and a region of interest for XML serialization in the XTokenCfgDatabase
 * namespace, written as the elements StartPage, PageCount and ROI. Each public property wraps a
 * double-underscore field that the serializer reads and writes. Setting StartPage or PageCount
 * also raises its Specified flag, and the serializer's name-plus-Specified convention uses that
 * flag to decide whether the element is written. ROI is created on first read, and
 * MakeSchemaCompliant relies on that so a ROI element exists before saving.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.ComponentModel;
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase
{
	[System.SerializableAttribute()]
	[System.Xml.Serialization.XmlTypeAttribute(TypeName = "Range", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
	public class Range
	{

		[System.Xml.Serialization.XmlElementAttribute(ElementName = "StartPage", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __StartPage;

		/// <summary>
		/// The serializer pairs this flag with __StartPage by name and writes StartPage only while
		/// it is true; reading a document that contains the element sets it.
		/// </summary>
		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __StartPageSpecified;

		[System.Xml.Serialization.XmlElementAttribute(ElementName = "PageCount", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "int", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public int __PageCount;

		[System.Xml.Serialization.XmlIgnoreAttribute()]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public bool __PageCountSpecified;

		/// <summary>
		/// A null __ROI is left out of the XML because IsNullable is false; the ROI getter and
		/// MakeSchemaCompliant replace null with a new Rectangle.
		/// </summary>
		[System.Xml.Serialization.XmlElementAttribute(Type = typeof(Rectangle), ElementName = "ROI", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgDatabase.xsd")]
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		public Rectangle __ROI;

		[System.Xml.Serialization.XmlIgnore]
		public int StartPage
		{
			get
			{
				return this.__StartPage;
			}

			set
			{
				this.__StartPage = value;
				this.__StartPageSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int PageCount
		{
			get
			{
				return this.__PageCount;
			}

			set
			{
				this.__PageCount = value;
				this.__PageCountSpecified = true;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public Rectangle ROI
		{
			get
			{
				if (this.__ROI==null)
					this.__ROI = new Rectangle();
				return this.__ROI;
			}

			set
			{
				this.__ROI = value;
			}
		}

		/// <summary>
		/// Both values are assigned through their properties rather than the fields, so both
		/// Specified flags are raised and a new Range writes StartPage 0 and PageCount -1 even if
		/// neither is changed.
		/// </summary>
		public Range()
		{
			this.StartPage = 0;
			this.PageCount = -1;

		}

		/// <summary>
		/// Reading ROI replaces a null field with a new Rectangle before delegating to it, so __ROI
		/// is non-null after this call.
		/// </summary>
		public void MakeSchemaCompliant()
		{

			this.ROI.MakeSchemaCompliant();



		}

	}
}
