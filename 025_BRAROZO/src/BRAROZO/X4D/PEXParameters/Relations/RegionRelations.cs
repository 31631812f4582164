// The designer's region relations (BRAROZO.X4D.PEXParameters.Relations), declared nowhere in the repository:
// the members CID_Helper sets. A relation ties a source region (its name and boxes) to a destination.
using System;
using System.Windows;

namespace BRAROZO.X4D.PEXParameters.Relations
{
    public interface IRegionRelation
    {
        string SourceName { get; set; }
        Int32Rect SourceBBox { get; set; }
        Int32Rect SourceBBoxDesigner { get; set; }
        string DestinationName { get; set; }
        IRegionRelation.Destination DestinationType { get; set; }

        public enum Destination { }
    }

    /// <summary>What every relation holds: its source region with its boxes, and its destination.</summary>
    public abstract class RegionRelation : IRegionRelation
    {
        public string SourceName { get; set; }
        public Int32Rect SourceBBox { get; set; }
        public Int32Rect SourceBBoxDesigner { get; set; }
        public string DestinationName { get; set; }
        public IRegionRelation.Destination DestinationType { get; set; }
    }

    public class OffsetToRegion : RegionRelation
    {
        public enum Anchor { }
        public enum Positioning { }

        public Anchor SourceAnchor { get; set; }
        public Anchor DestinationAnchor { get; set; }
        public Positioning RegionPositioning { get; set; }
    }

    public class TextLineSearch : RegionRelation
    {
        public Int32Rect MinimumSize { get; set; }
        public Int32Rect MaximumSize { get; set; }
        public bool Resegmentation { get; set; }
        public Tuple<int, int> WordCount { get; set; }
    }
}
