/*
 * Holds the XTokenCfgRexp schema's namespace URI and handler signatures, each taking one object of
 * that schema and returning nothing. There is one handler per element type plus one for the root
 * XTokenCfgRexp object.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenCfgRexp.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexpSerializer
{
    public delegate void IgnoreBlanksDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreBlanks ignoreBlanks);

    public delegate void IgnoreCaseDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreCase ignoreCase);

    public delegate void IgnoreCharsDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.IgnoreChars ignoreChars);

    /// <summary>
    /// MaxDist and MaxLocDist are separate types with separate handlers, so a method written for
    /// one cannot be registered as the other.
    /// </summary>
    public delegate void MaxDistDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxDist maxDist);

    public delegate void MaxLocDistDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxLocDist maxLocDist);

    public delegate void MaxMatchesDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxMatches maxMatches);

    public delegate void MaxPercentDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.MaxPercent maxPercent);

    /// <summary>
    /// Same name as in the Layout and PageGeom serializer namespaces, but the parameter type comes
    /// from XTokenCfgRexp; delegate types with matching shapes still cannot be converted into each
    /// other.
    /// </summary>
    public delegate void PageBoundDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.PageBound pageBound);

    public delegate void StartPageDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.StartPage startPage);

    public delegate void XTokenCfgRexpDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgRexp.XTokenCfgRexp xTokenCfgRexp);
}
