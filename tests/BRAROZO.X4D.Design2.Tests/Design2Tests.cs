/*
 * Tests the Design2 form tools. CID_Helper stores check-box group zones in a page region's custom
 * node and renames their reference image paths. OMR evaluates a two-box group, and a check box is
 * compared against its reference image. The remaining tests cover noise removal, a threshold
 * validation rule and copies of zones. Page builds each test image as a packed black-and-white
 * bitmap, and Box and Group build "Group1" with boxes Yes (Y) and No (N), which allows exactly one
 * check.
 */
using System.Globalization;
using System.Windows;
using BRAROZO.X4D.Design2;
using BRAROZO.X4D.Design2.CID_Helper;
using BRAROZO.X4D.Design2.OMR;
using BRAROZO.X4D.Design2.Utilities;
using BRAROZO.X4D.Design2.Utilities.PropertyValidation;
using BRAROZO.X4D.Imaging;
using Zendelor.DCID.Interop;
using Xunit;

public class Design2Tests
{
	// A white binary page of w x h at 300 dpi with the given rectangles black (packed rows, 1 = black).
	internal static Image Page(int w, int h, params Int32Rect[] black)
	{
		// Each row takes (w + 7) / 8 bytes, one bit a pixel with the leftmost pixel in the high
		// bit: for w = 200 the stride is 25, and pixel x = 12 sets bit 0x80 >> 4 = 0x08 of byte 1.
		int stride = (w + 7) / 8;
		var bits = new byte[stride * h];
		foreach (var r in black)
			for (int y = r.Y; y < r.Y + r.Height; y++)
				for (int x = r.X; x < r.X + r.Width; x++) bits[y * stride + x / 8] |= (byte)(0x80 >> (x % 8));
		return ImageProcessing.CreateImage(PixelArrayFormat.BlackWhite, bits, w, h, 300, 300);
	}

	static SingleZone Box(string name, string value, Int32Rect box)
	{
		// OriginalSize and no noise removal keep each box exactly as drawn; ThresholdMinPixel 50
		// and ThresholdMaxPixel 350 bound the black-pixel counts the OMR tests below rely on.
		return new SingleZone(name, box, "Group1", new Int32Rect(0, 0, 200, 100), new ScalingOffsetParameters())
		{
			BoundingBoxBehaviour = SingleZone.BoxBehaviour.OriginalSize, PerformNoiseRemoval = false,
			ThresholdMinPixel = 50, ThresholdMaxPixel = 350, CheckBoxValue = value,
		};
	}

	static GroupZone Group()
	{
		// NumberOfChecks 1 with CheckRule Exact asks for exactly one checked box in the group.
		var g = new GroupZone("Group1", new Int32Rect(0, 0, 200, 100), 0, new ScalingOffsetParameters()) { NumberOfChecks = 1, CheckRule = GroupZone.CheckRules.Exact };
		g.SingleZoneList.Add(Box("Yes", "Y", new Int32Rect(10, 10, 20, 20)));
		g.SingleZoneList.Add(Box("No", "N", new Int32Rect(60, 10, 20, 20)));
		return g;
	}

	[Fact]
	public void CidGetsDocumentPageAndRegionWithZones()
	{
		CID cid = new CIDClass();
		CID_Helper.CreateNewDocumentTemplateInCid(cid, "Invoice");
		CID_Helper.CreateNewPageTypeInCid(cid, "Invoice_PT1");
		CID_Helper.CreateNewDocumentInCid(cid, "Invoice", "Invoice");
		CID_Helper.CreateNewPageInCid(cid, "Invoice_1", "Invoice_PT1", "Invoice", "Invoice");
		Assert.True(cid.Documents.get_ItemExists("Invoice"));
		IPage page = cid.Pages["Invoice_1"];
		IRegion region = page.Regions.Create("Group1", "Group1");
		region.RegionType = ERegionType.ciCheckBoxGroup;

		// The group is written into the region's custom node, and the reads after it go back
		// through that node, so they check the stored form rather than the object.
		Assert.True(CID_Helper.UpdateGroupZoneInCustomNode(region, Group()));

		GroupZoneList zones = CID_Helper.GetGroupZoneListFromPageRegions(cid, "Invoice_1");
		Assert.Single(zones);
		Assert.Equal("Group1", zones[0].Name);
		Assert.Equal(new[] { "Yes", "No" }, new[] { zones[0].SingleZoneList[0].Name, zones[0].SingleZoneList[1].Name });
		Assert.Equal(new Int32Rect(60, 10, 20, 20), CID_Helper.GetSingleZoneFromRegionCustomNode(region, "No").BoundingBox);
	}

	[Fact]
	public void RenamedPageKeepsItsZonesReferenceImagesUnderTheNewName()
	{
		CID cid = new CIDClass();
		CID_Helper.CreateNewDocumentTemplateInCid(cid, "Invoice");
		CID_Helper.CreateNewPageTypeInCid(cid, "Invoice_PT1");
		CID_Helper.CreateNewDocumentInCid(cid, "Invoice", "Invoice");
		CID_Helper.CreateNewPageInCid(cid, "Invoice_1", "Invoice_PT1", "Invoice", "Invoice");
		IRegion region = cid.Pages["Invoice_1"].Regions.Create("Group1", "Group1");
		region.RegionType = ERegionType.ciCheckBoxGroup;
		CID_Helper.UpdateGroupZoneInCustomNode(region, Group());

		// Renaming page Invoice_1 to Invoice_2 under the root "project" should move each zone's
		// reference image to Images/ReferenceImages/Invoice_2/ImageIndex_0/Group1/<zone>.tif.
		CID_Helper.RenameSingleZoneReferenceImagesAndPageNameFolder(cid.Pages["Invoice_1"], "project", "Invoice_1", "Invoice_2");

		Assert.Equal(FilePathHelper.CombinePaths("project", "Images", "ReferenceImages", "Invoice_2", "ImageIndex_0", "Group1", "Yes.tif"),
			CID_Helper.GetSingleZoneFromRegionCustomNode(region, "Yes").ReferenceImagePath);
	}

	[Fact]
	public void OmrGroupEvaluatesCheckedAndUncheckedBox()
	{
		// the "Yes" box is filled (400 px, above the maximum: cancelled) in one image and crossed (about 100 px) in the other
		var crossed = Page(200, 100, new Int32Rect(12, 18, 16, 3), new Int32Rect(18, 12, 3, 16));
		// The cross has 16 x 3 + 3 x 16 - 3 x 3 = 87 black pixels inside the Yes box at (10, 10,
		// 20, 20), which lies between 50 and 350. The No box stays white, so one check meets the
		// Exact rule and the value is Y.
		GroupZone result = OMR_Helper.OMR_GroupZone_Evaluation(Group(), crossed);

		Assert.Equal(SingleZone.EvaluationState.Checked, result.SingleZoneList[0].IsChecked);
		Assert.Equal(SingleZone.EvaluationState.NotChecked, result.SingleZoneList[1].IsChecked);
		Assert.Equal(GroupZone.CheckRuleResults.Correct, result.CheckRuleResult);
		Assert.Equal("Y", OMR_Helper.OMR_GroupZone_GetResultValue(result));
	}

	[Fact]
	public void OmrGroupWithTooManyChecksIsDenied()
	{
		// Both boxes get the same 87-pixel cross. Two checks break the Exact rule, so the group
		// result is False, the Yes box turns Denied and the value is empty.
		var both = Page(200, 100, new Int32Rect(12, 18, 16, 3), new Int32Rect(62, 18, 16, 3), new Int32Rect(18, 12, 3, 16), new Int32Rect(68, 12, 3, 16));
		GroupZone result = OMR_Helper.OMR_GroupZone_Evaluation(Group(), both);

		Assert.Equal(GroupZone.CheckRuleResults.False, result.CheckRuleResult);
		Assert.Equal(SingleZone.EvaluationState.Denied, result.SingleZoneList[0].IsChecked);
		Assert.Equal("", OMR_Helper.OMR_GroupZone_GetResultValue(result));
	}

	// a printed 30 x 30 checkbox (2 px frame) at (50, 50), and the same box crossed by hand
	static readonly Int32Rect[] Frame = { new Int32Rect(50, 50, 30, 2), new Int32Rect(50, 78, 30, 2), new Int32Rect(50, 50, 2, 30), new Int32Rect(78, 50, 2, 30) };
	/// <summary>
	/// Cross is a plus of two 22 x 4 bars inside the frame's 26 x 26 interior; it is drawn over
	/// Frame for the checked image.
	/// </summary>
	static readonly Int32Rect[] Cross = { new Int32Rect(54, 63, 22, 4), new Int32Rect(63, 54, 4, 22) };

	[Fact]
	public void CheckboxIsEvaluatedAgainstItsReferenceImage()
	{
		// The 50 x 50 area at (40, 40) encloses the 30 x 30 frame at (50, 50) with 10 px to spare
		// on each side.
		var box = new BRAROZO.ALRITO.Design2.IPS.IPSCheckBox("Agree", new Int32Rect(40, 40, 50, 50),
			BRAROZO.ALRITO.Design2.IPS.IPSCheckBox.BoundingBoxBehaviours.FitToBlackPixel, false, 260, 600);
		var design = new BRAROZO.ALRITO.Design2.IPS.IPSCheckBoxDesign();
		string reference = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "i18-ref-" + System.Guid.NewGuid() + ".tif");
		try
		{
			// The reference image is made from the empty printed frame and its path is stored on
			// the box, so later evaluations compare against the blank form.
			Assert.NotNull(design.CreateReferenceImage(box, reference, Page(200, 150, Frame)));
			Assert.Equal(reference, box.ReferenceImagePath);

			var filled = new System.Collections.Generic.List<Int32Rect>(Frame); filled.AddRange(Cross);
			// Frame plus cross must read as checked, and the frame alone as not checked.
			Assert.Equal(BRAROZO.ALRITO.Design2.IPS.IPSCheckBox.EvaluationStates.Checked, design.EvaluateCheckbox(box, Page(200, 150, filled.ToArray())));
			Assert.Equal(BRAROZO.ALRITO.Design2.IPS.IPSCheckBox.EvaluationStates.NotChecked, design.EvaluateCheckbox(box, Page(200, 150, Frame)));
		}
		finally { System.IO.File.Delete(reference); }
	}

	[Fact]
	public void NoiseRemovalClearsSpecksAndKeepsMarks()
	{
		// A 2 x 2 speck at (5, 5) and a 30 x 20 block at (40, 20).
		var page = Page(100, 60, new Int32Rect(5, 5, 2, 2), new Int32Rect(40, 20, 30, 20));
		Image cleaned = ImageProcessing.ImageNoiseRemoval((Image)page.CopyRect(new Int32Rect(0, 0, 100, 60)), page);

		ImageBin bin = cleaned.CreateImageBinCopy();
		// 600 = 30 x 20, and the boundary is the block's own, so the four speck pixels are gone
		// and the block is untouched.
		Assert.Equal(600, bin.BlackPixelCount);
		Assert.Equal(new Int32Rect(40, 20, 30, 20), bin.GetBlackPixelBoundary());
	}

	[Fact]
	public void ThresholdRuleRejectsSmallerAndNonDigitValues()
	{
		// With threshold 10, "12" passes, "9" is below it, and "1a" and "" are not whole numbers.
		var rule = new Int_IsThresholdOrHigher(10);
		Assert.True(rule.Validate("12", CultureInfo.InvariantCulture).IsValid);
		Assert.False(rule.Validate("9", CultureInfo.InvariantCulture).IsValid);
		Assert.False(rule.Validate("1a", CultureInfo.InvariantCulture).IsValid);
		Assert.False(rule.Validate("", CultureInfo.InvariantCulture).IsValid);
	}

	[Fact]
	public void CopiedZoneKeepsItsOwnParameters()
	{
		SingleZone zone = Box("Yes", "Y", new Int32Rect(10, 10, 20, 20));
		SingleZone copy = zone.Copy();
		// Changing the copy's Parameters must leave the original at 0, for single and group zones
		// alike, so each copy needs its own ScalingOffsetParameters.
		copy.Parameters.Offset_x = 7;
		Assert.Equal(0, zone.Parameters.Offset_x);

		GroupZone group = Group();
		GroupZone groupCopy = group.Copy();
		groupCopy.Parameters.Offset_x = 7;
		Assert.Equal(0, group.Parameters.Offset_x);
	}
}
