/*
 * Holds the XTokenGlbCfgLayout schema's namespace URI and a single handler signature, which takes
 * the whole root object rather than any of its parts.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenGlbCfgLayout.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayoutSerializer
{
    public delegate void XTokenGlbCfgLayoutDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgLayout.XTokenGlbCfgLayout xTokenGlbCfgLayout);
}
