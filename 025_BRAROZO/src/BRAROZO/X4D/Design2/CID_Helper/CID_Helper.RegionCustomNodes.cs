using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.Design2.OMR;
using BRAROZO.X4D.Design2.CID_Helper.Constants;
using System.Globalization;
using System.Windows;

namespace BRAROZO.X4D.Design2.CID_Helper
{
    /// <summary>
    /// The rest of CID_Helper: writing a group zone into its region's custom node "GroupZone" (the serializer's buffer,
    /// which GetGroupZoneFromRegionCustomNode reads back), and carrying a group zone's name and boxes into the
    /// region relations kept in the region's custom node "RegionRelations" (one child node per relation).
    /// </summary>
    public partial class CID_Helper
    {
        private static void UpdateGroupZoneInRegionCustomNode(IRegion region, GroupZone groupZone)
        {
            byte[] groupZoneBuffer = new BRAROZO.X4D.Serializer.Serializer().WriteToBinaryBuffer(groupZone);
            DGraph groupZoneCustomNode = new DGraph();
            groupZoneCustomNode.LoadFromBinaryBuffer(ref groupZoneBuffer);
            region[CID_Constants.RegionCustomNode_GroupZone] = groupZoneCustomNode;
        }

        private static void UpdateRegionRelations_SourceBBox(IRegion region, GroupZone groupZone)
        {
            UpdateRegionRelations(region, CID_Constants.RegionCustomNode_Relations_SourceBBox, RectText(groupZone.BoundingBox));
            UpdateRegionRelations(region, CID_Constants.RegionCustomNode_Relations_SourceBBoxDesigner, RectText(groupZone.BoundingBoxInReferenceImage));
        }

        private static void UpdateRegionRelations_SourceName(IRegion region, GroupZone groupZone)
        {
            UpdateRegionRelations(region, CID_Constants.RegionCustomNode_Relations_SourceName, groupZone.Name);
        }

        private static void UpdateRegionRelations(IRegion region, string property, string value)
        {
            DGraph relations = region["RegionRelations"];
            if (relations == null)
                return;
            foreach (DNode relation in relations.Root.Children)
                relation[property] = value;
            region["RegionRelations"] = relations;
        }

        private static string RectText(Int32Rect r)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", r.X, r.Y, r.Width, r.Height);
        }
    }
}
