/*
 * Static entry points that forward a free text and a dataset to a Configuration, which runs either
 * the simple searches or the barcode search and returns the result.
 */
using System.Collections.Generic;

using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.RegularExpressions;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.Extended;

namespace BRAROZO.X4D.CAT.Search
{
	public class Engine
	{
		public static SimpleSearchResult DoSimpleSearches( Configuration oCfg, FreeText.FreeText oFreeText, DataSet oDataSet )
		{
			return oCfg.ExecSimple(oFreeText, oDataSet, null);
		}

		public static SimpleSearchResult DoSimpleSearches( Configuration oCfg, FreeText.FreeText oFreeText, DataSet oDataSet, string sDefaultRecoDisplayName )
		{
			return oCfg.ExecSimple(oFreeText, oDataSet, null);
		}

		/// <summary>
		/// The prefix map is passed through to ExecSimple; the other simple-search overloads pass
		/// null.
		/// </summary>
		public static SimpleSearchResult DoSimpleSearches( Configuration oCfg, FreeText.FreeText oFreeText, DataSet oDataSet, Dictionary<string, string> oRecoPrefixMap )
		{
			return oCfg.ExecSimple(oFreeText, oDataSet, oRecoPrefixMap);
		}

		public static BarcodeCaptureCollection DoBarcodeSearch( Configuration oCfg, FreeText.FreeText oFreeText, DataSet oDataSet )
		{
			return oCfg.ExecBarcode(oFreeText, oDataSet);
		}
	}
}
