/*
 * Pairs the database schema's namespace URI with handler signatures for objects of that schema.
 * Declarations carries only a constant, so code reads Declarations.SchemaVersion without creating
 * an instance. The delegates sit in a separate Serializer namespace, and each takes one object and
 * returns nothing.
 */
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase
{
        /*
         * Global type and element declarations
         */
        public struct Declarations
        {
                // aktuell verwendetes Schema
            public const string SchemaVersion = "http://schema.zendelor.example/XClassify/CLIX/XTokenCfgDatabase.xsd";
        }
    }

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabaseSerializer
{
    /// <summary>
    /// Returns nothing, so a handler can inspect or change the Column it is given but cannot hand
    /// back a different object.
    /// </summary>
    public delegate void ColumnDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Column column);

    public delegate void GeometryDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Geometry geometry);

    public delegate void MapColumnDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.MapColumn mapColumn);

    public delegate void RangeDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Range range);

    public delegate void RectangleDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Rectangle rectangle);

    /// <summary>
    /// Quality is an enum, so the handler gets a copy of the value and assigning to the parameter
    /// has no effect outside it.
    /// </summary>
    public delegate void QualityDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.Quality quality);

    public delegate void XTokenCfgDatabaseDeserializedHandler (Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase.XTokenCfgDatabase xTokenCfgDatabase);
}
