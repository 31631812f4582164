/*
 * Abstract XmlSerializer base for the layout config whose CreateReader and CreateWriter overrides
 * give every serialize or deserialize call a new BaseReader or BaseWriter.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayoutSerializer
{
    using System.Xml.Serialization;

    internal abstract class XTokenGlbCfgLayoutSerializerBase : System.Xml.Serialization.XmlSerializer
    {
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader()
        {
            return new XTokenGlbCfgLayoutSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter()
        {
            return new XTokenGlbCfgLayoutSerializer.BaseWriter();
        }
    }
}
