/*
 * Tests registration by recognised text. Text places four words near the top, left, right and
 * bottom of a page. A design layout and one moved by (-25, 40) go through CreateTextPointList,
 * FindRelevantTextPoints and DetermineParametersTextpoints at 300 dpi.
 */
using System.Drawing;
using BRAROZO.X4D.CAT.FreeTextBuilder;
using BRAROZO.X4D.Design2;
using BRAROZO.X4D.Design2.Utilities;
using Xunit;

public class TextPointsTests
{
	// The recognised text of a form: four words near the top, left, right and bottom of the page, moved by (dx, dy).
	static AbstractFreeText Text(int dx, int dy)
	{
		var reco = new RecoResult();
		foreach (var w in new[] { new { T = "INVOICE", X = 500, Y = 100 }, new { T = "Customer", X = 100, Y = 500 }, new { T = "Amount", X = 900, Y = 600 }, new { T = "Signature", X = 500, Y = 1000 } })
		{
			var word = new FuzzyString();
			// Each character is an 18 x 30 box, stepped 20 px to the right, so INVOICE at (500,
			// 100) spans x 500 to 638.
			for (int i = 0; i < w.T.Length; i++) word.Add(new FuzzyChar { Value = w.T[i].ToString(), BoundingBox = new Rectangle(w.X + dx + i * 20, w.Y + dy, 18, 30) });
			reco.Add(word);
		}
		return new AbstractFreeText { new BRAROZO.X4D.CAT.FreeTextBuilder.Page { reco } };
	}

	[Fact]
	public void ShiftedTextIsRegisteredWithItsOffset()
	{
		TextPointList design = TextPoints.FindRelevantTextPoints(TextPoints.CreateTextPointList(Text(0, 0)));
		TextPointList page = TextPoints.FindRelevantTextPoints(TextPoints.CreateTextPointList(Text(-25, 40)));

		ScalingOffsetParameters p = TextPoints.DetermineParametersTextpoints(design, page, 300, 300, 300, 300);

		// The offsets are page minus design, so they carry the same signs as the shift passed to
		// Text.
		Assert.Equal(-25, p.Offset_x);
		Assert.Equal(40, p.Offset_y);
	}
}
