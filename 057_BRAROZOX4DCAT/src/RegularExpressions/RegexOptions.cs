/*
 * Combinable regex flags, one bit each, so values can be OR-ed together and tested by masking.
 */
using System;

namespace BRAROZO.X4D.CAT.RegularExpressions
{
	/// <summary>
	/// Optionen für reguläre Ausdrücke, kombinierbar.
	/// </summary>
	[Flags]
	public enum RegexOptions
	{
		IgnoreCase				= 1,
		MultiLine				= 2,
		SingleLine				= 4,
		IgnorePatternWhitespace	= 8,
		ExplicitCapture			= 16,
		/// <summary>
		/// From here on the bits differ from the same-named ColumnOptions members, so a numeric
		/// cast between the enums would mix them up.
		/// </summary>
		IgnoreInputWhitespace	= 32,
		ExpandUmlauts			= 64,
		WithinLine				= 128,
		WithinPage				= 256
	}
}
