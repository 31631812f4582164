using System;

namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// Matching-Optionen einer Spalte, kombinierbar.
	/// </summary>
	[Flags]
	public enum ColumnOptions
	{
		/// <summary>
		/// Values 2 to 8 are unused; the bits map one to one onto the Test calls in Options.Init.
		/// </summary>
		IgnoreCase					= 1,
		IgnoreInputWhitespace		= 16,
		ExpandUmlauts				= 32,
		WithinLine					= 64,
		WithinPage					= 128,
		IgnoreDictionaryWhitespace	= 256
	}

	/// <summary>
	/// Sortierung der Treffer.
	/// </summary>
	public enum SortingMode
	{
		/// <summary>
		/// The numeric values are explicit, so they stay stable if stored or passed as integers.
		/// </summary>
		ByRowId			= 0,
		ByQuality		= 1,
		ByDeviation		= 2,
		Alphabetically	= 3
	}
}
