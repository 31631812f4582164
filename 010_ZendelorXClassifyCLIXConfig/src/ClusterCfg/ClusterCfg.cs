/*
 * Holds four cluster settings as an XML-serializable object: a class-usage flag, a minimum cluster
 * size, a maximum cluster count and a page limit. Each setting is stored in a public
 * double-underscore field that XmlSerializer writes as an element. Each field is paired with a
 * Specified flag which, by the XmlSerializer naming convention, decides whether that element is
 * written. The public properties are excluded from serialization and only wrap those fields. Every
 * property setter raises the matching flag, so any value assigned through a property, including by
 * each constructor, is marked for output.
 */
namespace Zendelor.XClassify.CLIX.Config.ClusterCfg
{
	using System;
	using System.Xml.Serialization;
	using System.Xml.Schema;
	using System.ComponentModel;
	
	
	/// <summary>
	///This class is a strongly-typed class, created from the schema ClusterCfg.xsd.
	///</summary>
	[XmlRoot(ElementName="ClusterCfg", Namespace="http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd", IsNullable=false)]
    [System.Serializable()]
	public class ClusterCfg
	{
		/// <summary>
		/// Serialized storage behind ClassUsage. Writing this field directly leaves its Specified
		/// flag unchanged, so assign through the property.
		/// </summary>
		[XmlElement(ElementName="ClassUsage", IsNullable=false, Form=XmlSchemaForm.Qualified, DataType="boolean", Namespace="http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ClassUsage;

		/// <summary>
		/// Not serialized itself: XmlSerializer reads it to decide whether the ClassUsage element
		/// is written.
		/// </summary>
		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ClassUsageSpecified;

		[XmlElement(ElementName="ClusterMinSize", IsNullable=false, Form=XmlSchemaForm.Qualified, DataType="unsignedInt", Namespace="http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public uint __ClusterMinSize;

		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __ClusterMinSizeSpecified;

		[XmlElement(ElementName="MaxClusterCount", IsNullable=false, Form=XmlSchemaForm.Qualified, DataType="unsignedInt", Namespace="http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public uint __MaxClusterCount;

		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __MaxClusterCountSpecified;

		[XmlElement(ElementName="MaxPages", IsNullable=false, Form=XmlSchemaForm.Qualified, DataType="unsignedInt", Namespace="http://schema.zendelor.de/XClassify/CLIX/ClusterCfg.xsd")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public uint __MaxPages;

		[XmlIgnore()]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool __MaxPagesSpecified;        
        
        /// <summary>
        /// A custom instance constructor.
        /// </summary>
        public ClusterCfg(bool classUsage, uint clusterMinSize, uint maxClusterCount, uint maxPages)
        {
			// Assigning through the properties rather than the fields marks all four values as
			// specified.
			this.ClassUsage = classUsage;
			this.ClusterMinSize = clusterMinSize;
			this.MaxClusterCount = maxClusterCount;
			this.MaxPages = maxPages;
        }

        /// <summary>
        /// A copy instance constructor.
        /// </summary>
        public ClusterCfg(ClusterCfg clusterCfg)
        {
			// Only the values are copied, not the source's Specified flags, so every flag on the
			// copy ends up true. A null argument throws NullReferenceException here.
			this.ClassUsage = clusterCfg.ClassUsage;
			this.ClusterMinSize = clusterCfg.ClusterMinSize;
			this.MaxClusterCount = clusterCfg.MaxClusterCount;
			this.MaxPages = clusterCfg.MaxPages;
        }

		[XmlIgnore()]
		public bool ClassUsage
		{
			get
			{
				return this.__ClassUsage;
			}
			set
			{
				this.__ClassUsage = value;
				this.__ClassUsageSpecified = true;
			}
		}

		[XmlIgnore()]
		public uint ClusterMinSize
		{
			get
			{
				return this.__ClusterMinSize;
			}
			set
			{
				this.__ClusterMinSize = value;
				this.__ClusterMinSizeSpecified = true;
			}
		}

		[XmlIgnore()]
		public uint MaxClusterCount
		{
			get
			{
				return this.__MaxClusterCount;
			}
			set
			{
				this.__MaxClusterCount = value;
				this.__MaxClusterCountSpecified = true;
			}
		}

		[XmlIgnore()]
		public uint MaxPages
		{
			get
			{
				return this.__MaxPages;
			}
			set
			{
				this.__MaxPages = value;
				this.__MaxPagesSpecified = true;
			}
		}

        
        /// <summary>
        /// A default instance constructor.
        /// </summary>
        public ClusterCfg()
        {
			// These defaults are false, 2, 5000 and 4. Setting them through the properties leaves
			// all four flags true on a fresh instance.
			this.ClassUsage = false;
			this.ClusterMinSize = Convert.ToUInt32(2);
			this.MaxClusterCount = Convert.ToUInt32(5000);
			this.MaxPages = Convert.ToUInt32(4);
        }

        /// <summary>
        /// This function modifies the current instance to be schema compliant
        /// </summary>
		public void MakeSchemaCompliant()
        {            
        }
    }
}
