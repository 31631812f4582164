/*
 * Holds an XmlSerializer for the XTokenCfgWord type, created in the constructor and shared by
 * Deserialize and Serialize. The factory builds one per call.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWordSerializer {
    using System.IO;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    
    
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(IsNullable=false)]
    public class XTokenCfgWordSerializer {
        
        private System.Xml.Serialization.XmlSerializer serializer;

        public XTokenCfgWordSerializer() {
            this.serializer = new System.Xml.Serialization.XmlSerializer(typeof(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord));
        }
        
        public virtual System.Xml.Serialization.XmlSerializer XMLSerializerInstance {
            get {
                return this.serializer;
            }
        }

        /// <summary>
        /// Parse errors come back from XmlSerializer as InvalidOperationException. A successful
        /// result is untyped, and the factory then forces four Word specified flags on it.
        /// </summary>
        public object Deserialize(System.IO.TextReader reader) {
            return this.serializer.Deserialize(reader);
        }

        public void Serialize(System.IO.TextWriter writer, object o) {
            // An explicit namespaces set holding only the empty prefix prevents the default xsi
            // and xsd declarations in the output.
            XmlSerializerNamespaces nsWithSchema = new XmlSerializerNamespaces();
            nsWithSchema.Add("", "" );
            
            this.serializer.Serialize(writer, o, nsWithSchema);
        }
    }
}
