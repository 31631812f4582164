/*
 * Provides conversion and state helpers for a text-recognition search engine. ConvertTo turns
 * loosely typed object arrays into typed arrays, clips substrings without throwing on out-of-range
 * starts, builds and reverses pattern regexes, maps digit-like letters to digits, and converts
 * free text and rectangles between two libraries' types. CPage deep-copies a page of lines.
 * CRecoText holds the current free text, a dictionary of free texts keyed by SuperDoc id, and a
 * segment merge width, and its Reset overloads choose which free text is current. CSearchField is
 * a COM-visible holder of search settings with a format event and a Clone.
 */
using System;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DRecoResult.Interop;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT;
using Char = System.Char;

namespace DContextEngine
{
	internal static class ConvertTo
	{
		private static int ObjToInt(object inp) {
			return Convert.ToInt32(inp);
		}
		private static string ObjToStr(object inp) {
			return Convert.ToString(inp);
		}
		/// <summary>
		/// Returns null for null and returns an int[] input as it is. Any other input is cast to
		/// object[], and each element goes through Convert.ToInt32, so a different array type
		/// throws InvalidCastException.
		/// </summary>
		internal static int[] IntArray(object arr)
		{
			try {
				if (arr == null) {
					return null;
				}
				if (arr as int[] != null) {
					return arr as int[];
				}
				return Array.ConvertAll<object, int>((object[])arr, ObjToInt);
			} catch (Exception e) {
				// The stack trace is read but not used, and the bare throw rethrows the exception
				// with its original stack. The same pattern appears in the other catch blocks in
				// this file.
				String s = e.StackTrace;
				throw;
			}
		}

		internal static string[] StringArray(object arr) {
			try {
				if (arr == null) {
					return null;
				}
				if (arr as string[] != null) {
					return arr as string[];
				}
				return Array.ConvertAll<object, string>((object[])arr, ObjToStr);
			} catch (Exception e) {
				String s = e.StackTrace;
				throw;
			}
		}

		/// <summary>
		/// A start that is negative or at or past the end gives "". A length longer than the rest
		/// is clipped, so ("ABCDE", 3, 10) gives "DE".
		/// </summary>
		internal static string Substring(string s, int Start, int Len)
		{
			if (Start >= s.Length) return "";
			if (Start < 0) return "";
			s = s.Substring(Start);
			if (Len < s.Length) s = s.Substring(0, Len);
			return s;
		}

		internal static string Substring(string s, int Start) {
			if (Start < s.Length)
				return s.Substring(Start);
			else
				return "";
		}

		/// <summary>
		/// Finds the last delimiter. If Matching.Digit accepts the character just before it, that
		/// character and everything after it are cut off. For example, "AB12-3" has its last '-' at
		/// index 4, with '2' before it, so the result is "AB1". Otherwise the string is returned
		/// unchanged.
		/// </summary>
		internal static string MaxLeft(string s, char Delimiter)
		{
			int i = s.LastIndexOf(Delimiter);
			if (i > 0)
				if (Matching.Digit(s[i-1])) return s.Substring(0, i - 1);
			return s;
		}
		/// <summary>
		/// Finds the first delimiter, which must not be the last character. If Matching.Digit
		/// accepts the next character, the text from the delimiter onward is returned. For example,
		/// "AB-12" gives "-12".
		/// </summary>
		internal static string MaxRight(string s, char Delimiter)
		{
			int i = s.IndexOf(Delimiter);
			if (i >= 0 && i < s.Length - 1)
				if (Matching.Digit(s[i+1])) return s.Substring(i);
			return s;
		}
		/// <summary>
		/// Turns class tokens made by RegExStr back into sample characters. Letter classes become
		/// "A" and digit classes become "0", so "([\p{L}][\d])" gives "(A0)".
		/// </summary>
		internal static string FormatedRegExStr(string s)
		{
			return s
				.Replace(@"[\p{L}]","A")
				.Replace(@"[\d]", "0")
				.Replace(@"[0-9]", "0")
				.Replace(@"[a-z]","A");
		}
		/// <summary>
		/// A "~Re:" prefix marks a raw regular expression. It is wrapped in a group without
		/// escaping. The null test comes first so that StartsWith is never called on null.
		/// </summary>
		internal static string RegExStr(string Pattern)
		{
			if (Pattern != null)
				if (Pattern.StartsWith("~Re:"))
					return "(" + Pattern.Substring(4) + ")";
			if (string.IsNullOrEmpty(Pattern)) return "";
			// Escapes the sample and lowercases it. Each letter then becomes a letter class and
			// each character from '0' to '9' becomes a digit class, and all other characters stay
			// literal. For example, "Ab-1" gives "([\p{L}][\p{L}]-[\d])".
			string s = System.Text.RegularExpressions.Regex.Escape(Pattern);
			string r = "";
			foreach (char c in s.ToLower().ToCharArray())
			{
				if (Char.IsLetter(c)) r += @"[\p{L}]";
				else if (c >= '0' && !(c > '9')) r += @"[\d]";
				else r += c.ToString();
			}
			r = "(" + r + ")";
			return r;
		}
		
		/// <summary>
		/// Returns the last Start characters. A count of zero or less gives "", and a count of at
		/// least the length gives the whole string. For example, ("ABCDE", 2) starts at 5 - 2 = 3
		/// and gives "DE".
		/// </summary>
		internal static string Right(string s, int Start) {
			if (Start <= 0) return "";
			if (Start >= s.Length) return s;
			Start = s.Length - Start;
			return s.Substring(Start);
		}
		/// <summary>
		/// Replaces letters and '!' that resemble digits with those digits. The match is
		/// case-sensitive, and all other characters are kept. For example, "lO5" gives "105" and
		/// "Sg" gives "59".
		/// </summary>
		internal static String Numeric(string FaultyDigit)
		{
			return FaultyDigit.Replace('O', '0')
							  .Replace('o', '0')
							  .Replace('D', '0')
							  .Replace('C', '0')
							  .Replace('Q', '0')
							  .Replace('l', '1')
							  .Replace('I', '1')
							  .Replace('i', '1')
							  .Replace('t', '1')
							  .Replace('!', '1')
							  .Replace('Z', '2')
							  .Replace('z', '2')
							  .Replace('H', '4')
							  .Replace('A', '4')
							  .Replace('S', '5')
							  .Replace('s', '5')
							  .Replace('G', '6')
							  .Replace('B', '8')
							  .Replace('g', '9')
							  .Replace('q', '9');
		}

		/// <summary>
		/// Converts by writing the pages to a binary buffer and reading that buffer into a new
		/// FreeText. Both libraries must agree on the buffer format.
		/// </summary>
		public static BRAROZO.X4D.CAT.FreeText.FreeText FreeText(IPages Dft) {
			byte[] buf = Dft.WriteBinaryBuffer();
			BRAROZO.X4D.CAT.FreeText.FreeText ft = new BRAROZO.X4D.CAT.FreeText.FreeText();
			ft.ReadFromBuffer(buf);
			return ft;
		}

		/// <summary>
		/// Does the reverse of the conversion above: the FreeText buffer is read into a new
		/// PagesClass.
		/// </summary>
		public static Pages Pages(BRAROZO.X4D.CAT.FreeText.FreeText Ft)
		{
			byte[] buf = Ft.WriteToBuffer();
			Pages p = new PagesClass();
			p.ReadBinaryBuffer(ref buf);
			return p;
		}

		/// <summary>
		/// Box supplies its edges through getter methods and IRect through properties. Both are
		/// mapped to a rectangle built from left, top, width and height.
		/// </summary>
		public static System.Drawing.Rectangle Rectangle(Box Input) {
			int l = Input.GetLeft();
			int t = Input.GetTop();
			int w = Input.GetWidth();
			int h = Input.GetHeight();
			return new System.Drawing.Rectangle(l, t, w, h);
		}

		public static System.Drawing.Rectangle Rectangle(IRect Input) {
			int l = Input.Left;
			int t = Input.Top;
			int w = Input.Width();
			int h = Input.Height();
			return new System.Drawing.Rectangle(l, t, w, h);
		}

	}
}



namespace DContextEngine
{
	internal class CPage : IGenCloneable<CPage>
	{
		public int Index;
		internal VarArray<Line> Lines;
		public int MaxHeight;
		public int MaxWidth;
		public double AverageLineHeight;

		/// <summary>
		/// Copies each line through Line.Clone, so the new page gets its own line list. Lines must
		/// be set, because Lines.Count on null throws.
		/// </summary>
		public CPage Clone()
		{
			try {
				CPage NewPage = new CPage();
				NewPage.Index = Index;
				NewPage.Lines = new VarArray<Line>();
				for (int iLine = 0; iLine < Lines.Count; iLine++)
				{
					NewPage.Lines.Add(Lines[iLine].Clone());
				}
				NewPage.MaxHeight = MaxHeight;
				NewPage.MaxWidth = MaxWidth;
				NewPage.AverageLineHeight = AverageLineHeight;
				return NewPage;
			} catch (Exception e) {
				String s = e.StackTrace;
				throw;
			}
		}

		public CPage()
		{
		}
	}
}



namespace DContextEngine
{
	/// <summary>
	/// Tracks which recognised free text the engine currently reads. pCurrentFreeText is the text
	/// that the line, page and field queries use. RecoPages caches free texts by SuperDoc id.
	/// </summary>
	internal class CRecoText
	{
		private Dictionary<string, DContextEngine.Finders.CFreeText> RecoPages;
		private DContextEngine.Finders.CFreeText pCurrentFreeText;
		private RID RID_Result;
		private SuperDoc SuperDocPtr;
		private int pSegmentMergeWidth;
		public static string csCtxDefaultClassifierPrefix = "ContextEngine_";
		private string gFreetextClassifier;
			
		public int SegmentMergeWidth
		{
			get { return pSegmentMergeWidth; }
			set { pSegmentMergeWidth=value; }
		}		
		/// <summary>
		/// Uses 40 at 300 dpi and scales it linearly, truncating the result. At 600 dpi it is 40 /
		/// 300 * 600 = 80, and at 200 dpi 26.67 becomes 26. A resolution of zero or less keeps 40.
		/// </summary>
		internal void InitSegmentMergeWidth(int SheetIndex)
		{

			try {
				pSegmentMergeWidth=40;
				double Resolution = pCurrentFreeText.FreeText.Pages[SheetIndex].ResolutionX;
				if (Resolution>0)
				{
					pSegmentMergeWidth = (int) ((double)pSegmentMergeWidth / 300.0 * Resolution);
				}
			} catch (Exception e) {
				String s = e.StackTrace;
				throw;
			}
		}

		/// <summary>
		/// Makes one front-side field for each segment of each line on the sheet. LineHeight is the
		/// mean height of the segments whose text is not blank and whose height is under 1000.
		/// Blank segments are still returned but are not counted. For example, heights 20 and 30
		/// give 25.
		/// </summary>
		internal VarArray<@field> GetRecoFields(int SheetIndex,out int LineHeight)
		{
			int SumLineHeight,FieldCount;
			@field TempField;
			VarArray<@field> Results = new VarArray<@field>();
			SumLineHeight =0;
			FieldCount=0;
			
			for (int iLine=0; iLine<pCurrentFreeText.Pages[SheetIndex].Lines.Count; iLine++)
			{
				BRAROZO.X4D.CAT.FreeText.Line DftLine = pCurrentFreeText.Pages[SheetIndex].Lines[iLine];
				for (int iSegment=0; iSegment<DftLine.Segments.Count; iSegment++)
				{
					BRAROZO.X4D.CAT.FreeText.Segment DftSegment = DftLine.Segments[iSegment];
					System.Drawing.Rectangle DftR = DftSegment.BoundingBox;
					TempField = new @field();
					TempField.Bottom = DftR.Bottom;
					TempField.Left = DftR.Left;
					TempField.Right = DftR.Right;
					TempField.Top = DftR.Top;
					TempField.value = DftSegment.Value;
					TempField.SheetSide =  ESheetSide.ssSheetFront;
					Results.Add(TempField);													
					// Math.Abs keeps the height positive even when Bottom lies above Top.
					if (TempField.value.Trim()!="" && Math.Abs(TempField.Bottom - TempField.Top)<1000)
					{
						SumLineHeight = SumLineHeight + Math.Abs(TempField.Bottom - TempField.Top);
						FieldCount = FieldCount + 1;
					}
				}
			}		
			// Rounds half to even through Decimal, e.g. 250 / 20 = 12.5 gives 12. With no counted
			// segment the height is 0, as for a page without lines.
			LineHeight = FieldCount == 0 ? 0 : (int)(Math.Round((Decimal)((double)SumLineHeight / (double)FieldCount)));
			modDebug.DumpFields(Results, LineHeight);
			return Results;
		}


		internal CRecoText()
		{
			RecoPages = new Dictionary<string, DContextEngine.Finders.CFreeText>();
			pCurrentFreeText = null;
			gFreetextClassifier = "Classifier not set";
		}

		internal string Classifier
		{ 
			get {return gFreetextClassifier;}
		}

		/// <summary>
		/// Resolves the classifier name from the global prefix and looks up its position in the
		/// current text's RecoNames.
		/// </summary>
		internal int RecoIndex
		{ 
			get 
			{
				string sRecoName = Externals.GetClassifierFromPrefix(ContextGlobals.gClassifierPrefix);
				return FreeText.RecoNames.IndexOf(sRecoName);
			}
		}
		internal int Index(string Classifier)
		{
			return FreeText.RecoNames.IndexOf(Classifier);
		}
		/// <summary>
		/// Reco is not read. Page 0 of the current free text is always used, here and in GetLine.
		/// </summary>
		internal int GetLineCount(int Reco)
		{
			return pCurrentFreeText.Pages[0].Lines.Count;
		}
		internal BRAROZO.X4D.CAT.FreeText.Line GetLine(int Reco, int LineNr)
		{
			return pCurrentFreeText.FreeText.Pages[0].Lines[LineNr];
		}
		internal DContextEngine.Finders.CFreeText FreeText {get {return pCurrentFreeText;}}

		/// <summary>
		/// Starts a new, empty cache and drops the current text. The classifier and the merge width
		/// are left as they are.
		/// </summary>
		internal void Connect() {
			try {
				RecoPages = new Dictionary<string, DContextEngine.Finders.CFreeText>();
				pCurrentFreeText = null;
	
			} catch  {
				throw;
			}
		}
		/// <summary>
		/// ClearAll only empties the cache, and Clear only drops the current text. Each leaves the
		/// other untouched.
		/// </summary>
		internal void ClearAll()
		{
			RecoPages.Clear();
		}
		internal void Clear()
		{
			pCurrentFreeText = null;
		}
		/// <summary>
		/// Stores the classifier, or the default prefix when it is empty, as the global prefix. The
		/// given text is then copied into a new CFreeText through a buffer round trip. Because
		/// Clear runs first, the null check always creates a new object. The passed name is
		/// resolved to a classifier. If it is not listed, the first recognition result is used, and
		/// if none exist the method throws.
		/// </summary>
		internal void Reset(DContextEngine.Finders.CFreeText FreeText, string Classifier)
		{
			Clear();
			if (string.IsNullOrEmpty(Classifier)) ContextGlobals.gClassifierPrefix = csCtxDefaultClassifierPrefix;
			else ContextGlobals.gClassifierPrefix = Classifier;
			byte[] TestArray =  FreeText.FreeText.WriteToBuffer();
			if (pCurrentFreeText == null)  pCurrentFreeText =  new DContextEngine.Finders.CFreeText(new BRAROZO.X4D.CAT.FreeText.FreeText());
			pCurrentFreeText.FreeText.ReadFromBuffer(TestArray);
			Classifier = Externals.GetClassifierFromPrefix(Classifier);
			int ReCoPageIndex = pCurrentFreeText.FreeText.RecoNames.IndexOf(Classifier);
			if (ReCoPageIndex < 0)
			{// --- smoothly use the first result
				if (pCurrentFreeText.FreeText.RecoNames.Count > 0)
				{
					ReCoPageIndex = 0;
					Classifier = pCurrentFreeText.FreeText.RecoNames[0];
				}
			}
			if (ReCoPageIndex < 0)
			{
				throw new ApplicationException("No freetext for classifier "+Classifier+" available on SuperDoc!");
			}

			gFreetextClassifier = Classifier;
		}

		private void ResetWithPage(string womID, SuperDoc SuperDoc, RID RIDResult) {
			pCurrentFreeText = new DContextEngine.Finders.CFreeText(Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix));
		}
		/// <summary>
		/// Reads the RID_Result and SuperDocPtr fields rather than its own arguments, so the Reset
		/// overload must set them first. The new text is cached under the SuperDoc id in a freshly
		/// created dictionary, so Add cannot meet a duplicate key.
		/// </summary>
		private void ResetWithDocument(string womID, SuperDoc SuperDoc, RID RIDResult) {
			RecoPages = new Dictionary<string, DContextEngine.Finders.CFreeText>();
			string AFilename = RID_Result.Name;
			Clear();
			string TargetClassifierName = ContextGlobals.GetClassifierNameForDocument(AFilename);
			BRAROZO.X4D.CAT.FreeText.FreeText FreeText = Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix);
			pCurrentFreeText =new DContextEngine.Finders.CFreeText(FreeText);
			RecoPages.Add(SuperDocPtr.Id, pCurrentFreeText);
		}
		/// <summary>
		/// Stores the SuperDoc and RID result for ResetWithDocument. The cache is emptied before
		/// the lookup. The level then decides the source: 0 loads per page, 1 loads per document,
		/// and any other level throws.
		/// </summary>
		internal void Reset(string womID, SuperDoc SuperDoc, RID RIDResult)
		{
			gFreetextClassifier = "Classifier not set";
			SuperDocPtr = SuperDoc;
			RID_Result = RIDResult;
			ClearAll();
	
			gFreetextClassifier = ContextGlobals.gClassifierPrefix;
			if (RecoPages.ContainsKey(SuperDocPtr.Id)) 
			{
				pCurrentFreeText = RecoPages[SuperDocPtr.Id];
			}
			else if (SuperDocPtr.Level == 0) ResetWithPage(womID, SuperDoc, RIDResult);
			else if (SuperDocPtr.Level == 1) ResetWithDocument(womID, SuperDoc, RIDResult);
			else throw new ApplicationException("Superdoc " + SuperDocPtr.Id + " has invalid level " +SuperDocPtr.Level + "!");
		}

		/// <summary>
		/// Restores the default merge width of 40 and selects a cached text by key. An unknown key
		/// leaves no current text, which makes PageCount and similar members throw.
		/// </summary>
		internal void Reset(string womID) {
			pCurrentFreeText = null;			
			pSegmentMergeWidth = 40;
			if (!RecoPages.ContainsKey(womID)) return;
			pCurrentFreeText = RecoPages[womID];
		}

		internal int PageCount {
			get {return pCurrentFreeText.Pages.Count;}
		}
		internal int PageResolutionX {
			get {return pCurrentFreeText.Pages[0].ResolutionX;}
		}

		/// <summary>
		/// Logs the warning and replaces the current text with a new free text holding one empty
		/// page.
		/// </summary>
		private void UseEmptyPage(string csFunction, string Warning)
		{
			modDebug.log_debug2(csFunction, "Warning: "+Warning+ " Using empty freetext.");
			BRAROZO.X4D.CAT.FreeText.FreeText FreeText= new BRAROZO.X4D.CAT.FreeText.FreeText();
			FreeText.AppendEmptyPage();
			pCurrentFreeText = new DContextEngine.Finders.CFreeText(FreeText);
		}

	}
}








namespace DContextEngine
{
	/// <summary>
	/// Holds the settings of one field search and is exposed to COM through _CSearchField. The enum
	/// values are explicit, so their numbers stay fixed for callers.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("E57D8D6D-908C-47b1-B4F3-6D3DC2ABE595")]
	[ComDefaultInterface(typeof(_CSearchField))]
	public  class CSearchField : IDClass, _CSearchField
	{
		/// Constant of type String
    /// <summary>
    /// The one and only ClassId for this class
    /// </summary>
		public const string ClassId = "E57D8D6D-908C-47b1-B4F3-6D3DC2ABE595";
		/// Constant of type String
    /// <summary>
    /// The one and only InterfaceId for this class
    /// </summary>
		public const string InterfaceId = "3D97D329-0774-42e6-9085-B45C3AA9059A";
		/// Constant of type String
    /// <summary>
    /// The one and only EventsId for this class
    /// </summary>
		public const string EventsId = "61CC9778-EF38-40a9-A70A-F4D480BC2934";

		[Guid("d52db9c9-5bde-391a-b694-31d55741b04b")]
		public enum EDocSearchMode
		{
			First = 0,
			Last = 1,
			All = 2,
			AllFirstToLast = 3,
		}

		[Guid("4cb15219-8a9d-3d68-a218-e2f93d670bb8")]
		public enum EKeySearchMode
		{
			Best = 0,
			First = 1,
			ByRowId = 2,
			Unique = 3,
			UniqueDefault = 4,
			All = 5,
		}

	
	
		private string mTargetField;
		private EDocSearchMode mDocSearchMode;
		private double mVerticalSearchAreaStart;
		private double mVerticalSearchAreaEnd;
		private int mVerticalSearchDist;
		private bool mbKeySearchOnly;
		private EKeySearchMode mKeySearchMode;
		private int mPositionSearchMode;
		private CMatchParams mKeyMatchParams;
		private CMatchParams mValueMatchParams;
		private string mValueFormatExp;
		private bool mbValueFormatNoCase;
		private CExtLateFunc mValueFormatFunc;
		private string mDefaultValue;

		public event ValueFormatEventHandler ValueFormatEvent;
    
		/// <summary>
		/// Calls the handlers with a null sender and new arguments. Only when a handler marks the
		/// arguments as changed is FormatedString copied out and true returned. With no
		/// subscribers, or no change, the ref value is kept and false is returned.
		/// </summary>
		internal bool FireValueFormatEvent(string Inputstring, ref string FormatedString)
		{
			try {
				if (ValueFormatEvent != null) {
					ValueFormatArgs Args = new ValueFormatArgs(Inputstring);
					ValueFormatEvent(null, Args);
					if (Args.m_Changed) {
						FormatedString = Args.FormatedString;
						return true;
				}
			}
			return false;
			} catch (Exception e) {
				String s = e.StackTrace;
				throw;
			}
		}

		/// <summary>
		/// Defaults are an empty target field, First document mode, a vertical area from 0 to 1,
		/// and Best key mode. Value formatting starts case-insensitive, and the function holder is
		/// created empty.
		/// </summary>
		public CSearchField()
		{
			try {
				mTargetField = "";
				mDocSearchMode = EDocSearchMode.First;
				mVerticalSearchAreaEnd = 1;
				mKeyMatchParams = new CMatchParams();
				
				mKeySearchMode = EKeySearchMode.Best;
				mValueMatchParams = new CMatchParams();
				mValueFormatExp = "";
				mbValueFormatNoCase = true;
			mValueFormatFunc = new CExtLateFunc();
			mDefaultValue = "";
			} catch (Exception e) {
				String s = e.StackTrace;
				throw;
			}
		}

		/// <summary>
		/// Copies the match parameters through their own Clone. The format function object is
		/// passed into the clone's holder. The event's invocation list is copied, so the clone
		/// calls the same handlers.
		/// </summary>
		public CSearchField Clone()
		{
			try {
				CSearchField pNewSearchField;
				pNewSearchField = new CSearchField();
				pNewSearchField.TargetField = mTargetField;
				pNewSearchField.DocSearchMode = mDocSearchMode;
				pNewSearchField.VerticalSearchAreaStart = mVerticalSearchAreaStart;
				pNewSearchField.VerticalSearchAreaEnd = mVerticalSearchAreaEnd;
				pNewSearchField.VerticalSearchDist = mVerticalSearchDist;
				pNewSearchField.KeyMatchParams = mKeyMatchParams.Clone();
				pNewSearchField.bKeySearchOnly = mbKeySearchOnly;
				pNewSearchField.KeySearchMode = mKeySearchMode;
				pNewSearchField.PositionSearchMode = mPositionSearchMode;
				pNewSearchField.ValueMatchParams = mValueMatchParams.Clone();
				pNewSearchField.ValueFormatExp = mValueFormatExp;
				pNewSearchField.bValueFormatNoCase = mbValueFormatNoCase;
				pNewSearchField.ValueFormatFunc = mValueFormatFunc.ExtFunc;
				if (ValueFormatEvent != null) {
					pNewSearchField.ValueFormatEvent += (ValueFormatEventHandler)ValueFormatEvent.Clone();
			}
			pNewSearchField.DefaultValue = mDefaultValue;

				return pNewSearchField;
			} catch (Exception e) {
				String s = e.StackTrace;
				throw;
			}
		}

		public string TargetField
		{
			get { return mTargetField; }
			set { mTargetField = value; }
		}

		public EDocSearchMode DocSearchMode
		{
			get { return mDocSearchMode; }
			set { mDocSearchMode = value; }
		}

		public double VerticalSearchAreaStart
		{
			get { return mVerticalSearchAreaStart; }
			set { mVerticalSearchAreaStart = value; }
		}

		public double VerticalSearchAreaEnd
		{
			get { return mVerticalSearchAreaEnd; }
			set { mVerticalSearchAreaEnd = value; }
		}

		public int VerticalSearchDist
		{
			get { return mVerticalSearchDist; }
			set { mVerticalSearchDist = value; }
		}

		public bool bKeySearchOnly
		{
			get { return mbKeySearchOnly; }
			set { mbKeySearchOnly = value; }
		}

		public EKeySearchMode KeySearchMode
		{
			get { return mKeySearchMode; }
			set { mKeySearchMode = value; }
		}

		public int PositionSearchMode
		{
			get { return mPositionSearchMode; }
			set { mPositionSearchMode = value; }
		}

		public CMatchParams KeyMatchParams
		{
			get { return mKeyMatchParams; }
			set { mKeyMatchParams = value; }
		}

		public CMatchParams ValueMatchParams
		{
			get { return mValueMatchParams; }
			set { mValueMatchParams = value; }
		}

		/// <summary>
		/// Public callers can only set the function. Reading it is internal, and the object is kept
		/// inside the CExtLateFunc holder.
		/// </summary>
		public object ValueFormatFunc
		{
			internal get { return mValueFormatFunc.ExtFunc; }
			set { mValueFormatFunc.ExtFunc = value; }
		}

		/// <summary>
		/// Returns the input unchanged when there is no holder. Otherwise the holder formats the
		/// value.
		/// </summary>
		internal string ExecValueFormatFunc(string Parameter)
		{
			if (mValueFormatFunc == null) return Parameter;
			return mValueFormatFunc.ValueFormatFunc(Parameter);
		}

		public string ValueFormatExp
		{
			get { return mValueFormatExp; }
			set { mValueFormatExp = value; }
		}

		public bool bValueFormatNoCase
		{
			get { return mbValueFormatNoCase; }
			set { mbValueFormatNoCase = value; }
		}

		public string DefaultValue
		{
			get { return mDefaultValue; }
			set { mDefaultValue = value; }
		}
	}
}
