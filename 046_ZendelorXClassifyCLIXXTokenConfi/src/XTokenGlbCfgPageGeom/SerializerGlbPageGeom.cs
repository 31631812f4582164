/*
 * Holds the XTokenGlbCfgPageGeom schema's namespace URI and one handler signature, which takes the
 * whole root object rather than any of its parts.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenGlbCfgPageGeom.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeomSerializer
{
    public delegate void XTokenGlbCfgPageGeomDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenGlbCfgPageGeom.XTokenGlbCfgPageGeom xTokenGlbCfgPageGeom);
}
