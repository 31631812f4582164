/*
 * Tests anchor-point registration of forms. Form draws a rectangular frame of lines onto a binary
 * page, and Combinations runs the three public steps (find anchor points, keep the relevant ones,
 * combine them) at 300 dpi. DetermineParametersAnchorpoints then compares a reference page with a
 * shifted one. The private overlap filter is called by reflection.
 */
using System.Reflection;
using System.Windows;
using BRAROZO.X4D.Design2;
using BRAROZO.X4D.Design2.Utilities;
using BRAROZO.X4D.LineDetection;
using Xunit;

public class AnchorPointsTests
{
	// A form: a 800 x 600 frame of 4 px lines with its top-left corner at (x, y), on a 1400 x 1100 page at 300 dpi.
	static BRAROZO.X4D.Imaging.Image Form(int x, int y)
	{
		// The four rectangles are the top edge, the bottom edge (y + 596, so it ends at y + 600),
		// the left edge and the right edge (x + 796).
		return Design2Tests.Page(1400, 1100,
			new Int32Rect(x, y, 800, 4), new Int32Rect(x, y + 596, 800, 4),
			new Int32Rect(x, y, 4, 600), new Int32Rect(x + 796, y, 4, 600));
	}

	static AnchorPointCombinationList Combinations(BRAROZO.X4D.Imaging.Image page)
	{
		AnchorPointList found = AnchorPoints.CreateAnchorPoints(page);
		AnchorPointList relevant = AnchorPoints.FindRelevantAnchorPoints(found, 300, 300);
		return AnchorPoints.CreateCombinationsAnchorPoints(relevant, 300, 300);
	}

	[Fact]
	public void ShiftedPageIsRegisteredWithItsOffset()
	{
		AnchorPointCombinationList reference = Combinations(Form(200, 200));
		AnchorPointCombinationList shifted = Combinations(Form(230, 220));

		// Moving the frame from (200, 200) to (230, 220) should give offsets of 30 and 20, and a
		// scale of 1 to two decimals, since both pages share size and resolution.
		ScalingOffsetParameters p = AnchorPoints.DetermineParametersAnchorpoints(reference, shifted, 300, 300, 300, 300);

		Assert.Equal(30, p.Offset_x);
		Assert.Equal(20, p.Offset_y);
		Assert.Equal(1.0, p.ScalingFactor_x, 2);
		Assert.Equal(1.0, p.ScalingFactor_y, 2);
	}

	// A corner mark whose two lines span the square x, y, size x size.
	static ConnectedLines Mark(int x, int y, int size)
	{
		ConnectedLines mark = new ConnectedLines();
		mark.HorizontalLine.X = x; mark.HorizontalLine.Y = y; mark.HorizontalLine.Width = size; mark.HorizontalLine.Height = 4;
		mark.VerticalLine.X = x; mark.VerticalLine.Y = y; mark.VerticalLine.Width = 4; mark.VerticalLine.Height = size;
		return mark;
	}

	[Fact]
	public void MarkOverlappingTwoLaterMarksRemovesAllThree()
	{
		ConnectedLines alone = Mark(500, 500, 20);
		// The 100 px mark at (0, 0) reaches into the marks at (90, 0) and (0, 90); the mark at
		// (500, 500) touches none of them.
		AnchorPointList list = new AnchorPointList { Mark(0, 0, 100), Mark(90, 0, 20), Mark(0, 90, 20), alone };
		object[] args = { list };
		// args[0] is read after the call, which also covers a ref parameter, whose new value
		// Invoke writes back into the array.
		typeof(AnchorPoints).GetMethod("FindRelevantAnchorPoints_Delete_Overlapping_AnchorPoints", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);

		Assert.Equal(new[] { alone }, (AnchorPointList)args[0]);
	}
}
