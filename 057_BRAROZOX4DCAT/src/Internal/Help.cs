// Helper of the CAT library that its files use but that exists nowhere in the repository, written from its callers:
// text structures, logos and barcode results kept with the pages of a free text.
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Internal
{
	internal static class Help
	{
		private static string Key(string sKind, string sReco) { return sKind + "|" + sReco; }

		internal static TextStructureSet GetTextStructs(Pages oPages, int iPage, string sReco)
		{
			return oPages.GetExtra(iPage, Key("TextStructs", sReco)) as TextStructureSet ?? new TextStructureSet();
		}

		internal static void SetTextStructs(TextStructureSet oSet, Pages oPages, int iPage, string sReco)
		{
			oPages.SetExtra(iPage, Key("TextStructs", sReco), oSet);
		}

		internal static List<Logo> GetLogos(Pages oPages, int iPage, string sReco)
		{
			return oPages.GetExtra(iPage, Key("Logos", sReco)) as List<Logo> ?? new List<Logo>();
		}

		internal static void SetLogos(List<Logo> oLogos, Pages oPages, int iPage, string sReco)
		{
			oPages.SetExtra(iPage, Key("Logos", sReco), oLogos);
		}

		/// <summary>The barcode readers' results on a page.</summary>
		internal static List<FreeText.BarcodeResult> GetBarRecos(Pages oPages, int iPage)
		{
			var l = new List<FreeText.BarcodeResult>();
			if (iPage >= oPages.PageCount()) return l;
			for (int i = 0; i < oPages.BarRecoCount(iPage); i++)
			{
				var r = new FreeText.BarcodeResult { _sName = oPages.BarRecoName(iPage, i), _oDispNames = oPages.BarRecoDispNames(iPage, i), _oBarcodes = new List<FreeText.Barcode>() };
				foreach (BarcodeItem o in oPages.Barcodes(iPage, i)) r._oBarcodes.Add(new FreeText.Barcode(o));
				l.Add(r);
			}
			return l;
		}
	}
}
