using System.Xml.Serialization;

using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcode;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgBarcodeSerializer {
  /// <remarks/>
  public delegate void ColumnDeserializedHandler(Column column);
}
