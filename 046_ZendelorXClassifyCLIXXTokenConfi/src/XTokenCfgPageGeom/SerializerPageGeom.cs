/*
 * Holds the page geometry schema's namespace URI and handler signatures for its objects. Each
 * schema namespace has its own Declarations struct, so which SchemaVersion is meant depends on the
 * namespace in scope.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom
{
        /*
         * Global type and element declarations
         */
    public struct Declarations
    {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenCfgPageGeom.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeomSerializer
{
    public delegate void PageBoundDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.PageBound pageBound);

    public delegate void StartPageDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.StartPage startPage);

    public delegate void XTokenCfgPageGeomDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgPageGeom.XTokenCfgPageGeom xTokenCfgPageGeom);
}
