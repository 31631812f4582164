/*
 * Checks that LineDetection.LineSearch reports a black bar drawn into an ImageBin as a horizontal
 * line of roughly the bar's extent, including a bar on the image's last rows. It also checks that
 * AnchorPointDetection finds the corner of an L drawn into a raw 8-bit buffer, and that the
 * AnchorPointList it returns survives a WriteValues/ReadValues trip through a Node.
 */
using System.Collections.Generic;
using System.Windows;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.LineDetection;
using BRAROZO.X4D.Serializer;
using Xunit;

public class LineDetectionTests
{
    [Fact]
    public void LineSearch_finds_a_drawn_horizontal_line()
    {
        using (var bin = new ImageBin())
        {
            bin.Create(300, 200);
            bin.OverwriteImageResolution(300, 300);
            // The bar covers x 50 to 199 and rows 100 to 102; the range 120 to 160 around its
            // width of 150 lets the detector trim or extend the ends a little.
            bin.FillRectBlack(new Int32Rect(50, 100, 150, 3));
            List<LineDetection.Line> lines = new LineDetection().LineSearch(bin, new LineDetectionParameters { SearchVerticalLines = false });
            Assert.NotEmpty(lines);
            Assert.InRange(lines[0].right - lines[0].left, 120, 160);
            Assert.InRange(lines[0].top, 95, 105);
        }
    }

    [Fact]
    public void LineSearch_ends_a_line_on_the_last_rows_where_it_is_drawn()
    {
        using (var bin = new ImageBin())
        {
            bin.Create(300, 200);
            bin.OverwriteImageResolution(300, 300);
            // Rows 197 to 199 are the last three of the 200, and right must be exactly 50 + 155 =
            // 205, so the line is not cut short at the image edge.
            bin.FillRectBlack(new Int32Rect(50, 197, 155, 3));
            List<LineDetection.Line> lines = new LineDetection().LineSearch(bin, new LineDetectionParameters { SearchVerticalLines = false });
            Assert.Equal(205, Assert.Single(lines).right);
        }
    }

    // White 8-bit page with an L of two 3 px bars meeting at (100,100).
    private static byte[] Corner(int w, int h)
    {
        var a = new byte[w * h];
        for (int i = 0; i < a.Length; i++) a[i] = 255;
        // The buffer is row-major: pixel (x, y) sits at y * w + x, so (100, 101) on a 400-wide
        // page is index 40500.
        for (int x = 100; x < 250; x++) for (int y = 100; y < 103; y++) a[y * w + x] = 0;
        for (int y = 100; y < 250; y++) for (int x = 100; x < 103; x++) a[y * w + x] = 0;
        return a;
    }

    [Fact]
    public void SearchAnchorPoints_finds_a_corner_and_the_list_round_trips_through_a_node()
    {
        AnchorPointList found = new AnchorPointDetection().SearchAnchorPoints(Corner(400, 400), 400, 400, 300, 300, new LineDetectionParameters());
        Assert.NotNull(found);
        Assert.NotEmpty(found);
        using (var node = new Node())
        {
            found.WriteValues(node);
            var back = new AnchorPointList();
            back.ReadValues(node);
            Assert.Equal(found.Count, back.Count);
            Assert.Equal(found[0].AnchorPointType, back[0].AnchorPointType);
            Assert.Equal(found[0].HorizontalLine.X, back[0].HorizontalLine.X);
            Assert.Equal(found[0].VerticalLine.Height, back[0].VerticalLine.Height);
            // A nonzero X keeps the equality below from passing merely because both points are
            // default values.
            Assert.NotEqual(0D, found[0].ReferencePoint.X);
            Assert.Equal(found[0].ReferencePoint, back[0].ReferencePoint);
        }
    }
}
