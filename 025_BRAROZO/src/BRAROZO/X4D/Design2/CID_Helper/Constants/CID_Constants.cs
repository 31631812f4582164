/*
 * Holds the string keys used to name custom nodes on regions and pages, and the relation fields
 * under RELATIONS, kept as constants so every caller spells them the same way.
 */
namespace BRAROZO.X4D.Design2.CID_Helper.Constants
    {
    /// <summary>
    /// These are const fields, so their values are copied into each compiled caller, and changing
    /// one needs a rebuild of every assembly that uses it.
    /// </summary>
    public class CID_Constants
        {
        public const string RegionCustomNode_GroupZone = "GroupZone";
        public const string RegionCustomNode_Relations = "RELATIONS";
        public const string RegionCustomNode_Relations_DestinationAnchor = "DestinationAnchor";
        public const string RegionCustomNode_Relations_DestinationName = "DestinationName";
        public const string RegionCustomNode_Relations_DestinationType = "DestinationType";
        public const string RegionCustomNode_Relations_RegionPositioning = "RegionPositioning";
        public const string RegionCustomNode_Relations_SourceAnchor = "SourceAnchor";
        public const string RegionCustomNode_Relations_SourceBBox = "SourceBBox";
        public const string RegionCustomNode_Relations_SourceBBoxDesigner = "SourceBBoxDesigner";
        public const string RegionCustomNode_Relations_SourceName = "SourceName";
        public const string RegionCustomNode_ScalingOffsetParameters = "ScalingOffsetParameters";

        public const string PageCustomNode_DesignPageParameterList = "DesignPageParameterList";
        }
    }
