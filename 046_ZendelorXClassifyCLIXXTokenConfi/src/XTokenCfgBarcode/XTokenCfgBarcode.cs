/*
 * Holds a barcode token configuration that XmlSerializer maps to and from the XTokenCfgBarcode
 * root element: the TypeRexp, ValueRexp and Table strings, a Column, a MapColumn and a list of
 * Geometry items. The public double-underscore fields carry the XML mapping, while the XmlIgnore
 * properties wrap them for code. The object-valued properties create their child on first read, so
 * callers never get null. ToString builds a short text summary from the strings and the column
 * name. MakeSchemaCompliant walks the children and makes sure each child object, and at least one
 * Geometry, exists before the object is written.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;


namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode
{
    [Serializable()]
    [XmlRoot(ElementName = "XTokenCfgBarcode", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd", IsNullable = false)]
    public class XTokenCfgBarcode : Config.XToken.IXTokenConfigurationBase 
    {
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "TypeRexp", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "string", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
        public string __TypeRexp;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "ValueRexp", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "string", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
        public string __ValueRexp;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(ElementName = "Table", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, DataType = "string", Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
        public string __Table;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type = typeof(Column), ElementName="Column", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
        public Column __Column;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type = typeof(MapColumn), ElementName = "MapColumn", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
        public MapColumn __MapColumn;

        /// <summary>
        /// With XmlElement on a collection member, the serializer writes each item as its own
        /// Geometry element directly under the root, with no wrapping element.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        [XmlElement(Type = typeof(Geometry), ElementName = "Geometry", IsNullable = false, Form = System.Xml.Schema.XmlSchemaForm.Qualified, Namespace = "http://schema.zendelor.de/XClassify/CLIX/XTokenCfgBarcode.xsd")]
        public GeometryCollection __GeometryCollection;

        public override string ToString() 
        {
            // An empty or null TypeRexp reads as "ALL". For example, all strings empty gives just
            // "ALL", and TypeRexp "A" with Table "T" and no Column gives "TypeRexp=A [Table=T]".
            string result = (string.IsNullOrEmpty(this.__TypeRexp)) ? "ALL" : "TypeRexp=" + this.__TypeRexp;
            if (!string.IsNullOrEmpty(this.__ValueRexp)) result = result + " ValueRexp=" + this.__ValueRexp;
            if (!string.IsNullOrEmpty(this.__Table)) 
            {
                result = result + " [Table=" + this.__Table;
                if (this.__Column != null && !string.IsNullOrEmpty(this.__Column.__Name))
                {
                    if (!string.IsNullOrEmpty(this.__Column.__Name)) result = result + ":" + this.__Column.__Name;
                }
                else result = result + "]";
            }
            return result;
        }

        [XmlIgnore()]
        public string TypeRexp 
        {
            get { return this.__TypeRexp; }
            set { this.__TypeRexp = value;}
        }
        [XmlIgnore()]
        public string ValueRexp 
        {
            get { return this.__ValueRexp; }
            set { this.__ValueRexp = value;}
        }
        [XmlIgnore()]
        public string Table 
        {
            get { return this.__Table; }
            set { this.__Table = value;}
        }
		[XmlIgnore()]
		public Column Column 
		{
			// Reading this property creates an empty Column when none is set, so merely reading it
			// makes a Column element appear in the next serialization; a null passed to the setter
			// is replaced again on the next read.
			get 
			{
				if (this.__Column == null) {
					this.__Column = new Column();
				}
				return this.__Column;
			}
			set {
				this.__Column = value;
			}
		}
		[XmlIgnore()]
		public MapColumn MapColumn 
		{
			get 
			{
				if (this.__MapColumn == null) {
					this.__MapColumn = new MapColumn();
				}
				return this.__MapColumn;
			}
			set {
				this.__MapColumn = value;
			}
		}
        [XmlIgnore()]
        public GeometryCollection GeometryCollection
        {
            get
            {
                if (this.__GeometryCollection == null)
                {
                    this.__GeometryCollection = new GeometryCollection();
                }
                return this.__GeometryCollection;
            }
            set
            {
                this.__GeometryCollection = value;
            }
        }

        /// <summary>
        /// Starting the three strings as empty rather than null means a new instance writes empty
        /// TypeRexp, ValueRexp and Table elements instead of omitting them, and ToString treats
        /// them as unset.
        /// </summary>
        public XTokenCfgBarcode()
        {
            this.TypeRexp = string.Empty;
            this.ValueRexp = string.Empty;
            this.Table = string.Empty;
        }

        /// <summary>
        /// Goes through the properties, not the fields, so a missing Column or MapColumn is created
        /// before its own MakeSchemaCompliant runs.
        /// </summary>
        public void MakeSchemaCompliant() {
            this.Column.MakeSchemaCompliant();
            this.MapColumn.MakeSchemaCompliant();

            // An empty collection gets one new Geometry, which is then made compliant; otherwise
            // each existing Geometry is made compliant and none is added.
            if (this.GeometryCollection.Count == 0)
            {
                Geometry g = this.GeometryCollection.Add();
                g.MakeSchemaCompliant();
            }
            else
            {
                foreach (Geometry g in this.GeometryCollection)
                {
                    g.MakeSchemaCompliant();
                }
            }
        }
    }
}
