namespace BRAROZO.X4D.CAT.Extended
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	
	using BRAROZO.X4D.CAT.FreeText;
	using BRAROZO.X4D.CAT.Internal;
	
	using Region = BRAROZO.X4D.CAT.FreeText.Region;
	
	/// <summary>
	/// Defines how to match dates within free-text.
	/// </summary>
	public class DateSearch
	{
		// At 2012-06-26, decides wheter we are going to use out predefined
		// boundary regular expressions or not.
		private bool _bUseDefaultBoundRexp = true;
		// At 2012-06-26, decides wheter we are going to use out predefined
		// separator regular expressions or not.
		private bool _bUseDefaultSepRexp = true;
		// At 2012-06-26, decides wheter we are going to use out predefined
		// month names or not.
		private bool _bUseDefaultMonths = true;
		
		/// <summary>
		/// Gets the internal configuration, including custom regular expressions and all parameters.
		/// This option is to be used for logging purposes.
		/// </summary>
		/// <returns>A string with the serialized configuration.</returns>
		public string GetConfiguration()
		{
			return WriteToXML();
		}
		
		/// <summary>
		/// Sets the internal configuration, including custom regular expressions and all parameters.
		/// This option is to be used when configuration is to be read from an sister application.
		/// </summary>
		/// <param name="sXML">An string with the serialized configuration.</param>
		public void SetConfiguration(string sXML)
		{
			LoadFromXML(sXML);
		}
		
		/// <summary>
		/// String boundaries in free-text are a very important functionality.
		/// This property allows users to define is to use or not to use
		/// pre-defined regular expressions for text bounddaries.
		/// </summary>
		public bool UseDefaultBoundaries
		{
			get
			{
				return _bUseDefaultBoundRexp;
			}
			set
			{
				_bUseDefaultBoundRexp = value;
			}
		}
		
		/// <summary>
		/// String separators are in free-text a very important functionality.
		/// This property allows users to define is to use or not to use
		/// pre-defined regular expressions for text bounddaries.
		/// </summary>
		public bool UseDefaultSeparators
		{
			get
			{
				return _bUseDefaultSepRexp;
			}
			set
			{
				_bUseDefaultSepRexp = value;
			}
		}
		
		/// <summary>
		/// If set to <see langword="true"/>, monthly names are generated during initialization by <see cref="BRAROZO.X4D.CAT.CatIndexingLib"/>.
		/// Otherwise, no pre-defined monthly names are generated and we must provide them.
		/// </summary>
		public bool UseDefaultMonthNames
		{
			get
			{
				return _bUseDefaultMonths;
			}
			set
			{
				_bUseDefaultMonths = value;
			}
		}
		
		// At 2012-06-26, decides wheter we are going to allow dates
		// without separators or not.
		internal bool _bDebugCfg = false; // if to debug configution with an output console
		internal int _iTxtBeg = 0; // if to search for a date only the first N characters
		internal int _iTxtEnd = 0; // if to search for a datae only the last N characters
		private bool _bAllowNoSepD = true;
		private bool _bAllowNoSepN = true;
		private bool _bDocDateOnly = false; // if to search for a date only near the beginning
		private int _iYearShift = 0; // shifting dates years
		private int _iMinDate = 0; // minimum date to accept
		private int _iMaxDate = 0; // maximum date to accept 
		private string _sRefDate = null; // reference date: "yyyy-MM-dd"
		private DateOrdering _eDateOrdering = DateOrdering.All; // default behavior
		private List<string>[] _oMonthList = new List<string>[12];	// array of months names
		private Boundaries _oBounds = null; // words boundaries specific custommized for text ecognition
		private Separators _oSeps = null; // word separators specific custommized for text ecognition
		private Replacements _oRepl = null; // words replacement specific custommized for text ecognition
		
		/// <summary>
		/// If set to <see langword="true"/>, all date searches will be set to accept
		/// dates that are separed exclusively by spaces.
		/// That is: insert "otherwise" regular expressions "\d+" and "\b\w+\b" separators.
		/// </summary>
		public bool AllowNoDigitalSeparator
		{
			get
			{
				return _bAllowNoSepD;
			}
			set
			{
				_bAllowNoSepD = value;
			}
		}
		
		/// <summary>
		/// if dates in text have no separators, force separation between digits and words.
		/// <para>Suppose input text "I was born on DecApril31 1945".
		///		Adding insert "otherwise" separator regular expressions (\d+ and \b\w+\b),
		///		expression "Dec" can be found "between" "DecApril31".
		///		This can be usefull, but also often implies unwanted matching.
		///</para>
		/// </summary>
		public bool AllowNoNameSeparator
		{
			get
			{
				return _bAllowNoSepN;
			}
			set
			{
				_bAllowNoSepN = value;
			}
		}
		
		/// <summary>
		/// If set to <see langword="true"/>, searches ignoring the left doccument boundary.
		/// Therefore, this tyoe of search is suitable for documents where dates are found
		/// only near docmuent beginning.
		/// </summary>
		public bool DocumentDateOnly
		{
			get
			{
				return _bDocDateOnly;
			}
			set
			{
				_bDocDateOnly = value;
			}
		}
		
		/// <summary>
		/// Defines how the date order (day, month, year) should be
		/// interpreted during searvh.
		/// </summary>
		public DateOrdering DateOrdering
		{
			get
			{
				return _eDateOrdering;
			}
			set
			{
				_eDateOrdering = value;
			}
		}
		
		/// <summary>
		/// Adds a fixed increment to all dates found.
		/// <para>Can be useful for dates without years, should assume the year before
		/// the one found in the header.
		///</para>
		/// </summary>
		public int YearShift
		{
			get
			{
				return _iYearShift;
			}
			set
			{
				_iYearShift = value;
			}
		}
		
		/// <summary>
		/// This number (in days) denotes the minimum distance between a date found and the reference date.
		/// Only dates after this distance in the future of reference date will be found.
		/// Setting to <see langword="0"/>, assumed the same date as the reference date, that is, today.
		/// Negative values allow dates in the past of the reference date to be found.
		/// By default, assumes <see langword="0"/>, meaning that searc is limited to today and future.
		/// </summary>
		public int TimeSpanMinimum
		{
			get
			{
				return _iMinDate;
			}
			set
			{
				_iMinDate = value;
			}
		}
		
		/// <summary>
		/// This number (in days) denotes the maximum distance between a date found and the reference date.
		/// Only dates before this distance in the future of reference date will be found.
		/// Setting to <see langword="0"/> sets no maximum: later dates are not limited.
		/// By default, assumes <see langword="0"/>, meaning that search is unlimited.
		/// </summary>
		public int TimeSpanMaximum
		{
			get
			{
				return _iMaxDate;
			}
			set
			{
				_iMaxDate = value;
			}
		}
		
		/// <summary>
		/// This string, format "yyyy-MM-dd", defines an alternative reference date for date search.
		/// By default this reference date is the moment when search starts (today).
		/// </summary>
		public string ReferenceDate
		{
			get
			{
				if (_sRefDate != null)
				{
					return _sRefDate;
				}
				return "";
			}
			set
			{
				// Null and empty both clear the reference date; the getter returns "" instead of
				// null, so callers never see null.
				_sRefDate = (string.IsNullOrEmpty(value)) ? null : value;
			}
		}
		
		/// <summary>
		/// Name lists for months. Each string is paired with the corresponding positive number of the month.
		///	Property <see cref="UseDefaultMonthNames"/> determines if default month names are to be loaded.
		///	Beware that month names should be defined in English .
		/// </summary>
		public List<string>[] MonthNames
		{
			get
			{
				// Fills null month slots with empty lists so callers can add names without null
				// checks; a list set with other than 12 slots keeps its length.
				GrantMonths();
				
				return _oMonthList;
			}
			set
			{
				_oMonthList = value;
			}
		}
		
		/// <summary>
		/// For searching, this allows replacements of "critical words" by "permanent equavalences".
		///	<para>For instance. instead of "1st, 2nd, 3rd, 4th, 5th, 6th, 7th, 8th, 9th, 0th",
		///		one might of the terms re replaced simply by "st, dn, 3rd, 4th, th".
		///		As a consecquence, "st" may belong to the words set since it will occur frequently.
		///		Note that a correspondent replacement must be included in <see cref="BRAROZO.X4D.CAT.RexpIterator"/>.
		///		Another replacement example would be to replace "December" by "dec", keeping it in the words set
		///		such that many similar but different words may be identified by their replacement "dec".
		///	</para>
		/// <para>Another exmaple, remind that <see cref="BRAROZO.X4D.CAT.RexpIteratorPars::ExpandSpaces"/>
		///		decides wheter whitespaces are to be expanded or condensed.
		///		For whitespaces, rather than using this property <see cref="Replacements"/>,
		///		we should use the configuration given by <see cref="BRAROZO.X4D.CAT.RexpIteratorPars::ExpandSpaces"/>.
		///	</para>
		/// <para>For date search, an example of this concept follows. we may give to
		///		<see cref="Replacements"/> a list of "replacement" strings, each with format "'%C%' --&gt; '%W%'".
		///		We arde not limitted to expression "EXPTYPE"; in fact, expression "MINTYPE" is also valid for this purpose.
		///		Here, %W% denotes a word that can be included within the words set.
		///		And %C% denotes a class of words to be replaced.
		///		In fact, class "%C%" can include words that should not be used in the words set at all.
		///		Two examples are "%C%=NUM --&gt; %W%=Zero; %C%=BOUNDARIES --&gt; <see langword="null"/>".
		///		For other applications (i.e. miner), <see langword="null"/> word "%W%" may be used instead to replace
		///		the empty string.
		///		By doing this, dates defined by strings before (After) boundaries are not to be discarded even
		///		if they fall outside the layout region of whitespace separated words.
		/// 	</para>
		/// <para>Another example, bilingual doccuments.
		///		Suppose the doccument keeps repeating the same informatiion in two languages for eacch line.
		///		This tucnky bit must be discarded since it implies dates to occur twice in the doccument,
		///		even if only in two lines.
		///		Then it makes sense to replace "BOUNDARIES --&gt; Null" as one of the other potential rexps.
		///		That will make the two lines of the bilingual graph to look like as if they layed in the same line (of words).
		///	</para>
		/// <para>Hence, for searching dates, the definition of <see cref="Replacements"/> might go as follows:
		///		A dependable class is like "PURESYMB=&apos;MONTH\s*\d{0,nd}XXXXXXX,+\d\d\d\d'\s*-&gt;\s*'MONTH\{2}XXXXXXX\'".
		///		Note that <see cref="Replacements"/> will ignore doccument text blocks in the same line.
		///	</para>
		/// <para>In order to include language names (see tRetl module, &apos;uVLid.i&apos; file) within replacement expressions, one should
		///		replace word boundaries or token separators by global spaces before performing replacements.
		///		This avoids wrongful interpretation of word "mar", which is a word in a number of languages,
		///		to appear withjin terms like "remarkable" or "Herzenmarkt".
		///	</para>
		/// <para>Another possble replacement expression could do the follwoing: "BOUNDARIES=""-&gt;NULL;BOUNDARIES='\w+\.'-&gt;NULL".
		///		Note, however, that such expression wiper out eventual dates following these boundaries.
		///	</para>
		///	<para>By default, <see cref="Replacements"/> is set empty.</para>
		/// </summary>
		public Replacements Replacements
		{
			get
			{
				return _oRepl;
			}
			set
			{
				_oRepl = value;
			}
		}
		
		/// <summary>
		/// Region of searching within doccument images.
		/// If set to <see langword="null"/>, the entire input document is included for searching.
		/// <para>Note that there are two types of regions:
		///		including (<see cref="FreeText.Region::Args::Kind::SetOn"/>), in production;
		///		excluding (<see cref="FreeText.Region::Args::Kind::SetOff"/>), not in production.
		///		By default, the the entire document area is included, and all regions are excluded.
		///		Suppose regions including rectangles X0; and excluding rectangles X’1, X’2,…, X’n,
		///		spanning the same graphic area.
		///		Default region is composed by rectanges Y0, Y1, …, Yn,
		///		where Yi = Xi AND X’i, for i in 0, 1, 2, …, n ;
		///	</para>
		/// </summary>
		public Region Region { get; set; }
		
		/// <summary>
		/// Boundaries (separators) are expressions are symbols that break continuity between words (characters).
		///	<para>They work as filters to prevent "fragments of words" to figture as words unintentionally.
		///		Say one is looking for expression "dec", signifying "December", one is able to define
		///		boundary "Nov" such that "[^Nov]dec[^edlg]..." will match "November" and "decemberr",
		///		otherwise are. Default boundary expressions were created on purpose based on empyrical observations.
		///	</para>
		/// </summary>
		public Boundaries Boundaries
		{
			get
			{
				// Created lazily so the getter never returns null, while the field stays null
				// until used, which keeps an unused set out of the written configuration.
				if (_oBounds == null)
				{
					_oBounds = new Boundaries();
				}
				return _oBounds;
			}
			set
			{
				_oBounds = value;
			}
		}
		
		/// <summary>
		/// Separators are expressions are symbols that break continuity between words (characters).
		///	<para>They are useful if one is performing a search of other entities than words, such as dates, names, companies, etc...
		///		Say, if will be searching for dates, one will need strings including: "/", ".", "-", spaces, etc.
		///		Therefore, default dates include "&apos;(([.,]hn)|\s|nd of)' in their list of default expressions.
		///		Note that "nd of" can be denote by a pure word; but we use the fact that 2nd is frequently allocated within dates.
		///	</para>
		/// </summary>
		public Separators Separators
		{
			get
			{
				// Created lazily like Boundaries, for the same reason.
				if (_oSeps == null)
				{
					_oSeps = new Separators();
				}
				return _oSeps;
			}
			set
			{
				_oSeps = value;
			}
		}
		
		/// <summary>
		/// Standard constructor.
		/// </summary>
		public DateSearch()
		{
			// default replacements
			_oRepl = new Replacements();
			// A new search starts with the standard replacement classes turned on.
			_oRepl.AddStandard = true;
		}
		
		/// <summary>
		/// Executes search after pre-definitions in object <see cref="DateSearch"/>.
		/// In order to implement more personal functionality, users must set more properties
		/// of object <see cref="DateSearch"/>.
		/// </summary>
		/// <param name="oFreeText">
		/// A <see cref="FreeText"/> object containing text image.
		/// </param>
		/// <returns>
		/// A <see cref="CaptureCollection"/> encapsulating a list of results.
		/// </returns>
		public CaptureCollection Match(FreeText oFreeText)
		{
			return Exec(oFreeText);
		}

		// execution of matching date search
		private CaptureCollection Exec(FreeText oFreeText)
		{
			List<Capture> oDatesList = new List<Capture>();
			using (Data oDataIn = new Data())
			{
				using (MatchInfoArr oDatesInfo = new MatchInfoArr())
				{
					WriteData(oDataIn);
					if (_bDebugCfg)
					{
						Msg.Prt(oDataIn.ToString());
					}
					// document captures only dates near document header
					string sDocMax = null;
					if (_bDocDateOnly)
					{
						DateTime dtNow = DateTime.Now;
						// Builds today's date as "yyyy-MM-dd" with zero padding, so a plain
						// ordinal string comparison orders dates correctly; a year below 1000 is
						// padded too, as in "0987".
						sDocMax = string.Format("{0,4:#0000}-{1,2:#00}-{2,2:#00}", dtNow.Year, dtNow.Month, dtNow.Day);
					}
					// The engine returns date strings and match infos in parallel; index j pairs a
					// date with its position and distance.
					string[] sDates = oFreeText._oFtxt.SearchDates(oDataIn, oDatesInfo);
					for (int j = 0; j < sDates.Length; j++)
					{
						// Stops at the shorter of the two arrays so that an unpaired date is never
						// read past the end of the info array.
						if (j >= oDatesInfo.Length)
							break;
						string sDate = sDates[j];
						BRAROZO.X4D.CAT.Internal.MatchInfo oInfo = oDatesInfo.Get(j);
						Capture oDate = new Capture(oFreeText, oInfo.Beg, oInfo.End);
						// Confidence is 100 minus the match distance, so a distance of 15 gives 85
						// and a distance above 100 gives a negative value.
						oDate._iProb = 100 - oInfo.Dist; // NOTA BENE
						oDate._sResult = sDate;
						
						// With DocumentDateOnly the list holds at most one capture: the latest
						// date that is not after today.
						if (sDocMax != null) // document date closest to the beginning
						{
							// Dates after today are dropped; this relies on both strings sharing
							// the "yyyy-MM-dd" form.
							if (sDate.CompareTo(sDocMax) > 0)
							{
								continue;
							}
							else if (oDatesList.Count > 0)
							{
								int iResult = sDate.CompareTo(oDatesList[0]._sResult); // minimum
								// Keeps the stored capture when the new date is earlier, or when
								// it is equal and the stored confidence is at least as high, so a
								// tie goes to the higher confidence and then to the first found.
								if ((iResult < 0) || ((iResult <= 0) && (oDatesList[0]._iProb >= oDate._iProb)))
								{
									continue;
								}
								// Replaces in place rather than adding, which keeps the
								// single-entry rule.
								oDatesList[0] = oDate;
								continue;
							}
						}
						// Without DocumentDateOnly every paired match is kept in engine order; the
						// first match in DocumentDateOnly mode also lands here.
						oDatesList.Add(oDate);
					}
				}
			}
			return new CaptureCollection(oDatesList);
		}
		
		internal DateSearch Clone()
		{
			DateSearch oCpy = new DateSearch();
			oCpy._bUseDefaultBoundRexp = _bUseDefaultBoundRexp;
			oCpy._bUseDefaultSepRexp = _bUseDefaultSepRexp;
			oCpy._bUseDefaultMonths = _bUseDefaultMonths;
			oCpy._bAllowNoSepD = _bAllowNoSepD;
			oCpy._bAllowNoSepN = _bAllowNoSepN;
			oCpy._bDocDateOnly = _bDocDateOnly;
			oCpy._iYearShift = _iYearShift;
			oCpy._iTxtBeg = _iTxtBeg;
			oCpy._iTxtEnd = _iTxtEnd;
			// Region is copied through its static Copy, so the clone does not share the instance.
			oCpy.Region = Region.Copy(Region);
			oCpy._eDateOrdering = _eDateOrdering;
			// Month lists are copied name by name so edits on the clone do not reach this object;
			// null slots stay null.
			for (int i = 0; i < 12; i++)
			{
				if (_oMonthList[i] == null)
					continue;
				oCpy._oMonthList[i] = new List<string>();
				foreach (string sMonth in _oMonthList[i])
				{
					oCpy._oMonthList[i].Add(sMonth);
				}
			}
			oCpy._sRefDate = _sRefDate;
			oCpy._iMinDate = _iMinDate;
			oCpy._iMaxDate = _iMaxDate;
			// Sets are copied with their static Copy methods, including when the field is null.
			oCpy._oBounds = Boundaries.Copy(_oBounds);
			oCpy._oSeps = Separators.Copy(_oSeps);
			oCpy._oRepl = Replacements.Copy(_oRepl);
			return oCpy;
		}
		
		internal void DebugCfg()
		{
			using (Data oDataIn = new Data())
			{
				WriteData(oDataIn);
				Msg.Prt("");
				Msg.Prt(oDataIn.ToString());
			}
		}
		
		// Reads the names under a "Months" node into a new month list; without that node the
		// list stays as it is.
		private void ReadMonths(Data oData)
		{
			if (!oData.SetToSucc("Months"))
				return;
			_oMonthList = new List<string>[12];
			for (int i = 0; i < 12; i++)
			{
				_oMonthList[i] = new List<string>();
				string sChildName = string.Format("Month_{0,2:00}", i + 1);
				int[] iMonths = oData.GetNamedSuccArr(sChildName);
				foreach (int iMonth in iMonths)
				{
					oData.SetToNode(iMonth);
					string sMonth = oData.GetValStr();
					oData.SetToPred();
					if (!string.IsNullOrEmpty(sMonth))
					{
						_oMonthList[i].Add(sMonth);
					}
				}
				// A month with no non-empty names goes back to null so WriteMonths and Clone
				// treat it as unset.
				if (_oMonthList[i].Count == 0)
				{
					_oMonthList[i] = null;
				}
			}
			oData.SetToPred();
		}

		private void WriteMonths(Data oData)
		{
			// The "Months" section is written only when at least one month has a name, so an
			// all-empty list leaves no trace.
			bool bRtrn = false;
			for (int i = 0; i < 12; i++)
			{
				List<string> oMonths = _oMonthList[i];
				if ((oMonths != null) && (oMonths.Count > 0))
				{
					bRtrn = true;
					break;
				}
			}
			if (!bRtrn)
				return;
			
			oData.SetToNewSucc("Months");
			for (int i = 0; i < 12; i++)
			{
				List<string> oMonths = _oMonthList[i];
				if ((oMonths == null) || (oMonths.Count == 0))
					continue;
				// Month index 0 becomes "Month_01"; LoadFromXML reads the same names.
				string sChildName = string.Format("Month_{0,2:00}", i + 1);
				foreach (string sMonth in oMonths)
				{
					oData.CreateChildStr(sChildName, sMonth);
				}
			}
			oData.SetToPred();
		}
		
		/// <summary>
		/// True only when every bit of iOpt is set in iOpts, so a combined flag needs all of its
		/// parts.
		/// </summary>
		private static bool Test(DateOrdering iOpts, DateOrdering iOpt)
		{
			return ((iOpts & iOpt) == iOpt);
		}

		internal void ReadData(Data oData)
		{
			_bAllowNoSepN = oData.GetChildValBool("AllowNoSepName", _bAllowNoSepN);
			_bUseDefaultMonths = oData.GetChildValBool("UseDefaultMonths", _bUseDefaultMonths);
			_iYearShift = oData.GetChildValInt("YearShift", _iYearShift);
			// Ordering restarts from All and each stored name is ORed in.
			_eDateOrdering = DateOrdering.All;
			int[] iDates = oData.GetNamedSuccArr("DateOrdering");
			// The current node is remembered because SetToNode moves the cursor; it is restored
			// after the loop.
			int iThisNode = oData.GetNodeId();
			foreach (int iDate in iDates)
			{
				oData.SetToNode(iDate);
				switch (oData.GetValStr())
				{
					case "YMD":
						_eDateOrdering |= DateOrdering.YMD;
						break;
					case "DMY":
						_eDateOrdering |= DateOrdering.DMY;
						break;
					case "MDY":
						_eDateOrdering |= DateOrdering.MDY;
						break;
					case "YDM":
						_eDateOrdering |= DateOrdering.YDM;
						break;
				}
			}
			oData.SetToNode(iThisNode);
			_bUseDefaultBoundRexp = oData.GetChildValBool("UseDefaultBoundRexp", _bUseDefaultBoundRexp);
			if (_oBounds != null)
			{
				_oBounds.Dump(oData);
			}
			if (_oSeps != null)
			{
				// force separator expressions (when appliable)
				if (_oSeps._oSepValList != null)
				{
					List<string> oSepValList = _oSeps._oSepValList;
					_oSeps._oSepValList = new List<string>();
					foreach (string sSep in oSepValList)
					{
						if (!_bAllowNoSepD) // digits are not to be counted as word characters
						{
							// Only the first '0' counts; text after it is discarded.
							int iZeroRexp = sSep.IndexOf('0');
							if (iZeroRexp >= 0) // if 0 found, then its a regular expression containing digits as word characters
							{
								_bAllowNoSepD = true;
								string sVal = sSep.Remove(iZeroRexp);
								if (sVal.Length == 0)
								{
									continue;
								}
								_oSeps._oSepValList.Add(sVal);
								continue;
							}
						}
						_oSeps._oSepValList.Add(sSep);
					}
					// Default separator expressions are used only when no custom value survives
					// the rebuild.
					_bUseDefaultSepRexp = (_oSeps._oSepValList.Count == 0);
				}
				_oSeps.Dump(oData);
			}
			// Read after the rebuild above, so a stored "AllowNoSep" overrides the flag the
			// rebuild may have set.
			_bAllowNoSepD = oData.GetChildValBool("AllowNoSep", _bAllowNoSepD);
			_bUseDefaultSepRexp = oData.GetChildValBool("UseDefaultSepRexp", _bUseDefaultSepRexp);
			ReadMonths(oData);
			if (oData.IsNode())
			{
				oData.SetAttVal("Type", "DateSearch");
			}
			// Replacements are read only when a "TxtPar" node exists, otherwise the current ones
			// stay.
			if (oData.SetToSucc("TxtPar", 0))
			{
				_oRepl = AuxFct.ReadReplacements(oData);
				oData.SetToPred();
			}
		}
		
		internal void WriteData(Data oData)
		{
			#region // replacements
			oData.SetToNewSucc("TxtPar");
			if (_oRepl != null)
			{
				if (_oRepl.AddStandard)
				{
					// 1|2 sets both low bits, giving 3.
					oData.CreateChildInt("ExpandStdClass", 1|2);
				}
				foreach (string sRepl in _oRepl.GetList())
				{
					oData.CreateChildStr("Replacement", sRepl);
				}
			}
			oData.CreateChildInt("ExpandSpaces", 1);
			oData.SetToPred();
			#endregion
			#region // regex iterator
			oData.SetToNewSucc("RexpItPar");
			oData.CreateChildBool("All", true);
			oData.CreateChildBool("WithinLine", true);
			oData.CreateChildInt("MaxAbsGapSize", 100);
			oData.CreateChildInt("MaxTabSkip", 66);
			if (Region != null)
			{
				// where is the data to be search for on
				Region.DumpCfg(oData);
			}
			// Text limits are written only when positive; zero means no limit.
			if (_iTxtBeg > 0)
				oData.CreateChildInt("TxtBeg", _iTxtBeg);
			if (_iTxtEnd > 0)
				oData.CreateChildInt("TxtEnd", _iTxtEnd);
			oData.SetToPred();
			#endregion
			#region // regex iterator named
			oData.SetToNewSucc("RexpItParNamed");
			oData.CreateChildBool("All", true);
			oData.CreateChildBool("WithinLine", true);
			// The named-date iterator allows a larger gap than the numeric one; the other limits
			// are the same.
			oData.CreateChildInt("MaxAbsGapSize", 200);
			oData.CreateChildInt("MaxTabSkip", 66);
			if (Region != null)
			{
				// where is the data to be search for on
				Region.DumpCfg(oData);
			}
			if (_iTxtBeg > 0)
				oData.CreateChildInt("TxtBeg", _iTxtBeg);
			if (_iTxtEnd > 0)
				oData.CreateChildInt("TxtEnd", _iTxtEnd);
			oData.SetToPred();
			#endregion
			#region // other options
			oData.CreateChildBool("AllowNoSepName", _bAllowNoSepN);
			
			if (!_bUseDefaultMonths)
			{
				oData.CreateChildBool("UseDefaultMonths", false);
			}
			
			oData.CreateChildInt("YearShift", _iYearShift);
			
			// Min and max are written only when at least one is non-zero, and are turned into
			// absolute "yyyy-MM-dd" bounds against the reference date, so a minimum of -30 gives a
			// MinDate 30 days before it; a maximum of zero stays unlimited and writes no MaxDate.
			if ((_iMinDate != 0) || (_iMaxDate != 0))
			{
				DateTime dtNow;
				// With no reference date the current moment is used; a set reference date must
				// parse with DateTime.Parse or this throws.
				if (_sRefDate == null)
					dtNow = DateTime.Now;
				else
					dtNow = DateTime.Parse(_sRefDate);
				DateTime dtMin = dtNow + new TimeSpan(_iMinDate, 0, 0, 0);
				string sMinDate = string.Format("{0,4:#0000}-{1,2:#00}-{2,2:#00}", dtMin.Year, dtMin.Month, dtMin.Day);
				oData.CreateChildStr("MinDate", sMinDate);
				if (_iMaxDate != 0) // zero means no maximum
				{
					DateTime dtMax = dtNow + new TimeSpan(_iMaxDate, 0, 0, 0);
					string sMaxDate = string.Format("{0,4:#0000}-{1,2:#00}-{2,2:#00}", dtMax.Year, dtMax.Month, dtMax.Day);
					oData.CreateChildStr("MaxDate", sMaxDate);
				}
			}
			if (Test(_eDateOrdering, DateOrdering.YMD))
				oData.CreateChildStr("DateOrdering", "YMD");
			if (Test(_eDateOrdering, DateOrdering.DMY))
				oData.CreateChildStr("DateOrdering", "DMY");
			if (Test(_eDateOrdering, DateOrdering.MDY))
				oData.CreateChildStr("DateOrdering", "MDY");
			if (Test(_eDateOrdering, DateOrdering.YDM))
				oData.CreateChildStr("DateOrdering", "YDM");
			#endregion
			if (!_bUseDefaultBoundRexp)
			{
				oData.CreateChildBool("UseDefaultBoundRexp", false);
			}
			if (_oBounds != null)
			{
				_oBounds.Dump(oData);
			}
			if (_oSeps != null)
			{
				// force separator expressions (when appliable)
				if (_oSeps._oSepValList != null)
				{
					List<string> oSepValList = _oSeps._oSepValList;
					_oSeps._oSepValList = new List<string>();
					foreach (string sSep in oSepValList)
					{
						if (!_bAllowNoSepD) // digits are not to be counted as word characters
						{
							int iZeroRexp = sSep. IndexOf('0');
							if (iZeroRexp >= 0) // if 0 found, then its a regular expression containing digits as word characters
							{
								_bAllowNoSepD = true;
								string sVal = sSep.Remove(iZeroRexp);
								if (sVal.Length == 0)
								{
									continue;
								}
								_oSeps._oSepValList.Add(sVal);
								continue;
							}
						}
						_oSeps._oSepValList.Add(sSep);
					}
					// Default separator expressions stay on only when the rebuilt list is empty.
					_bUseDefaultSepRexp = (_oSeps._oSepValList.Count == 0);
				}
				_oSeps.Dump(oData);
			}
			oData.CreateChildBool("AllowNoSep", _bAllowNoSepD);
			if (!_bUseDefaultSepRexp)
			{
				oData.CreateChildBool("UseDefaultSepRexp", false);
			}
			WriteMonths(oData);
			if (oData.IsNode())
			{
				oData.SetAttVal("Type", "DateSearch");
			}
		}
		
		internal string WriteToXML(Data oData)
		{
			if (!oData.IsNode())
			{
				oData.SetToRoot();
			}
			// Written only when it differs from the default LoadFromXML assumes.
			if (_bAllowNoSepD)
			{
				oData.CreateChildStr("ForceDigitSeparators", false.ToString());
			}
			if (!_bAllowNoSepN)
			{
				oData.CreateChildStr("ForceNameSeparators", true.ToString());
			}
			if (_iYearShift != 0)
			{
				oData.CreateChildStr("YearShift", _iYearShift.ToString());
			}
			if ((_iMinDate != 0) || (_iMaxDate != 0))
			{
				oData.CreateChildStr("TimeSpanMinimum", _iMinDate.ToString());
				oData.CreateChildStr("TimeSpanMaximum", _iMaxDate.ToString());
			}
			// Uses the property, so a null reference date counts as empty and is not written.
			if (!string.IsNullOrEmpty(ReferenceDate))
			{
				oData.CreateChildStr("ReferenceDate", ReferenceDate);
			}
			if (Test(_eDateOrdering, DateOrdering.YMD))
				oData.CreateChildStr("DateOrdering", DateOrdering.YMD.ToString());
			if (Test(_eDateOrdering, DateOrdering.DMY))
				oData.CreateChildStr("DateOrdering", DateOrdering.DMY.ToString());
			if (Test(_eDateOrdering, DateOrdering.MDY))
				oData.CreateChildStr("DateOrdering", DateOrdering.MDY.ToString());
			if (Test(_eDateOrdering, DateOrdering.YDM))
				oData.CreateChildStr("DateOrdering", DateOrdering.YDM.ToString());
			if (!_bUseDefaultBoundRexp)
			{
				oData.CreateChildStr("UseDefaultBoundRexp", false.ToString());
			}
			if (!_bUseDefaultSepRexp)
			{
				oData.CreateChildStr("UseDefaultSeparatorRexp", false.ToString());
			}
			if (_oBounds != null)
			{
				_oBounds.WriteToXML(oData);
			}
			if (_oSeps != null)
			{
				_oSeps.WriteToXML(oData);
			}
			if (!_bUseDefaultMonths)
			{
				oData.CreateChildStr("UseDefaultMonths", false.ToString());
			}
			if (_bDocDateOnly)
			{
				oData.CreateChildStr("DocDateOnly", true.ToString());
			}
			WriteMonths(oData);
			if (Region != null)
			{
				Region.WriteToXML(oData);
			}
			if (_oRepl != null)
			{
				_oRepl.WriteToXML(oData);
			}
			return oData.ToString();
		}
		
		internal void LoadFromXML(Data oData)
		{
			// reset "Text Area"
			_iTxtBeg = 0;
			// Text area limits are not part of the XML and are always cleared on load.
			_iTxtEnd = 0;
			
			// date
			_bUseDefaultBoundRexp = Data.ReadChildBool(oData, "UseDefaultBoundRexp", true);
			_bUseDefaultSepRexp = Data.ReadChildBool(oData, "UseDefaultSeparatorRexp", true);
			_bUseDefaultMonths = Data.ReadChildBool(oData, "UseDefaultMonths", true);
			// The file stores the inverse flag; when "ForceDigitSeparators" is absent digits must
			// have separators. This matches WriteToXML, which writes the element only as false.
			_bAllowNoSepD = !Data.ReadChildBool(oData, "ForceDigitSeparators", true);
			// Likewise inverted; when absent, names may go without separators, matching
			// WriteToXML, which writes it only as true.
			_bAllowNoSepN = !Data.ReadChildBool(oData, "ForceNameSeparators", false);
			_bDocDateOnly = Data.ReadChildBool(oData, "DocDateOnly", false);
			_iYearShift = Data.ReadChildInt(oData, "YearShift", 0);
			_iMinDate = Data.ReadChildInt(oData, "TimeSpanMinimum", 0);
			_iMaxDate = Data.ReadChildInt(oData, "TimeSpanMaximum", 0);
			// Empty or missing text leaves the reference date null, which means today.
			ReferenceDate = Data.ReadChildStr(oData, "ReferenceDate", null);
			_eDateOrdering = DateOrdering.All; // reset to all
			int[] iDates = oData.GetNamedSuccArr("DateOrdering");
			DateOrdering eDtOrd;
			if (iDates != null)
			{
				foreach (int iDate in iDates)
				{
					oData.SetToNode(iDate);
					string sDtOrd = oData.GetValStr();
					oData.SetToPred();
					// Parsing ignores case and throws on a name that is not a DateOrdering member.
					eDtOrd = (DateOrdering) Enum.Parse(typeof(DateOrdering), sDtOrd, true);
					// A value of zero replaces the whole ordering and ends the loop, so names
					// after it are not read.
					if ((int) eDtOrd == 0)
					{
						_eDateOrdering = eDtOrd;
						break;
					}
					// Other names are ORed into the ordering, which starts from All.
					_eDateOrdering |= eDtOrd;
				}
			}
			_oBounds = Boundaries.LoadFromXML(oData);
			_oSeps = Separators.LoadFromXML(oData);
			// All month slots start as null; without a "Months" node no custom names remain.
			_oMonthList = new List<string>[12];
			ReadMonths(oData);
			// A fresh Region is read and kept only if it is not trivial.
			Region = new Region();
			Region.LoadFromXML(oData);
			// A region that covers nothing beyond the default is stored as null, which means the
			// whole document is searched.
			if (Region.IsTrivial())
			{
				Region = null;
			}
			// Replacements are always rebuilt from the XML, so the standard set from the
			// constructor is not kept unless it is stored.
			_oRepl = new Replacements();
			_oRepl.LoadFromXML(oData);
		}
		
		internal string WriteToXML()
		{
			using (Data oData = new Data())
			{
				return WriteToXML(oData);
			}
		}
		
		internal void LoadFromXML(string sXML)
		{
			using (Data oData = new Data(sXML))
			{
				LoadFromXML(oData);
			}
		}
		
		/// <summary>
		/// generates a non-trivial configuration for testing;
		/// also makes one able to compile itself and write out to an output console
		/// </summary>
		internal void MkTstCfg()
		{
			// Sets every option away from its default so that a written configuration shows each
			// element.
			_bUseDefaultSepRexp = false;
			_bUseDefaultBoundRexp = false;
			_bUseDefaultMonths = false;
			_bAllowNoSepD = true;
			_bAllowNoSepN = false;
			_bDocDateOnly = true;
			_iYearShift = 1;
			_eDateOrdering = DateOrdering.YMD| DateOrdering.DMY;
			_oBounds = new Boundaries();
			_oSeps = new Separators();
			_oBounds._oRexpBoundsBoth.Add("X");
			_oBounds._oRexpBoundsLeft.Add("Y");
			_oBounds._oRexpBoundsRight.Add("Z");
			_oBounds._oBoundsBoth.Add("x");
			_oBounds._oBoundsLeft.Add("y");
			_oBounds._oBoundsRight.Add("z");
			_oSeps._oSepRexpList.Add("[.,]");
			_oSeps._oSepValList.Add("nd of");
			_oMonthList[1] = new List<string>();
			_oMonthList[1].Add("FEBB");
			// test a region
			Region = new Region();
			Region.Percent = true;
			// With Percent set, the rectangles are in percent of the page: the top 20 percent is
			// included and the band from 80 to 100 percent excluded.
			Region.AddIncludingRectangle(new Rectangle(0, 0, 100, 20));
			Region.AddExcludingRectangle(new Rectangle(0, 80, 100, 20));
		}
		
		private void GrantMonths()
		{
			if (_oMonthList == null)
			{
				_oMonthList = new List<string>[12];
			}
			for (int i = 0; i < _oMonthList.Length; i++)
			{
				if (_oMonthList[i] == null)
				{
					_oMonthList[i] = new List<string>();
				}
			}
		}
	}
}
