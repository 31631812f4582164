namespace BRAROZO.X4D.LineDetection
{
    /// <summary>Settings of the line and anchor-point search. Lengths are in pixels at the reference resolution.</summary>
    public class LineDetectionParameters
    {
        public bool SearchHorizontalLines { get; set; } = true;
        public bool SearchVerticalLines { get; set; } = true;
        public int MaxLineThickness { get; set; } = 10;
        public int MinLineLength { get; set; } = 40;
        public int LineOffset { get; set; } = 5;
        public int AnchorLineLength { get; set; } = 40;
        public int MinAnchorDistanceToImageBoundary { get; set; } = 10;
        public int RefHorizontalResolution { get; set; } = 300;
        public int RefVerticalResolution { get; set; } = 300;
    }
}
