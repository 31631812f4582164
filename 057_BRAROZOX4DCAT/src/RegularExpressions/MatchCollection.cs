/*
 * Read-only list of Match objects that can be built only inside this assembly; every Debug
 * overload ends in Regex.PrtMatches.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace BRAROZO.X4D.CAT.RegularExpressions
{
//---------------------------------------------------------------------------

public class MatchCollection : ReadOnlyCollection<Match>
{
	/// <summary>
	/// iMode 0 prints only the matches; 1 adds successful groups with their captures; 2 adds plain
	/// captures; 4 and up also lists failed groups. bBoxes appends each match's box.
	/// </summary>
	public void Debug(int iMode, bool bBoxes)
	{
		Regex.PrtMatches(this, iMode, bBoxes);
	}
	
	public void Debug(int iMode)
	{
		Debug(iMode, false);
	}


	public void Debug(bool bBoxes)
	{
		Debug(0, bBoxes);
	}
	
	public void Debug()
	{
		Debug(0, false);
	}

	//---------------------------------------------------------------------------

	internal MatchCollection(IList<Match> oList) : base(oList)
	{ }
	
} // class

} // namespace
