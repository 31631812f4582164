/*
 * Base XmlSerializer that overrides the reader and writer factories to return BaseReader and
 * BaseWriter; being abstract with a protected constructor, it is used only through derived
 * serializers.
 */
namespace Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer {
    
    
    internal abstract class TokenMatchInfoSerializerBase : System.Xml.Serialization.XmlSerializer {
        
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new TokenMatchInfoSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new TokenMatchInfoSerializer.BaseWriter();
        }
        
        protected TokenMatchInfoSerializerBase() {
        }
    }
    
}
