/*
 * Holds the XTokenGlbCfgWord schema's namespace URI and one handler signature, which takes the
 * whole root object rather than any of its parts.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenGlbCfgWord.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWordSerializer
{
    public delegate void XTokenGlbCfgWordDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgWord.XTokenGlbCfgWord xTokenGlbCfgWord);
}
