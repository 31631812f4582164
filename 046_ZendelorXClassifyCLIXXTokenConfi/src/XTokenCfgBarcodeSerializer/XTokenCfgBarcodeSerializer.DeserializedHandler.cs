using System.Xml.Serialization;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcodeSerializer {
  /// <remarks/>
  public delegate void XTokenCfgBarcodeDeserializedHandler(Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode.XTokenCfgBarcode xTokenCfgBarcode);
}
