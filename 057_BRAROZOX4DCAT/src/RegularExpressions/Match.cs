// Classes of the CAT library that its files use but that exist nowhere in the repository, written from their callers:
// the result of a fuzzy regular expression (Regex.Matches): a match, its groups and their captures, each a piece of
// the free text with its deviation and the text as corrected to fit the pattern.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.RegularExpressions
{
	/// <summary>One piece of text a group of the pattern took.</summary>
	public class Capture : FreeText.SubText
	{
		internal MatchInfo _oMatchInfo;

		internal Capture(FreeText.FreeText oFreeText, MatchInfo oMatchInfo)
			: base(oFreeText, oMatchInfo.Beg, oMatchInfo.End)
		{
			_oMatchInfo = oMatchInfo;
		}

		/// <summary>Position of the capture in the free text.</summary>
		public int Index { get { return Beg; } }
		/// <summary>Errors of the match (1.0 per character replaced, left out or added).</summary>
		public double Deviation { get { return _oMatchInfo.Deviation; } }
		/// <summary>The text as corrected to fit the pattern.</summary>
		public string Correction { get { return _oMatchInfo.Correction; } }
	}

	public class CaptureCollection : ReadOnlyCollection<Capture>
	{
		internal CaptureCollection(IList<Capture> oList) : base(oList) { }
	}

	/// <summary>A group of the pattern: its last capture, and all of them.</summary>
	public class Group : Capture
	{
		private readonly List<Capture> _oCaptures = new List<Capture>();

		internal Group(FreeText.FreeText oFreeText, MatchInfo oLast, IEnumerable<MatchInfo> oCaptures, int iNumber, string sName)
			: base(oFreeText, oLast ?? new MatchInfo())
		{
			Number = iNumber;
			Name = sName;
			if (oCaptures != null)
				foreach (MatchInfo m in oCaptures) _oCaptures.Add(new Capture(oFreeText, m));
		}

		/// <summary>The number of the group in the pattern (0 = the whole match).</summary>
		public int Number { get; private set; }
		/// <summary>The group's name; empty for a group without one.</summary>
		public string Name { get; private set; }
		public bool Success { get { return _oCaptures.Count > 0; } }
		public CaptureCollection Captures { get { return new CaptureCollection(_oCaptures); } }
	}

	public class GroupCollection : ReadOnlyCollection<Group>
	{
		internal GroupCollection(IList<Group> oList) : base(oList) { }

		/// <summary>The group of that name (null when there is none).</summary>
		public Group this[string sName]
		{
			get
			{
				foreach (Group g in this) if (g.Name == sName) return g;
				return null;
			}
		}
	}

	/// <summary>One match of a regular expression in a free text.</summary>
	public class Match : Group
	{
		private readonly FreeText.FreeText _oText;
		private List<Group> _oGroups;

		internal Match(Regex oRegex, MatchInfo oMatchInfo) : this(oRegex, oMatchInfo, false) { }

		/// <summary>With bExplicitCapture, only named groups capture.</summary>
		internal Match(Regex oRegex, MatchInfo oMatchInfo, bool bExplicitCapture)
			: base(oRegex._Text, oMatchInfo, new[] { oMatchInfo }, 0, "")
		{
			_oText = oRegex._Text;
			_oGroups = new List<Group> { this };
			string[] oNames = oMatchInfo.Groups.Count > 1 ? GroupNamesOf(oRegex) : new string[0];
			for (int i = 1; i < oMatchInfo.Groups.Count && i < oNames.Length; i++)
			{
				if (bExplicitCapture && string.IsNullOrEmpty(oNames[i])) continue;
				List<MatchInfo> c = oMatchInfo.Groups[i];
				_oGroups.Add(new Group(_oText, c.Count > 0 ? c[c.Count - 1] : null, c, i, oNames[i]));
			}
		}

		private static string[] GroupNamesOf(Regex oRegex)
		{
			int n = oRegex._oRexp0.GroupCount();
			string[] a = new string[n];
			for (int i = 0; i < n; i++) a[i] = oRegex._oRexp0.GroupName(i);
			return a;
		}

		internal FreeText.FreeText _Text { get { return _oText; } }
		/// <summary>Position of the match in the free text.</summary>
		public new int Index { get { return CharIndex; } }
		public GroupCollection Groups { get { return new GroupCollection(_oGroups ?? new List<Group>()); } }

		/// <summary>Drops the groups (the match itself stays readable).</summary>
		internal void Clean()
		{
			_oGroups = new List<Group> { this };
		}
	}
}
