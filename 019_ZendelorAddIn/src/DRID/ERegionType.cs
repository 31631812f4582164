/*
 * Region types for RID: document 0, page 1, field 2, block 3, table 4, then aliases.
 * DCID.ERegionType numbers them differently, with ciPage at 0.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum ERegionType
	{
		riDocument = 0,
		riPage = 1,
		riField = 2,
		riBlock = 3,
		riTable = 4,
		// 035's spellings
		EField = riField, ERegionFreeField = riField, ERegionType_Field = riField, FIELD = riField, Field = riField, REG_ALPHA = riField, RTYPE_STRING = riField, RT_FIELD = riField, RegionTypeField = riField, RegionType_Field = riField, Text = riField, eField = riField, eRT_Field = riField, ertField = riField, rtField = riField, DR_FORMLNES = riField,
		/// <summary>
		/// Every alias here is 4, and the next line maps to 3, 0 and 2; a switch keeps one case per
		/// value.
		/// </summary>
		ERegionTable = riTable, RT_TABLE = riTable, TABLE = riTable, Table = riTable, eTable = riTable, eTableRegion = riTable, erTable = riTable, rtTable = riTable,
		REGION_TYPE_RECT = riBlock, RT_RECTANGLE = riBlock, RT_TEXTREGION = riBlock, eRegionTypeWordsSimpleMulti = riBlock, erRecursive = riBlock, ertRID = riDocument, regTypeFloat = riField,
	}
}
