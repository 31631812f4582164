/*
 * Holds the XTokenCfgWord schema's namespace URI and handler signatures for its objects and for
 * the root XTokenCfgWord.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenCfgWord.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWordSerializer
{
    /// <summary>
    /// Takes XTokenCfgWord.MaxLocDist, not the XTokenCfgRexp type of the same name, so the two
    /// handlers cannot stand in for each other.
    /// </summary>
    public delegate void MaxLocDistDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxLocDist maxLocDist);

    /// <summary>
    /// The mapped variants are their own types, distinct from MaxLocDist and MaxPercent, each with
    /// its own handler.
    /// </summary>
    public delegate void MaxMappedLocDistDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedLocDist maxMappedLocDist);

    public delegate void MaxMappedPercentDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxMappedPercent maxMappedPercent);

    public delegate void MaxPercentDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.MaxPercent maxPercent);

    public delegate void XTokenCfgWordDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord.XTokenCfgWord xTokenCfgWord);
}
