using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
	/// <summary>
	/// Match parameters of a search field: the regular expression a candidate must fit, the master-data
	/// table and column it is looked up in, and how candidate text is trimmed, split and merged first.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("741B5C8C-504F-4566-8F9F-37F9D11BC1AD")]
	[ComDefaultInterface(typeof(_CMatchParams))]
	public class CMatchParams : IDClass, _CMatchParams
	{
		private CExtLateFunc mCandidateCheckFunc = new CExtLateFunc();
		private CExtLateFunc mPreFormatFunc = new CExtLateFunc();

		public event PreFormatEventHandler PreFormatEvent;
		public event CandidateCheckEventHandler CandidateCheckEvent;

		public CMatchParams()
		{
			RegExp = ""; bNoCase = true; Table = ""; Column = ""; ColumnNList = ""; FilterColumn = ""; FilterField = "";
			PreFormatExp = ""; ResultColumn = ""; TrimChars = ""; SplitChars = ""; MergeChar = ""; ExcludeFields = "";
		}

		/// <summary>
		/// A copy of all settings; the late-bound functions and the event handlers are shared with the copy.
		/// </summary>
		public CMatchParams Clone()
		{
			CMatchParams c = (CMatchParams)MemberwiseClone();
			c.ID = ++GlobalID;
			c.mCandidateCheckFunc = new CExtLateFunc { ExtFunc = mCandidateCheckFunc.ExtFunc };
			c.mPreFormatFunc = new CExtLateFunc { ExtFunc = mPreFormatFunc.ExtFunc };
			return c;
		}

		public object CandidateCheckFunc
		{
			internal get { return mCandidateCheckFunc.ExtFunc; }
			set { mCandidateCheckFunc.ExtFunc = value; }
		}

		public object PreFormatFunc
		{
			internal get { return mPreFormatFunc.ExtFunc; }
			set { mPreFormatFunc.ExtFunc = value; }
		}

		internal bool ExecCandidateCheckFunc(string Candidate) { return mCandidateCheckFunc.CandidateCheckFunc(Candidate); }

		internal string ExecPreFormatFunc(string Value) { return mPreFormatFunc.PreFormatFunc(Value); }

		/// <summary>
		/// True when a handler set the formatted string; it is then returned in FormatedString.
		/// </summary>
		internal bool FirePreFormatEvent(string Inputstring, ref string FormatedString)
		{
			if (PreFormatEvent == null) return false;
			PreFormatArgs Args = new PreFormatArgs(Inputstring);
			PreFormatEvent(null, Args);
			if (!Args.m_Changed) return false;
			FormatedString = Args.FormatedString;
			return true;
		}

		/// <summary>
		/// True when a handler decided on the candidate; its decision is returned in Result.
		/// </summary>
		internal bool FireCandidateCheckEvent(string Candidate, ref bool Result)
		{
			if (CandidateCheckEvent == null) return false;
			CandidateCheckArgs Args = new CandidateCheckArgs(Candidate);
			CandidateCheckEvent(null, Args);
			if (!Args.m_Changed) return false;
			Result = Args.Result;
			return true;
		}

		public string RegExp { get; set; }
		public bool bNoCase { get; set; }
		public string Table { get; set; }
		public string Column { get; set; }
		public string ColumnNList { get; set; }
		public string FilterColumn { get; set; }
		public string FilterField { get; set; }
		public int MatchMode { get; set; }
		public string PreFormatExp { get; set; }
		public string ResultColumn { get; set; }
		public bool bIgnoreLeadingZeros { get; set; }
		public string TrimChars { get; set; }
		public bool bTrimLeft { get; set; }
		public bool bTrimRight { get; set; }
		public bool bTrimOnMerge { get; set; }
		public string SplitChars { get; set; }
		public int MergeLength { get; set; }
		public string MergeChar { get; set; }
		public bool bMergeFarSegments { get; set; }
		public string ExcludeFields { get; set; }
	}
}
