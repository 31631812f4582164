/*
 * Holds the settings for one regex match call: switches that mirror RegexOptions flags, character
 * sets, replacements, deviation limits, boundaries and a region, plus internal debug and
 * text-window values. Both constructors create new Boundaries, MaxDeviation and Region objects and
 * turn UseCounters on. Copy returns a clone with its own Replacements, MaxDeviation, Boundaries
 * and Region, so a caller can change those limits without touching the source.
 * ClearInternalOptions resets the text window.
 */
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.RegularExpressions
{
//---------------------------------------------------------------------------

public class Options
{
	private string _sTrimLeft;
	private string _sTrimRight;

	public bool IgnoreCase { get; set; }
	public bool MultiLine { get; set; }
	public bool SingleLine { get; set; }
	public bool IgnorePatternWhitespace { get; set; }
	public bool ExplicitCapture { get; set; }
	public bool IgnoreInputWhitespace { get; set; }
	public bool ExpandUmlauts { get; set; }
	public bool WithinLine { get; set; }
	public bool WithinPage { get; set; }
	//! Using string is slow when calling C++ !!! CharSet works faster - use CharSet with const strings!
	public CharSet IgnoreInputCharacters { get; set; }
	public CharSet AdditionalWordCharacters { get; set; }
	public CharSet AdditionalNonWordCharacters { get; set; }
	public CharSet TrimLeft { get; set; }
	public CharSet TrimRight { get; set; }
	
	//! obsolete - na badly slow (due to void strings)
	public string TrimLeftString
	{
		// Reading returns "" when no set is held; writing null or "" clears the set, and any other
		// string builds a new CharSet from it.
		get { return (TrimLeft != null) ? TrimLeft.SimpleString : ""; }
		set { if(string.IsNullOrEmpty(value)) TrimLeft = null; else TrimLeft = new CharSet(value); }
	}
	//! obsolete - na badly slow (due to void strings)
	public string TrimRightString
	{
		get { return (TrimRight != null) ? TrimRight.SimpleString : ""; }
		set { if(string.IsNullOrEmpty(value)) TrimRight = null; else TrimRight = new CharSet(value); }
	}
	
	/// <summary>
	/// Starts empty, so HasReplacements stays false until entries are added; assigning null through
	/// the setter also makes it false.
	/// </summary>
	internal Replacements _oRepl = new Replacements();
	public Replacements Replacements
	{
		get { return _oRepl; }
		set { _oRepl = value; }
	}

	public MaxDeviation MaxDeviation { get; set; } //! not safe: different object for memory semanticts !

	public bool PreferDistOverLength { get; set; }
	public int MaxGapSize { get; set; }
	public string[] MultiCharReplacements { get; set; }

	public Boundaries Boundaries { get; set; }
	public Region Region { get; set; }
	public bool CutRegion { get; set; }
	public bool DotNetWordBoundaries { get; set; }


	/// <summary>
	/// A null argument gives null back, so an Options that was never set can be passed through.
	/// </summary>
	public static Options Copy(Options o)
	{
		return (o == null) ? null : o.Clone();
	}

	public Options()
	{
		UseCounters = true; // matching of counters can be extremely fast
		Boundaries = new Boundaries();
		MaxDeviation = new MaxDeviation();
		Region = new Region();
	}
	
	/// <summary>
	/// A switch is true only when its whole flag is in the mask; settings with no RegexOptions
	/// counterpart keep the same defaults as the parameterless constructor.
	/// </summary>
	public Options(RegexOptions iOptions)
	{
		UseCounters = true; // matching of counters can be extremely fast
		Boundaries = new Boundaries();
		MaxDeviation = new MaxDeviation();
		Region = new Region();
	
		IgnoreCase = Test(iOptions, RegexOptions.IgnoreCase);
		MultiLine = Test(iOptions, RegexOptions.MultiLine);
		SingleLine = Test(iOptions, RegexOptions.SingleLine);
		IgnorePatternWhitespace = Test(iOptions, RegexOptions.IgnorePatternWhitespace);
		ExplicitCapture = Test(iOptions, RegexOptions.ExplicitCapture);
		IgnoreInputWhitespace = Test(iOptions, RegexOptions.IgnoreInputWhitespace);
		ExpandUmlauts = Test(iOptions, RegexOptions.ExpandUmlauts);
		WithinLine = Test(iOptions, RegexOptions.WithinLine);
		WithinPage = Test(iOptions, RegexOptions.WithinPage);
		ExpandUmlauts = Test(iOptions, RegexOptions.ExpandUmlauts);
	}

	//-------------------------

	private Options Clone()
	{
		// The clone starts from the parameterless constructor, and TextBeg and TextLength are
		// never assigned, so both stay 0 in the clone.
		Options o = new Options();

		o.IgnoreCase = this.IgnoreCase;
		o.MultiLine = this.MultiLine;
		o.SingleLine = this.SingleLine;
		o.IgnorePatternWhitespace = this.IgnorePatternWhitespace;
		o.ExplicitCapture = this.ExplicitCapture;
		o.IgnoreInputWhitespace = this.IgnoreInputWhitespace;
		o.ExpandUmlauts = this.ExpandUmlauts;
		o.WithinLine = this.WithinLine;
		o.WithinPage = this.WithinPage;
		// Only this set goes through CharSet.Copy; the other character sets are assigned directly,
		// so the clone and the source refer to the same set objects.
		o.IgnoreInputCharacters = CharSet.Copy(this.IgnoreInputCharacters);
		o.AdditionalWordCharacters = this.AdditionalWordCharacters;
		o.AdditionalNonWordCharacters = this.AdditionalNonWordCharacters;
		o.TrimLeft = this.TrimLeft;
		o.TrimRight = this.TrimRight;
		o.PreferDistOverLength = this.PreferDistOverLength;
		o.MaxGapSize = this.MaxGapSize;
		o.CutRegion = this.CutRegion;
		o.DotNetWordBoundaries = this.DotNetWordBoundaries;
		o.UseCounters = this.UseCounters;
		o.Verbatim = this.Verbatim;
		o.DebugRexp = this.DebugRexp;
		o.DebugCfg = this.DebugCfg;
		o.DebugFlags = this.DebugFlags;
		o.MatchAll = this.MatchAll;
		// memory semantic are fine, because we keep a clone of the object
		o.Replacements = BRAROZO.X4D.CAT.Replacements.Copy(this.Replacements);
		o.MaxDeviation = this.MaxDeviation.Copy(this.MaxDeviation);
		o.Boundaries = FreeText.Boundaries.Copy(this.Boundaries);
		o.Region = FreeText.Region.Copy(this.Region);
		
		o._sTrimLeft = _sTrimLeft;
		o._sTrimRight = _sTrimRight;

		// The array is shared with the source, so changing an element changes it for both
		// instances.
		o.MultiCharReplacements = this.MultiCharReplacements;

		return o;
	}

	//-------------------------


	internal bool HasReplacements { get { return this.Replacements != null && !this.Replacements.Empty; } }


	/// <summary>
	/// Set internally by Regex. TextLength 0 means the window runs to the end of the text, e.g.
	/// TextBeg 5 with length 0 ends at the text size.
	/// </summary>
	internal bool UseCounters { get; set; }
	internal int DebugFlags { get; set; }
	internal bool DebugRexp { get; set; }
	internal bool DebugCfg { get; set; }
	internal bool Verbatim { get; set; }
	internal bool MatchAll { get; set; }
	internal int TextBeg { get; set; }
	internal int TextLength { get; set; }

	/// <summary>
	/// Resets only the text window; the debug, counter and verbatim flags keep their values.
	/// </summary>
	internal void ClearInternalOptions()
	{
		TextBeg = 0;
		TextLength = 0;
	}

	//-----------------------------------------------------------------

	private static bool Test(RegexOptions iOptions, RegexOptions iOpt)
	{
		// True only when every bit of iOpt is set, e.g. a mask of IgnoreCase|MultiLine tests true
		// for IgnoreCase and false for SingleLine.
		return (iOptions & iOpt) == iOpt;
	}
}

//-----------------------------------------------------------------

}// namespace
