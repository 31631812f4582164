/*
 * Holds one XmlSerializer for the XTokenCfgDatabase type. The constructor builds it, and
 * Deserialize and Serialize both reuse it for the wrapper's lifetime.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer {
    using System.IO;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    
    
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://www.vendor.example", IsNullable=false)]
    public class XTokenCfgDatabaseSerializer {
        
        private System.Xml.Serialization.XmlSerializer serializer;
        
        public XTokenCfgDatabaseSerializer() {
            this.serializer = new System.Xml.Serialization.XmlSerializer(typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase));
        }
        
        /// <summary>
        /// Returns the serializer held since construction, not a new instance.
        /// </summary>
        public virtual System.Xml.Serialization.XmlSerializer XMLSerializerInstance {
            get {
                return this.serializer;
            }
        }

        /// <summary>
        /// Returns an untyped object. XTokenConfigFactory passes it through its Database helper,
        /// which only converts the type.
        /// </summary>
        public object Deserialize(System.IO.TextReader reader) {
            return this.serializer.Deserialize(reader);
        }

        public void Serialize(System.IO.TextWriter writer, object o) {
            XmlSerializerNamespaces nsWithSchema = new XmlSerializerNamespaces();
            // The lone empty-prefix mapping keeps XmlSerializer from declaring its default xsi and
            // xsd prefixes on the root element.
            nsWithSchema.Add("", "" );
            
            this.serializer.Serialize(writer, o, nsWithSchema);
        }
    }
}
