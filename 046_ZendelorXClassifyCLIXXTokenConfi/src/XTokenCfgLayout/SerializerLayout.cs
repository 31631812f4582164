/*
 * Holds the layout schema's namespace URI and handler signatures for its objects. The PageBound
 * and StartPage handlers share their names with those in other Serializer namespaces but take
 * XTokenCfgLayout types, so a file importing several of these namespaces must qualify them.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenCfgLayout.xsd";
        }
}

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayoutSerializer
{
    public delegate void ModeDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.Mode mode);

    public delegate void PageBoundDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.PageBound pageBound);

    public delegate void StartPageDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.StartPage startPage);

    public delegate void XTokenCfgLayoutDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgLayout.XTokenCfgLayout xTokenCfgLayout);
}
