/*
 * An abstract base for the serializers of the token configuration classes. Its only behaviour is
 * to override the two factory hooks, so XmlSerializer reads through a BaseReader and writes
 * through a BaseWriter; a derived class supplies the rest.
 */
using System.Xml.Serialization;
using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord;
using Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer {
    internal abstract class XTokenCfgDatabaseSerializerBase : System.Xml.Serialization.XmlSerializer {
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new BaseReader();
        }
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new BaseWriter();
        }
        protected XTokenCfgDatabaseSerializerBase() {
        }
    }
}
