namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcodeSerializer {
    
    /// <summary>
    /// An XML serializer base. Customize it if you always want serializer to do a certain action, e.g.
    /// make it to log the deserialize/serialize event
    /// </summary>
    internal abstract class XTokenCfgBarcodeSerializerBase : System.Xml.Serialization.XmlSerializer {
        
        /// <summary>
        /// Every serializer derived from this base reads through BaseReader, so a change here
        /// affects all of them.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            return new XTokenCfgBarcodeSerializer.BaseReader();
        }
        
        /// <summary>
        /// All derived serializers write through BaseWriter.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            return new XTokenCfgBarcodeSerializer.BaseWriter();
        }
    }
}
