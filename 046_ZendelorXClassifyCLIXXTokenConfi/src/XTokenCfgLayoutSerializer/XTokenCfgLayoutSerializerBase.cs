/*
 * Abstract XmlSerializer base that gives the layout serializer's own BaseReader and BaseWriter
 * whenever the framework asks for a reader or a writer.
 */
using System.Xml.Serialization;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayoutSerializer
{
    abstract class XTokenCfgLayoutSerializerBase: XmlSerializer
    {
        protected override XmlSerializationReader CreateReader()
        {
            return new XTokenCfgLayoutSerializer.BaseReader();
        }
        
        protected override XmlSerializationWriter CreateWriter()
        {
            return new XTokenCfgLayoutSerializer.BaseWriter();
        }
    }
}
