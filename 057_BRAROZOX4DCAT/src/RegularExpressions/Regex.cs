using System;
using System.Diagnostics;
using System.Reflection.Emit;
using System.Collections.Generic;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.FreeText;
using RE = BRAROZO.X4D.CAT.RegularExpressions;

namespace BRAROZO.X4D.CAT.RegularExpressions
{
public class Regex : Hndl
{
	internal FreeText.FreeText _oFreeText = null;
	/// <summary>
	/// The FreeText passed by the caller wins; otherwise the internally owned string-backed text is
	/// used.
	/// </summary>
	internal FreeText.FreeText _Text { get { return (_oFreeText != null) ? _oFreeText : (FreeText.FreeText) _oStrFtxt; } }
	private FreeText.FreeText _oStrFtxt = new FreeText.FreeText();
	internal BRAROZO.X4D.CAT.Internal.Rexp0 _oRexp0 = new BRAROZO.X4D.CAT.Internal.Rexp0();
	internal BRAROZO.X4D.CAT.Internal.Rexp0_It _oIt = new BRAROZO.X4D.CAT.Internal.Rexp0_It();
	private string _sRexp; // cache - but in C++ available also from Rexp0
	private string _sText; // cache - but in C++ available also from StrFtxt / FreeText (need this here for the compiler only)
	private RexpCompileOpts _iCompileOpts; // cache - but in C++ available also from Rexp0 (const if not specified as _iGlb)
	private string _sCompCfg; // cache - but in C++ available also from Rexp0 (const if not specified as _iGlb)
	private MatchCollection _oMatchCollection = null;


	public int Deviation(string input, string pattern)
	{
		return Levenshtein(input, pattern, new Options());
	}
	
	public int Deviation(string input, string pattern, RegexOptions options)
	{
		return Levenshtein(input, pattern, new Options(options));
	}
	
	public int Deviation(string input, string pattern, Options options)
	{
		return Levenshtein(input, pattern, options);
	}
	
	public MatchCollection Matches(string input, string pattern)
	{
		return GetMatches(input, pattern, new Options());
	}

	public MatchCollection Matches(string input, string pattern, RegexOptions options)
	{
		return GetMatches(input, pattern, new Options(options));
	}

	public MatchCollection Matches(string input, string pattern, Options options)
	{
		return GetMatches(input, pattern, options);
	}


	//--- freetext versions ---

	public MatchCollection Matches(FreeText.FreeText freetext, string pattern)
	{
		return GetMatches(freetext, pattern, new Options());
	}
	
	public MatchCollection Matches(FreeText.FreeText freetext, string pattern, RegexOptions options)
	{
		return GetMatches(freetext, pattern, new Options(options));
	}
	
	public MatchCollection Matches(FreeText.FreeText freetext, string pattern, Options options)
	{
		return GetMatches(freetext, pattern, options);
	}

	//-------------------------

	public string[] GroupNames
	{
		get { return GetGroupNames(); }
	}

	//-------------------------

	public static string CheckSyntax(string pattern)
	{
		return Rexp0.CheckSyntax(pattern);
	}

	//-------------------------

	protected override void CleanupUnmanagedObjects()
	{
		_oRexp0.Dispose();
		_oIt.Dispose();
		_oStrFtxt.Dispose();
		Clean();
	}
	
	//-------------------------


	internal Ftxt GetFtxt()
	{
		// String input sets _sText and clears _oFreeText, and FreeText input does the reverse, so
		// exactly one source is live here.
		return (_sText != null) ? _oStrFtxt._oFtxt : _oFreeText._oFtxt;
	}
	
	//-------------------------

	internal static void PrtMatches(MatchCollection oMatches, int iMode, bool bBoxes)
	{
		SegmentCollection segs;
		int iLine, iPage;
		Segment s;
 		// iMode 0 prints matches only, 1 adds successful groups with captures, 2 adds plain
 		// captures, 4 also prints groups that did not succeed.
 		foreach(Match m in oMatches)
		{
			segs = m.Segments;
			iLine = iPage = 0;
			if(segs.Count > 0)
			{
				s = segs[0];
				iPage = s.Page.Index;
				iLine = s.Line.Index;
			}
			Glb.Prt(string.Format("Page {5}, Line {6}: {0}+{1}({2}): \"{3}\" ({4}) {7}\n", 
					m.Index, m.Length, m.Deviation, m, m.Correction, iPage, iLine, bBoxes ? m.GetBox().ToString() : ""));
			if(iMode >= 1)
			{
				foreach(Group g in m.Groups)
					if(iMode >= 4 || g.Success)
					{
						Glb.Prt(string.Format("  Group {4}'{5}': {0}+{1}({2}): \"{3}\"\n", g.Index, g.Length, g.Deviation, g, g.Number, g.Name));
						foreach(Capture c in g.Captures)
							Glb.Prt(string.Format("    Capture: {0}+{1}: \"{2}\" ({3}) {4}\n", c.Index, c.Length, c.ToString(), c.Correction,
									bBoxes ? m.GetBox().ToString() : ""));
					}
				if(iMode >= 2)
					foreach(Capture c in m.Captures)
						Glb.Prt(string.Format("  Plain Capture: {0}+{1}: \"{2}\" ({3}) {4}\n", c.Index, c.Length, c, c.Correction,
									bBoxes ? m.GetBox().ToString() : ""));
			}
		}
		Glb.Prt(string.Format("{0} matches found\n", oMatches.Count));
	}

	//-------------------------

	private bool Compile(string sRexp, RexpCompileOpts iOpts, string sCompCfg)
	{
		// Returns false when pattern, options and compile config equal the cached ones, so callers
		// can skip recompiling and re-matching in loops.
		if(_sRexp != null && sRexp != null && _sRexp == sRexp
				&& _iCompileOpts == iOpts && _sCompCfg == sCompCfg )
			return false; // big optimization for many loop iterations
		_oRexp0.Compile(sRexp, iOpts, sCompCfg);
		// cache for speed - reasult is same if no changes to parameters
		_sRexp = sRexp;
		_iCompileOpts = iOpts;
		_sCompCfg = sCompCfg;
		return true;
	}
	
	//-------------------------

	private MatchCollection GetTotalMatches(Ftxt oFtxt, Options oOptions)
	{
		Clean();
 		List<Match> oList = new List<Match>();
		// Assigned before anything else so Clean() or Dispose() never walks a stale collection if
		// later steps throw.
		_oMatchCollection = new MatchCollection(oList); // needed if called from Dispose()
		// only if needed call methods to generate many matches ...
		MatchInfo oMi = new MatchInfo();
		// The first entry is built from a default MatchInfo; the second spans the text window.
		oList.Add(new Match(this, oMi));
		if(oFtxt.Size() > 0)
		{
			oMi = new MatchInfo();
			oMi.Beg = oOptions.TextBeg;
			// prepared end is valid also if TextLength is 0
			oMi.End = (oOptions.TextLength == 0) ? oFtxt.Size() : oOptions.TextBeg + oOptions.TextLength;
			oList.Add(new Match(this, oMi));
		}
		_oMatchCollection = new MatchCollection(oList);
		return _oMatchCollection;
	}
	
	//-------------------------

	private void InitMatches(Ftxt oFtxt, Options oOptions, bool bIterate)
	{
		// main "it" entry - limit MaxDeviation if given, by iterating from the lower end
		// unlimited MaxDeviation can obviously yield to large series of useless deviations (if no better match was found)

		if(bIterate && oOptions.Boundaries.WholeInput && oOptions.MaxDeviation._iGlb > 0)
		{
			// find first number of errors with a match - ususally faster due to more constrained Match calls
			Options o = Options.Copy(oOptions);
			o.MaxDeviation._iGlb = 0;
			o.DebugCfg = false;
			while(o.MaxDeviation._iGlb < oOptions.MaxDeviation._iGlb)
			{
				InitMatches(oFtxt, o, false);
				if(_oMatchCollection.Count > 0)
					return;
				if(o.MaxDeviation._iGlb == 0)
					o.MaxDeviation._iGlb = 100;
				else
					o.MaxDeviation._iGlb *= 2; // x2 - use a jungle width oriented optimization - the more we need to widen, the faster we go
				// Doubling can overflow int to a non-positive value; that ends the search with an
				// empty collection instead of looping forever.
				if(o.MaxDeviation._iGlb <= 0)
				{
					Clean();
					_oMatchCollection = new MatchCollection(new List<Match>());
					return;
				}
			}
		}

		Clean();
		List<Match> oList = new List<Match>();
		using(Data oData = new Data())
		{
			// limit to length ... Longer words sequences usually 
			// yield to better results (alignment), but also to more time per Match() call
			int iMaxRefDeviation = oOptions.MaxDeviation._iGlb;
			int iTxtLen = oFtxt.Size();
			// The limit handed to the iterator is capped at 100 per text character, e.g. 7
			// characters allow at most 700.
			if(iMaxRefDeviation > iTxtLen * 100)
				oOptions.MaxDeviation._iGlb = iTxtLen * 100;
			OptionsToData(oOptions, oData);
			if(oOptions.DebugCfg)
			{
				Msg.Prt("");
				Msg.Prt(oData.ToString());
			}
			// The cap is undone at once because the caller's Options object is changed in place
			// and Match reads the uncapped value later.
			oOptions.MaxDeviation._iGlb = iMaxRefDeviation; // restore for output in Match class (NEEDED! memory semantics !)

			if(oOptions.HasReplacements)
				using(Ftxt oFtxt2 = new Ftxt())
				{
					// With replacements the iterator runs on a rewritten copy of the text, and
					// MapToSource below maps results back to original positions.
					oFtxt2.Init(oFtxt, oData); // ignore _Text if replacements are used here, do this only once for iteration
					_oIt.Init(_oRexp0, oFtxt2, oData);
				}
			else
				// explicit text, just to be safe - would throw exception in the case above if this was _Text !
				_oIt.Init(_oRexp0, oFtxt, oData);

		}
		
		bool bExplicitCapture = oOptions.ExplicitCapture;
		using(MatchInfoArr oArr = new MatchInfoArr())
		{
			while(_oIt)
			{
				_oIt.AddFiltered(oArr);
				_oIt++;
			}
			// Must run after all matches are gathered and before Match objects are built, so
			// indexes refer to the source text.
			_oIt.MapToSource(oArr); // replacecments -> orig text
			for(int iLen = oArr.Length, i = 0; i < iLen; i++)
				oList.Add(new Match(this, oArr.Get(i), bExplicitCapture));
		}
		_oMatchCollection = new MatchCollection(oList);

	}
	
	//-------------------------

	private MatchCollection GetMatches(string sText, string sRexp, Options oOptions)
	{
		if(oOptions == null)
			oOptions = new Options();
		// Matching reruns only on the first call, after switching from FreeText input, on changed
		// text, or on a recompile; otherwise the cached collection is returned.
		bool bReload = _oMatchCollection == null;
		if(_oFreeText != null)
		{
			_oFreeText = null; // don't use freetext any more
			bReload = true;
		}
		if(_sText == null || sText == null || _sText != sText)
		{
			bReload = true;
			// the string's backslash escapes read back (\\ a backslash, \{ a brace), as the DCat interpreter's rexp reads its value
			_oStrFtxt.InitWithString(sText == null ? null : global::System.Text.RegularExpressions.Regex.Replace(sText, @"\\(.)", "$1", global::System.Text.RegularExpressions.RegexOptions.Singleline)); // init new FreeText cache (1 segment, 1 line, 1 page)
		}
		// ".*" with no region skips compiling and the iterator and returns the whole text window.
		if(sRexp == ".*" && (oOptions.Region == null || oOptions.Region.IsTrivial())) // major optimization if a lot of text is matched
		{
			bReload = true; // need to reload
			return GetTotalMatches(_oStrFtxt._oFtxt, oOptions);
		}

		// Compile returns true only when it actually recompiled.
		if(Compile(sRexp, ExtractOptions(oOptions), CompCfg(oOptions)))
			bReload = true;
		if(bReload)
			InitMatches(_oStrFtxt._oFtxt, oOptions, true);
		return _oMatchCollection;
	}


	//-------------------------

	private MatchCollection GetMatches(FreeText.FreeText oFreeText, string sRexp, Options oOptions)
	{
		if(oOptions == null)
			oOptions = new Options();
		// FreeText input is never cached, since its content can change behind the same reference,
		// so it is always re-matched.
		_sText = null;
		_oFreeText = oFreeText;
		if(sRexp == ".*" && (oOptions.Region == null || oOptions.Region.IsTrivial())) // major optimization if a lot of text is matched
			return GetTotalMatches(oFreeText._oFtxt, oOptions);
		// needs at least compiled repetition if there are replacements
		Compile(sRexp, ExtractOptions(oOptions) | RexpCompileOpts.JungleRexp, CompCfg(oOptions));

		InitMatches(oFreeText._oFtxt, oOptions, true);
		return _oMatchCollection;
	}

	//-------------------------

	// Deviation(input, pattern [options])
	internal static int Levenshtein(string input, string pattern, Options options)
	{
		// simplified API, so no error checking or complex search. 
		// Deter the match call: MaximalMatch, MaxDeviation unlimited, useCounters
		
		if(input == null)
			input = "";
		// A null input or pattern is treated as an empty string.
		if(pattern == null)
			pattern = "";
		int iDeviation = int.MaxValue;
		
		Options o = Options.Copy(options);
		o.UseCounters = false;
		// WholeInput with an unlimited deviation lets InitMatches take its stepwise widening path.
		o.Boundaries.WholeInput = true; // ugly to handle like this if wholeinput...
		o.MaxDeviation.Reset();
		o.MaxDeviation._iGlb = iDeviation;

		using(Regex oRx = new Regex())
			foreach(Match m in oRx.GetMatches(input, pattern, o))
				if(m._oMatchInfo.Dist < iDeviation)
					iDeviation = m._oMatchInfo.Dist;

		// Dist is in hundredths, so 250 gives 2; no match keeps int.MaxValue and so gives
		// int.MaxValue / 100, which SortNLIST can still scale by 100 without overflow; a
		// negative result maps to int.MaxValue.
		return (iDeviation >= 0) ? iDeviation / 100 : int.MaxValue;
	}

	//-----------------------------------------------------------------
	//

	private void Clean()
	{
		// Releases native data held by earlier matches before their collection is replaced.
		if(_oMatchCollection != null)
			foreach(Match m in _oMatchCollection)
				m.Clean(); // Data decendants, e.g. SegmentCollection indizes, cached REs
	}
	
	//-------------------------

	internal static void CompOptionsToData(Options oOptions, Data oData)
	{
		if(oOptions.IgnoreCase)
			oData.CreateChildBool("NoCase", true);
		if(oOptions.MultiLine)
			oData.CreateChildBool("MultiLine", true);
		if(oOptions.SingleLine)
			oData.CreateChildBool("SingleLine", true);
		if(oOptions.IgnorePatternWhitespace)
			oData.CreateChildBool("Comments", true);
		if(oOptions.IgnoreInputWhitespace)
			oData.CreateChildBool("IgnoreSpace", true);
		if(oOptions.ExpandUmlauts)
			oData.CreateChildBool("ExpandUml", true);
		if(oOptions.DotNetWordBoundaries)
			oData.CreateChildBool("DotNetWordBounds", true);
		if(oOptions.UseCounters)
			oData.CreateChildBool("UseCounters", true);
		if(oOptions.Verbatim)
			oData.CreateChildBool("Verbatim", true);
		if(oOptions.MultiCharReplacements != null)
			foreach(string s in oOptions.MultiCharReplacements)
				oData.CreateChildStr("ExpandDict", s);
	}
	
	//-------------------------

	private static bool CheckItOptions(Options oOptions)
	{
		// Returns true if any iterator option differs from its neutral value; ItOptionsToData with
		// bCheck then skips writing an empty RexpItPar node.
		if(oOptions.WithinLine)
			return true;
		if(oOptions.WithinPage)
			return true;
		if(oOptions.MaxGapSize > 0)
			return true;
		if(oOptions.CutRegion)
			return true;
		if(oOptions.PreferDistOverLength)
			return true;
		if(!CharSet.IsEmpty(oOptions.IgnoreInputCharacters))
			return true;
		if(oOptions.IgnoreInputWhitespace)
			return true;
		if(!CharSet.IsEmpty(oOptions.AdditionalNonWordCharacters))
			return true;
		if(!CharSet.IsEmpty(oOptions.AdditionalWordCharacters))
			return true;
		if(!CharSet.IsEmpty(oOptions.TrimLeft))
			return true;
		if(!CharSet.IsEmpty(oOptions.TrimRight))
			return true;
		if(oOptions.TextBeg > 0)
			return true;
		if(oOptions.TextLength > 0)
			return true;

		if(oOptions.MaxDeviation != null && oOptions.MaxDeviation._iGlb != 0)
			return true;
		if(oOptions.Region != null && !oOptions.Region.IsTrivial())
			return true;
		if(oOptions.HasReplacements)
			return true;
		return false;
	}
	
	//-------------------------

	internal static void ItOptionsToData(Options oOptions, Data oData, bool bCheck)
	{
		// OptionsToData passes bCheck false, so the node is always written for matching.
		if(bCheck && !CheckItOptions(oOptions))
			return;

		oData.SetToNewSucc("RexpItPar");
		if(oOptions != null && oOptions.DebugFlags != 0)
			oData.CreateChildInt("DebugFlags", oOptions.DebugFlags);
		if(oOptions.MatchAll)
			oData.CreateChildBool("All", true);
		if(oOptions.WithinLine)
			oData.CreateChildBool("WithinLine", true);
		else if(oOptions.WithinPage)
			oData.CreateChildBool("WithinPage", true);
		if(oOptions.MaxGapSize > 0)
			oData.CreateChildInt("MaxAbsGapSize", oOptions.MaxGapSize);
		if(oOptions.PreferDistOverLength)
			oData.CreateChildBool("CmpByDist", true);
		if(!CharSet.IsEmpty(oOptions.IgnoreInputCharacters))
			oData.CreateChildStr("SkipTxt", oOptions.IgnoreInputCharacters);
		if(oOptions.IgnoreInputWhitespace)
			oData.CreateChildInt("SkipSepTxt", (int) WhiteCharAction.SkipSep | (int) WhiteCharAction.LeaveLftGrp);
		if(!CharSet.IsEmpty(oOptions.AdditionalNonWordCharacters ))
			oData.CreateChildStr("WordSep", oOptions.AdditionalNonWordCharacters);
		if(!CharSet.IsEmpty(oOptions.AdditionalWordCharacters))
			oData.CreateChildStr("WordChars", oOptions.AdditionalWordCharacters);
		if(!CharSet.IsEmpty(oOptions.TrimLeft))
			oData.CreateChildStr("TrimLeft", oOptions.TrimLeft);
		if(!CharSet.IsEmpty(oOptions.TrimRight))
			oData.CreateChildStr("TrimRight", oOptions.TrimRight);
		if(oOptions.TextBeg > 0)
			oData.CreateChildInt("TxtBeg", oOptions.TextBeg);
		else
			oOptions.TextBeg = 0; // for safety, only set if needed (not virgin!)
		if(oOptions.CutRegion)
			oData.CreateChildBool("RegionFtxt", true);
		if(oOptions.TextLength > 0)
			oData.CreateChildInt("TxtEnd", oOptions.TextBeg + oOptions.TextLength);

		if(oOptions.MaxDeviation != null)
			oOptions.MaxDeviation.DumpCfg(oData);
		if(oOptions.Region != null)
			oOptions.Region.DumpCfg(oData);

		oData.SetToPred();

		if(oOptions.HasReplacements)
		{
			oData.SetToNewSucc("TxtPar");
			if(oOptions.Replacements.AddStandard)
				oData.CreateChildInt("ExpandStdClass", 
						(int) StdClassExpansion.Digits |
						(int) StdClassExpansion.LeftRight);
			foreach(string s in oOptions.Replacements.GetList())
				oData.CreateChildStr("Replacement", s);
			oData.SetToPred();
		}
	}

	//-------------------------

	private static void OptionsToData(Options oOptions, Data oData)
	{
		oData.Init();
		ItOptionsToData(oOptions, oData, false);
	}
	
	//-------------------------

	internal static RexpCompileOpts ExtractOptions(Options oOptions)
	{
		RexpCompileOpts iOpts = 0;
		if(oOptions.IgnoreCase)
			iOpts |= RexpCompileOpts.NoCase;
		if(oOptions.MultiLine)
			iOpts |= RexpCompileOpts.MultiLine;
		if(oOptions.SingleLine)
			iOpts |= RexpCompileOpts.SingleLine;
		if(oOptions.IgnorePatternWhitespace)
			iOpts |= RexpCompileOpts.Comments;
		if(oOptions.IgnoreInputWhitespace)
			iOpts |= RexpCompileOpts.IgnoreSpace;
		if(oOptions.ExpandUmlauts)
			iOpts |= RexpCompileOpts.ExpandUml;
		if(oOptions.DotNetWordBoundaries)
			iOpts |= RexpCompileOpts.DotNetWordBounds;
		if(oOptions.UseCounters)
			iOpts |= RexpCompileOpts.UseCounters;
		if(oOptions.Verbatim)
			iOpts |= RexpCompileOpts.Verbatim;
		if(oOptions.DebugRexp)
			iOpts |= RexpCompileOpts.Debug;

		// Only the listed Boundary values add a flag; any other value leaves that side
		// unconstrained.
		if(oOptions.Boundaries.Start == Boundary.WithSegment)
			iOpts |= RexpCompileOpts.WithLin;
		else if(oOptions.Boundaries.Start == Boundary.WithWord)
			iOpts |= RexpCompileOpts.WithWord;
		else if(oOptions.Boundaries.Start == Boundary.WithInput)
			iOpts |= RexpCompileOpts.WithTran;
		else if(oOptions.Boundaries.Start == Boundary.AtSeparator)
			iOpts |= RexpCompileOpts.AtSep;

		if(oOptions.Boundaries.Stop == Boundary.WithSegment)
			iOpts |= RexpCompileOpts.WithLinEnd;
		else if(oOptions.Boundaries.Stop == Boundary.WithWord)
			iOpts |= RexpCompileOpts.WithWordEnd;
		else if(oOptions.Boundaries.Stop == Boundary.WithInput)
			iOpts |= RexpCompileOpts.WithTranEnd;
		else if(oOptions.Boundaries.Stop == Boundary.AtSeparator)
			iOpts |= RexpCompileOpts.AtSepEnd;

		return iOpts;
	}

	//-------------------------

	internal static string CompCfg(Options oOptions)
	{
		// Null when there are no multi-character replacements, which also keeps Compile's cache
		// comparison simple.
		if(oOptions == null || oOptions.MultiCharReplacements == null || oOptions.MultiCharReplacements.Length == 0)
			return null;
		string sCompCfg;
		using(Data oData = new Data())
		{
			foreach(string s in oOptions.MultiCharReplacements)
				oData.CreateChildStr("ExpandDict", s);
			sCompCfg = oData.ToString();
		}
		return sCompCfg;
	}

	//-------------------------


	private string[] GetGroupNames()
	{
		int iCount = _oRexp0.GroupCount();
		List<string> oList = new List<string>(iCount);
		for(int i = 0; i < iCount; i++)
		{
			string s = _oRexp0.GroupName(i);
			// Unnamed groups are left out, so array positions need not equal group numbers.
			if(!string.IsNullOrEmpty(s)) // empty name is not allowed by this API
				oList.Add(s);
		}
		return oList.ToArray();
	}

	//---------------------------------------------------------------------------

}// class

}// namespace
