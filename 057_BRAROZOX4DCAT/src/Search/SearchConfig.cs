/*
 * Enums that set up a search: the kind of value sought, the compass directions to scan, the pages
 * to visit, and an internal selection order.
 */
using System;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Iface;
using BRAROZO.X4D.CAT.RegularExpressions;

namespace BRAROZO.X4D.CAT.Search
{
	/// <summary>
	/// Regexp and Column_Match are aliases that share the values of Rexp and Column.
	/// </summary>
	public enum SearchType { Nothing, Rexp, Column, Date, Number, Regexp = Rexp, Column_Match = Column }
	/// <summary>
	/// Each direction is a single bit from 0x01 to 0x80, so directions combine; Nothing is zero.
	/// </summary>
	[Flags]
	public enum SearchDirection
	{
		Nothing		= 0x00,
		North		= 0x01,
		NorthEast	= 0x02,
		East		= 0x04,
		SouthEast	= 0x08,
		South		= 0x10,
		SouthWest	= 0x20,
		West		= 0x40,
		NorthWest	= 0x80
	}
	public enum ScanMode
	{
		FirstPageOnly	= 0,
		LastPageOnly	= 1,
		LastToFirst		= 2,
		FirstToLast		= 3,
		/// <summary>
		/// WholeDocument also answers to the two aliases declared after it.
		/// </summary>
		WholeDocument	= 4,
		// spellings of the context engine (050)
		AllDocumentAreas = WholeDocument, Trigram = WholeDocument
	}
	internal enum ESelection
	{
		Undefined		= 0,
		GeometricalFirst= 1,
		GeometricalLast = 2,
		FirstInDatabase = 3,
		MostRecent		= 4,
		Oldest			= 5
	}
}
