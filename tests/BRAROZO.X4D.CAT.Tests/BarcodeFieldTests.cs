/*
 * Builds a two-page free text lazily from per-page buffers, each page holding one barcode. A
 * barcode search then runs with all its option strings empty and LastPageOnly as its only setting.
 * The expected result is the second page's code at page index 1, even though that code is in no
 * table, so empty strings act as unset filters. The master data share is deleted in finally.
 */
using System.IO;
using System.Linq;
using BRAROZO.X4D.CAT.Database;
using Xunit;
using FT = BRAROZO.X4D.CAT.FreeText;

namespace BRAROZO.X4D.CAT.Tests
{
	public class BarcodeFieldTests
	{
		[Fact]
		public void BarcodeFieldOf033WithNothingSetButThePageModeFindsTheCodeOfThatPage()
		{
			var blobs = new byte[2][];
			string[][] codes = { new[] { "EAN13", "4006381333930" }, new[] { "QRCode", "C-77" } };   // C-77 is in no table
			for (int p = 0; p < 2; p++)
			{
				var page = Inputs.Recognised("Seite " + (p + 1));
				page[0].BarcodeResults = new System.Collections.Generic.List<FreeTextBuilder.BarcodeResult> { new FreeTextBuilder.BarcodeResult { EngineId = "BC1", Barcodes = new[] {
					new FreeTextBuilder.Barcode { TypeName = codes[p][0], Value = codes[p][1], BoundingBox = new System.Drawing.Rectangle(100, 300, 200, 80) } } } };
				// Each page is written to its own buffer through a separate FreeText.
				using (var one = new FT.FreeText()) { one.ReadFromAbstract(page); blobs[p] = one.WriteToBuffer(); }
			}
			// 033 (SearchFieldConfig.initBarcodeCfg) stores every unset setting of a barcode field as ""
			var bc = new Search.BarcodeSearch();
			bc.Options.RecoName = bc.Options.Table = bc.Options.Column = bc.Options.FilterColumn = bc.Options.FilterValue = bc.Options.TypeRegex = bc.Options.ValueRegex = "";
			var cfg = new Search.Configuration { SimpleBarcodeSearch = bc, DocSearchMode = Search.ScanMode.LastPageOnly };
			// Make returns the database folder and puts the share folder, which finally deletes,
			// into share.
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet())
				using (var ft = new FT.FreeText())
				{
					ds.LoadFromDirectory(db);
					ft.InitWithDelegate(p => blobs[p], 2);   // page by page, as 033's SuperFreeText
					Assert.Equal(new[] { "C-77@1" }, Search.Engine.DoBarcodeSearch(cfg, ft, ds).Select(b => b.Value + "@" + b.PageIndex).ToArray());
				}
			}
			finally { Directory.Delete(share, true); }
		}
	}
}
