/*
 * Holds the XTokenGlbCfgRexp schema's namespace URI and one handler signature, which takes the
 * whole root object rather than any of its parts.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenGlbCfgRexp.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexpSerializer
{
    public delegate void XTokenGlbCfgRexpDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgRexp.XTokenGlbCfgRexp xTokenGlbCfgRexp);
 }
