/*
 * Makes every page geometry serializer create a new BaseReader or BaseWriter from
 * XTokenCfgPageGeomSerializer for each read or write, with no reader or writer reused.
 */
using System.Xml.Serialization;


namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeomSerializer {
    internal abstract class XTokenCfgPageGeomSerializerBase : System.Xml.Serialization.XmlSerializer {

        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new XTokenCfgPageGeomSerializer.BaseReader();
        }
        
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new XTokenCfgPageGeomSerializer.BaseWriter();
        }
    }
}
