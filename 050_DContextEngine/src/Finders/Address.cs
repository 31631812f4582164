/*
 * Finds postal addresses on document pages and writes each as a row of the "ADDRESS" table in the
 * result. ProcessPage scans every line for zip-like tokens and normalizes characters that are
 * easily confused with digits. It looks each token up in the zip database and fuzzy-matches one of
 * the returned city names in the text after it; each accepted zip/city pair becomes a row. The
 * remaining fields (street, PO box, company, title, names) are then sought on the zip line
 * (AnalyzeSingleLine), then on the line above (AnalyzeDualLine), then in a window of surrounding
 * lines (AnalyzeMultiLine). Candidates come from the patterns built in InitRegEx and are ranked by
 * their position relative to the zip box. ZipMatches and ZipFound are per-document caches reset in
 * ProcessDocument, and ZipDB and ForeNameDB are loaded by PrepareDatabase from embedded dumps when
 * no master-data column is configured for them.
 */
using System;
using System.Text.RegularExpressions;
using static DContextEngine.Externals;
using Zendelor.DCat.Interop;
using System.Collections.Generic;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;

namespace DContextEngine.Finders
{
	/// <summary>
	/// This analyzer searches for addresses within a document.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	[System.Runtime.InteropServices.Guid("265AD2C4-7B0A-467e-9180-2524B9B095EB")]
	[System.Runtime.InteropServices.ComDefaultInterface(typeof(_Address))]
	public class Address : Common, _Address
	{
		/// <summary>
		/// Master-data column names read by CheckMasterColumn from the "/address/tab/&lt;key&gt;"
		/// config nodes; PrepareDatabase sets all of them to null when no "DBTables" node is
		/// configured.
		/// </summary>
		private String ColName;
		private String ColFName;
		private String ColCity;
		private String ColZip;
		private String ColStreet;
		private String ColBox;
		private String ColCompany;

		/// <summary>
		/// Pattern fragments combined in InitRegEx: street suffixes, "str" alone, place words,
		/// landmark words, positional prefixes, and hnr, an optional house number such as " 12",
		/// "12a" or "12-14b" (leading separators, digits, optional a–e letter, optional second
		/// number).
		/// </summary>
		private String
			ReStrStreet, ReStrStreet2,
			ReStrPlace, ReStrPOI, ReStrPrefix,
			hnr;

		/// <summary>
		/// Patterns built once in InitRegEx and shared by all pages: street variants, PO box
		/// (whole, key, value), company forms (REStr-style with and without leading separators),
		/// capitalized names, salutations and "Firma"-type headers.
		/// </summary>
		Regex
			REStr0, REStr02, REStr1, REStr2,
			REBox, RBoxKey, RBoxValue,
			RECompany, RECompanyLine,
			REName, REAnred, REFHead,
			REPageNum;

		/// <summary>
		/// Marker character '@'; a zip token may contain it, the count of it in a token sets the
		/// match tolerance passed to the databases, and it is stripped as noise around cities and
		/// names.
		/// </summary>
		Char R;
		/// <summary>
		/// Active zip-token pattern, assigned in InitRegEx; ProcessPage runs it on the rest of each
		/// line.
		/// </summary>
		Regex ZipRExp;

		/// <summary>
		/// ZipMatches maps a normalized zip token to the database zips it matched; ZipFound maps
		/// each database zip to the set of city names found for it. Both grow across all pages of
		/// one document.
		/// </summary>
		Dictionary<String, List<String>> ZipMatches;
		Dictionary<String, HashSet<String>> ZipFound;

		/// <summary>
		/// Reads the configured column name for a master-data key; returns null when the node is
		/// absent, and throws ArgumentException when a name is given that ColumnExists reports
		/// missing from TableName.
		/// </summary>
		String CheckMasterColumn(DGraph Cfg, String TableName, String Column)
		{
			DNode ColNode = Cfg.Root.GetDescendant("/address/tab/" + Column);
			Column = ColNode == null ? null : ColNode.GetValueString();
			if (Column != null & !CatDB4Context.ColumnExists(TableName, Column))
				throw new ArgumentException("The column " + Column + " does not exist in the master data table " + TableName + "!");
			return Column;
		}

		/// <summary>
		/// Builds every regular expression used by the finder; the street, box and company patterns
		/// are case-insensitive, REName and REAnred are case-sensitive.
		/// </summary>
		protected override void InitRegEx()
		{
			IsInitialized = true;

			ReStrStreet = @"(str\.|strasse|straße|gasse|terasse|brücke|bruecke|kirche|allee|siedlung|feld)";
			ReStrStreet2 = @"(str)";
			ReStrPlace = @"(weg|platz|ring|hain|hof|markt|see|teich|[gq]arten|gä.?.chen|gae.?.chen)";
			ReStrPOI = @"(brunnen|ufer|haus|berg|damm|pfad|ort|stadt|graben|grube?|wiese|felde|weide)";
			ReStrPrefix = @"(obere.?|untere.?|innere.?|äu.?.ere.?|auessere.?|gro.?.e.?|kleine.?)";
			hnr = @"((([., -]*[0-9]+[a-e]?( *[., -] *[0-9]+[a-e]?)?))?)";

			// REStr0 finds a suffix with its number, e.g. "str. 12" in "Hauptstr. 12"; REStr02 is
			// the fallback for a bare "str" and is only consulted when REStr0 fails.
			REStr0 = RegBase.Expression(ReStrStreet + hnr, RegexOptions.IgnoreCase);
			REStr02 = RegBase.Expression(ReStrStreet2 + hnr, RegexOptions.IgnoreCase);
			// Prepositional street names such as "Am Markt 3" or "In der Aue 7": the preposition,
			// two arbitrary characters, further letters, then the optional house number.
			REStr1 = RegBase.Expression(@"((am|im)|((in|an|auf|unter) *(der|dem|den))) .{2}[\p{L}]*" + hnr, RegexOptions.IgnoreCase);
			REStr2 = RegBase.Expression(@"(" + ReStrPlace + "|" + ReStrPOI + ")" + hnr, RegexOptions.IgnoreCase);
			// PO box keyword followed by three to seven digit-like characters; 'O' and 'l' are
			// accepted for 0 and 1 and single spaces may separate them. RBoxKey and RBoxValue
			// split a REBox hit into keyword and number in GetPBox.
			REBox = RegBase.Expression(@"(POFA|POSTFACH|P[ .,-]?O[ .,-]?BOX)[ .,-]*([Ol0-9]( *[Ol0-9]){2,6})", RegexOptions.IgnoreCase);
			RBoxKey = RegBase.Expression(@"(POFA|POSTFACH|P[ .,-]?O[ .,-]?BOX)", RegexOptions.IgnoreCase);
			RBoxValue = RegBase.Expression(@"([Ol0-9]( *[Ol0-9]){2,6})");
			// Legal-form suffixes (GmbH, GbR, AG, KG, OHG and variants, optionally "& Co" and
			// "KG") or business words; RECompany allows leading separators, while RECompanyLine
			// has none so a hit at index 0 means the line starts with the form.
			RECompany = RegBase.Expression(@"(([ ,.-]*([GC ]mbH|[GC]d?bR|AG|KG|OHG|Ges\.m\.b\.H|e\. ?K\.)([ ,.-]*[&+]?[ ,.-]*CO.?)?([ ,.-]*KG)?)|BÜRO|BURO|BUERO|CENTER|CENTRUM|Gesellschaft|Betrieb|Fachhandel|Fabrik)", RegexOptions.IgnoreCase);
			RECompanyLine = RegBase.Expression(@"((([GC ]mbH|[GC]d?bR|AG|KG|OHG|Ges\.m\.b\.H|e\. ?K\.)([ ,.-]*[&+]?[ ,.-]*CO.?)?([ ,.-]*KG)?)|BÜRO|BURO|BUERO|CENTER|CENTRUM|Gesellschaft|Betrieb|Fachhandel|Fabrik)", RegexOptions.IgnoreCase);
			REName = RegBase.Expression(@"[A-ZÜÄÖ]([a-züäöß]|[A-ZÜÄÖ])+(-[A-ZÜÄÖ]([a-züäöß]|[A-ZÜÄÖ])+)?");
			// Salutation "Herr", "Herrn" or "Frau", optionally preceded by a "z. Hd."-like
			// hand-over phrase and followed by "Prof" and/or "Dr", each with separators.
			REAnred = RegBase.Expression(@"(([ ,.-]*(z[ ,.-]*)?(Händen|Haenden|Hn?d?n?)[ ,.-]*)?(Herrn?|Frau)[ ,.-]*(Prof[ ,.-]*)?(Dr[ ,.-]*)?)");
			REFHead = RegBase.Expression("(Firma|Herr..?.?Frau..?.?Firma|Frau..?.?Herr..?.?Firma)");
			REPageNum = RegBase.Expression("{^[0-9]+$}");

			R = '@';
			ZipRExp = RegBase.Expression(@"([OliSZ0-9\" + R + "]( {0,2}[OliSZ0-9\\" + R + "]){4})", RegexOptions.IgnoreCase | RegexOptions.Compiled);
			// Active zip token: four or five consecutive characters from digits, O, l, i, S, Z and
			// the marker, case-insensitive; ProcessPage maps the letters to digits afterwards.
			ZipRExp = RegBase.Expression(@"([OliSZ0-9\" + R + "]{4,5})", RegexOptions.IgnoreCase | RegexOptions.Compiled);
		}

		/// <summary>
		/// Starts each result with an empty ValidZipWords list and a fresh address template from
		/// Resources.
		/// </summary>
		protected override RID PrepareResult()
		{
			ValidZipWords = new List<WordItem>();
			return Resources.CreateAddressTemplate();
		}

		/// <summary>
		/// Interpreter/database pairs for zip and forename lookups; created only once per instance
		/// and kept for later documents, and left null when master-data columns replace them.
		/// </summary>
		Interp ZipTCL = null;
		Interp ForeNameTCL = null;
		Database ZipDB = null;
		Database ForeNameDB = null;

		/// <summary>
		/// Copies an embedded resource to a temporary file, loads it into a database bound to the
		/// given interpreter, then deletes the temporary file.
		/// </summary>
		Database CreateDBFromRessourceFile(Interp TCL, String FileName)
		{
			String TempName = System.IO.Path.GetTempFileName();
			Resources.CopyFileFromResource(FileName, TempName);
			Database Res = CatDB4Context.CreateDBFromFile(TCL, TempName);
			System.IO.File.Delete(TempName);
			return Res;
		}

		/// <summary>
		/// Chooses between master-data columns and the built-in databases. A non-empty "DBTables"
		/// value must name an existing table whose configured columns are validated; otherwise all
		/// columns are cleared. The zip and forename databases are loaded only when the
		/// corresponding column is null and no database exists yet.
		/// </summary>
		protected override void PrepareDatabase(DGraph Cfg)
		{
			DNode Tabs = Cfg.Root.GetDescendant("DBTables");
			Boolean UseDefaultDB = Tabs == null || Tabs.Value == null || Tabs.GetValueString().Length == 0;
			if (!UseDefaultDB)
			{
				if (!CatDB4Context.TableExists(Tabs.GetValueString()))
					throw new ArgumentException("The table " + Tabs.GetValueString() + " does not exist in the master data!");
				ColName = CheckMasterColumn(Cfg, Tabs.GetValueString(), "name");
				ColFName = CheckMasterColumn(Cfg, Tabs.GetValueString(), "vname");
				ColCity = CheckMasterColumn(Cfg, Tabs.GetValueString(), "ort");
				ColZip = CheckMasterColumn(Cfg, Tabs.GetValueString(), "plz");
				ColStreet = CheckMasterColumn(Cfg, Tabs.GetValueString(), "stra");
				ColBox = CheckMasterColumn(Cfg, Tabs.GetValueString(), "postf");
				ColCompany = CheckMasterColumn(Cfg, Tabs.GetValueString(), "firma");
			}
			else
			{
				ColName = ColFName = ColCity = ColZip = ColStreet = ColBox = ColCompany = null;
			}

			if (ColZip == null)
				if (ZipDB == null)
				{
					ZipTCL = new InterpClass();
					ZipDB = CreateDBFromRessourceFile(ZipTCL, "plz.dump");
				}
			if (ColFName == null)
				if (ForeNameDB == null)
				{
					ForeNameTCL = new InterpClass();
					ForeNameDB = CreateDBFromRessourceFile(ForeNameTCL, "Vorname.dump");
				}
		}

		/// <summary>
		/// Zip words for which AnalyzeMultiLine completed an address; handed to RangeCopy when
		/// later multi-line windows are copied.
		/// </summary>
		List<WordItem> ValidZipWords = null;

		/// <summary>
		/// Returns line[a..b) without leading separators (space, apostrophe, period, comma, hyphen,
		/// optionally marker-prefixed) and trailing separators (optionally marker-suffixed), plus
		/// its trimmed start and end in a0/b0. Example a=0: ", Meier -" gives a0=2, b0=7 and
		/// "Meier". When nothing remains, los is empty, a0 stays and b0 equals a0.
		/// </summary>
		String StringPart(String line, Int32 a, Int32 b, out Int32 a0, out Int32 b0)
		{
			Regex MRE;
			Match Matched;

			MRE = RegBase.Expression(@"$-?([0-9]+)?$");
			Matched = MRE.Match(line, a, b - a);
			if (Matched.Success)
				b = b - a - Matched.Length;

			String los = line.Substring(a, b - a);
			MRE = RegBase.Expression(@"^(@?[ '.,-])*");
			Matched = MRE.Match(los);
			a0 = a + Matched.Length;

			MRE = RegBase.Expression(@"([ '.,-]@?)*$");
			Matched = MRE.Match(los);
			b0 = b - Matched.Length;

			if (b0 < a0)
				los = "";
			else
				los = line.Substring(a0, b0 - a0).Trim();
			a0 = line.IndexOf(los, a0);
			b0 = a0 + los.Length;
			return los;
		}

		/// <summary>
		/// Walks lines bottom-up so inserts and removals do not shift lines still to be visited.
		/// Empty lines are removed, and a line is split where the gap between adjacent words
		/// exceeds three average character widths of the left word. ZipLineNr is shifted so it
		/// keeps pointing at the line holding the zip word.
		/// </summary>
		void SplitLines(PageItem LineSet, ref Int32 ZipLineNr, WordItem ZipWord)
		{
			for (Int32 LineNr = LineSet.Count - 1; LineNr >= 0; LineNr--)
			{
				LineItem Line = LineSet[LineNr];
				if (Line.Count == 0)
				{
					if (LineNr < ZipLineNr)
						ZipLineNr--;
					LineSet.RemoveAt(LineNr);
					continue;
				}
				if (Line.Count == 1) continue;

				WordItem LastItem = Line[Line.Count - 1];
				for (Int32 Pos = Line.Count - 2; Pos >= 0; Pos--)
				{
					WordItem NextItem = Line[Pos];
					if (NextItem.Text.Length == 0) continue;
					// Average character width of the word; integer division gives 0 for boxes
					// narrower than the text length, in which case any positive gap splits the
					// line.
					Int32 CharWidht = (NextItem.Box.Right - NextItem.Box.Left) / NextItem.Text.Length;
					if (LastItem.Box.Left - NextItem.Box.Right > 3 * CharWidht)
					{
						LineSet.Insert(LineNr + 1, Line.GetRightPart(Pos + 1));
						LineSet[LineNr] = Line.GetLeftPart(Pos);
						Line = LineSet[LineNr];
						if (LineNr == ZipLineNr)
							if (LineSet[LineNr + 1].Text.Contains(ZipWord.Text))
								ZipLineNr++;
						if (LineNr < ZipLineNr)
							ZipLineNr++;
					}
					LastItem = NextItem;
				}
			}
		}

		/// <summary>
		/// Finds where the token ending at a match begins: skips separators directly left of the
		/// match, then walks left to the previous separator and returns the position after it (0 at
		/// line start). Example with " " separators: "Hauptstr. 5" matched at 5 finds no space to
		/// the left and returns 0.
		/// </summary>
		Int32 GetLeftLimit(Match FoundRe, String Line, String Separators)
		{
			Int32 Start = FoundRe.Index;
			Int32 End = Start + FoundRe.Length - 1;
			if (Start == 0)
				return 0;

			Int32 Flank;
			Flank = Start - 1;
			if (Separators.Contains(Line[Flank].ToString()))
			{
				for (Flank = Start - 1; Flank >= 0; Flank--)
					if (!Separators.Contains(Line[Flank].ToString()))
						break;
			}
			Int32 Left;
			for (Left = Flank - 1; Left >= 0; Left--)
				if (Separators.Contains(Line[Left].ToString()))
					break;
			if (Left < 0) Left = 0;
			if (Separators.Contains(Line[Left].ToString()))
				Left++;
			return Left;
		}

		/// <summary>
		/// Returns the position of the last word whose character index is at or before LineIndex,
		/// searching from the end; word 0 is the default when no later word qualifies.
		/// </summary>
		Int32 FieldByIndex(List<WordItem> Words, Int32 LineIndex)
		{
			for (Int32 i = Words.Count - 1; i > 0; i--)
				if (Words[i].Index <= LineIndex)
					return i;
			return 0;
		}

		/// <summary>
		/// Handles a "Firma"-type header: HeadFrag is the trimmed text after the header and Start
		/// its position. Companies whose text lies inside HeadFrag and starts after the header are
		/// widened to everything from Start to line end. Headers followed by four or fewer
		/// characters are ignored. The last CompanyMatches.Count list entries are taken as this
		/// line's companies.
		/// </summary>
		void CompleteCompanyFromHeadInMultiLineAddress(List<TypedItem> CompanyList, MatchCollection CompanyMatches, LineItem Line, Match HeadMatch)
		{
			String HeadFrag = Line.Text.Substring(HeadMatch.Index + HeadMatch.Length).Trim();
			Int32 Start = Line.Text.IndexOf(HeadFrag, HeadMatch.Index + HeadMatch.Length);

			Int32 Count = CompanyMatches.Count;
			Int32 CompanyIndex = CompanyList.Count - Count;
			if (HeadFrag.Length <= 4) return;

			for (Int32 p = 0; p < Count; p++)
			{
				Match CM = CompanyMatches[p];
				TypedItem CompanyItem = CompanyList[CompanyIndex + p];
				if (!HeadFrag.Contains(CompanyItem.Text)) continue;
				if (CompanyItem.Index <= Start) continue;
				// HeadFrag is cut just after this company so later matches are only accepted
				// inside the shortened fragment.
				HeadFrag = HeadFrag.Substring(0, HeadFrag.IndexOf(CompanyItem.Text) + CompanyItem.Text.Length);
				CompanyItem.Text = Line.Text.Substring(Start);
				CompanyItem.Index = Start;
				CompanyItem.LineNum = Line.LineNum;
				Page.FillBoundingBox(CompanyItem.Box, CompanyItem.Index, CompanyItem.Index + CompanyItem.Text.Length, Line);
			}
		}

		/// <summary>
		/// Builds a company from the token start left of the match (bounded by , ; - : /) through
		/// the match end on one physical line.
		/// </summary>
		TypedItem CompleteCompanyInSingleLineAddress(Match FoundRe, LineItem Line)
		{
			TypedItem CompanyItem = new TypedItem(ItemType.Company, Line.LineNum, Line.PageNum);
			Int32 Start = GetLeftLimit(FoundRe, Line.Text, @",;-:/");
			Int32 End = FoundRe.Index + FoundRe.Length - 1;
			CompanyItem.Text = Line.Text.Substring(Start, End - Start + 1);
			CompanyItem.Index = Start;
			Page.FillBoundingBox(CompanyItem.Box, Start, End, Line);
			return CompanyItem;
		}

		/// <summary>
		/// Builds a company on a line that may be merged from two physical lines. Lines of fewer
		/// than two words give null. On a single physical line the text runs from the token start
		/// to the match end, otherwise the whole line is taken. The start is then pulled left
		/// toward the street/box column chosen from LeftBounds.
		/// </summary>
		TypedItem CompleteCompanyInMultiLineAddress(Match FoundRe, LineItem Line, Int32 ZipBound, List<Int32> LeftBounds)
		{
			TypedItem CompanyItem = new TypedItem(ItemType.Company, Line.LineNum, Line.PageNum);
			Int32 Start = 0, End = Line.Text.Length - 1;
			if (Line.Count < 2) return null;
			if (Line[0].LineNum == Line[Line.Count - 1].LineNum)
			{
				Start = GetLeftLimit(FoundRe, Line.Text, @",;-:/");
				End = FoundRe.Index + FoundRe.Length - 1;
			}
			CompanyItem.Text = Line.Text.Substring(Start, End - Start + 1).Trim();
			Start = Line.Text.IndexOf(CompanyItem.Text);
			End = Start + CompanyItem.Text.Length - 1;
			CompanyItem.Index = Start;
			Page.FillBoundingBox(CompanyItem.Box, Start, End, Line);

			// LeftBounds is the caller's shared marker list; it is sorted in place and a 100000
			// sentinel is appended so the search below finds a position. Example: markers
			// [120,40,300], ZipBound 100, height 20 give sorted [40,120,300], first bound ≥20
			// right of the zip is 120 at 1, so FoundLeft = 40.
			LeftBounds.Sort();
			LeftBounds.Add(100000);
			Int32 BiggerIndex = -2;
			for (Int32 Pos = 0; Pos < LeftBounds.Count; Pos++)
				if (LeftBounds[Pos] - ZipBound >= Line[0].Box.Height())
				{
					BiggerIndex = Pos - 1;
					break;
				}
			LeftBounds.RemoveAt(LeftBounds.Count - 1);
			// BiggerIndex -2 means no position was found; -1 means the smallest marker already
			// lies a line height right of the zip, and the smallest marker is then used.
			if (BiggerIndex < -1) return CompanyItem;
			if (BiggerIndex < 0) BiggerIndex = 0;
			if (LeftBounds.Count == 0) return CompanyItem;
			Int32 FoundLeft = LeftBounds[BiggerIndex];

			// Moves the start left one character at a time, recomputing the box, until the
			// company's left edge is within one line height of the chosen column.
			while (CompanyItem.Box.Left - FoundLeft > Line[0].Box.Height())
			{
				Start--;
				if (Start < 0)
					break;
				Page.FillBoundingBox(CompanyItem.Box, Start, End, Line);
			}

			// Then moves Start further left until it sits on a word's start index, so the company
			// never begins mid-word; the loop ends at 0 at the latest.
			while (Start > 0)
			{
				Int32 Pos = 0;
				for (Pos = 0; Pos < Line.Count; Pos++)
				{
					if (Line[Pos].Index < Start)
						continue;
					break;
				}
				if (Pos >= Line.Count)
					Pos = Line.Count - 1;
				if (Line[Pos].Index == Start)
					break;
				Start--;
			}
			Page.FillBoundingBox(CompanyItem.Box, Start, End, Line);
			if (Start < 0) Start = 0;
			CompanyItem.Text = Line.Text.Substring(Start, End - Start + 1);
			return CompanyItem;
		}

		/// <summary>
		/// Expands a street match on a clone of the line into whole words. It starts at the word
		/// containing the token start and adds words up to the match end, stopping at a gap over
		/// twice the tallest height seen. Once a word with a digit is passed, the next word longer
		/// than one character also stops it. A prefix is then added and the start is extended left
		/// toward LeftBound.
		/// </summary>
		TypedItem CompleteMultiLineStreet(Int32 LeftBound, Match FoundRe, LineItem Line)
		{
			TypedItem Street = new TypedItem(ItemType.Street, Line.LineNum, Line.PageNum);
			Int32 Start = GetLeftLimit(FoundRe, Line.Text, " ");
			Int32 End = FoundRe.Index + FoundRe.Length - 1;

			Int32 FirstPos = 0, LineMaxHeight = 0;
			Line = Line.Clone();
			// Word indexes are recomputed on the clone so the word/character positions below agree
			// with Line.Text; the caller's line is left untouched.
			Line.SetIndexValues();
			for (; FirstPos < Line.Count; FirstPos++)
			{
				LineMaxHeight = Math.Max(LineMaxHeight, Line[FirstPos].Box.Height());
				if (Line[FirstPos].Index >= Start)
					break;
			}
			if (Line[FirstPos].Index > Start) FirstPos--;
			if (FirstPos < 0) FirstPos = 0;

			Int32 LastKnowRight = Line[FirstPos].Box.Right;
			Int32 LastPos = FirstPos;
			Boolean IsAlreadyNumber = false;
			for (; LastPos < Line.Count; LastPos++)
			{
				LineMaxHeight = Math.Max(LineMaxHeight, Line[LastPos].Box.Height());
				if (IsAlreadyNumber)
					if (Line[LastPos].Text.Length > 1)
					{
						LastPos--;
						break;
					}

				if (Line[LastPos].Index >= End) break;
				if (Line[LastPos].Box.Left - LastKnowRight > LineMaxHeight * 2)
				{
					break;
				}
				// Replacing "5tr" avoids counting the 5 of a misread "Str" as the house number.
				IsAlreadyNumber |= Regex.IsMatch(Line[LastPos].Text.Replace("5tr", "Str"), "[0-9]");
				LastKnowRight = Line[LastPos].Box.Right;
			}
			if (LastPos == Line.Count) LastPos--;
			if (Line[LastPos].Index - Line[LastPos].Length > End)
				LastPos--;
			End = Line[LastPos].Index + Line[LastPos].Length;
			if (End >= Line.Text.Length) End = Line.Text.Length - 1;
			while (Line.Text[End] == ' ')
			{
				End--;
				if (End < Start)
					break;
			}
			if (End < Start) End = Start;

			Start = Line[FirstPos].Index;
			while (Line.Text[Start] == ' ')
			{
				Start++;
				if (Start > End)
					break;
			}
			if (Start > End) Start = End;
			String Leftstring = Line.Text.Substring(0, Start);
			Regex RePrefix = RegBase.Expression(ReStrPrefix);
			Match PreFixMatch = RePrefix.Match(Leftstring.ToLower());
			// Takes in a positional prefix ending one character before Start, e.g. "Oberer
			// Hauptstr. 3": "oberer" ends so that PreEnd 7 equals Start 7, and Start becomes 0.
			if (PreFixMatch.Success)
			{
				Int32 PreIndex = PreFixMatch.Index;
				Int32 PreEnd = PreIndex + PreFixMatch.Length + 1;
				if (PreEnd == Start)
					Start = PreIndex;
			}

			Street.Text = Line.Text.Substring(Start, End - Start + 1);
			Street.Index = Start;
			Page.FillBoundingBox(Street.Box, Start, End+1, Line);
			// Extends left while the street box starts right of LeftBound (the zip's left edge).
			// It stops before a digit, slash, colon, comma or quote, or before a jump of more than
			// three street heights.
			while (Street.Box.Left > LeftBound)
			{
				Start--;
				if (Start < 0)
					break;
				if ("0123456789\\/:,\"".Contains(Line.Text[Start].ToString()))
				{
					Start++;
					break;
				}
				BoxClass BC = new BoxClass();
				Page.FillBoundingBox(BC, Start, End, Line);
				if (Street.Box.Left - BC.Left > 3 * Street.Box.Height())
					break;
				Street.Box.Left = Math.Min(Street.Box.Left, BC.Left);
			}
			if (Start < 0) Start = 0;
			Street.Text = Line.Text.Substring(Start, End - Start + 1);
			return Street;
		}

		/// <summary>
		/// Builds a street on one line. A match ending in "str" that is directly followed by a
		/// letter is rejected with null, as it is part of a longer word. The text then runs from
		/// the token start (with any positional prefix) to the match end, trimmed of space , : ;.
		/// </summary>
		TypedItem CompleteSingleLineStreet(Match FoundRe, LineItem Line)
		{
			String StreetPart = FoundRe.Value.ToLower();
			if (StreetPart.EndsWith("str"))
			{
				Int32 Pos = FoundRe.Index + 3;
				if (Pos < Line.Text.Length)
				{
					String Needle = Line.Text.Substring(Pos).ToUpper();
					if ("ABCDEFGHIJKLMNOPQRSTUVWXYZÖÜ".Contains(Needle.Substring(0, 1)))
						return null;
				}
			}

			TypedItem Street = new TypedItem(ItemType.Street, Line.LineNum, Line.PageNum);
			Int32 Start = GetLeftLimit(FoundRe, Line.Text, " ");
			Int32 End = FoundRe.Index + FoundRe.Length - 1;
			String HeadString = Line.Text.Substring(0, Start);
			Regex RePrefix = RegBase.Expression(ReStrPrefix);
			Match PreFixMatch = RePrefix.Match(HeadString.ToLower());
			if (PreFixMatch.Success)
			{
				Int32 PreIndex = PreFixMatch.Index;
				Int32 PreEnd = PreIndex + PreFixMatch.Length + 1;
				if (PreEnd == Start)
					Start = PreIndex;
			}
			Street.Text = Line.Text.Substring(Start, End - Start + 1);
			Street.Text = Street.Text.Trim(new Char[] { ' ', ',', ':', ';' });
			// Position is found again after trimming; IndexOf returns the first occurrence of the
			// text in the line.
			Start = Line.Text.IndexOf(Street.Text);
			End = Start + Street.Text.Length - 1;
			Street.Index = Start;
			Page.FillBoundingBox(Street.Box, Start, End + 1, Line);
			return Street;
		}

		/// <summary>
		/// Takes the regex hit unchanged as the street, with its box filled from the match range.
		/// </summary>
		TypedItem GetStreet(Match FoundRe, LineItem Line)
		{
			TypedItem Street = new TypedItem(ItemType.Street, Line.LineNum, Line.PageNum);
			Int32 Start = FoundRe.Index;
			Int32 End = FoundRe.Index + FoundRe.Length;
			Street.Text = FoundRe.Value;
			Street.Index = Start;
			Page.FillBoundingBox(Street.Box, Start, End, Line);
			return Street;
		}

		/// <summary>
		/// Splits a PO box hit into keyword and number. The item's text, index and box describe
		/// only the number, while LeftMarker holds the left edge of a second box filled up to the
		/// number's start. BestFit compares that LeftMarker with the zip box.
		/// </summary>
		TypedItem GetPBox(Match FoundRe, LineItem Line)
		{
			TypedItem PBox = new TypedItem(ItemType.POBox, Line.LineNum, Line.PageNum);

			String BoxTxt = FoundRe.Value;

			Match BoxKeyMatch = RBoxKey.Match(BoxTxt);
			String BoxNumberPart = BoxTxt.Substring(BoxKeyMatch.Index + BoxKeyMatch.Length);
			Match BoxValueMatch = RBoxValue.Match(BoxNumberPart);
			Int32 BoxIndice = FoundRe.Index + BoxKeyMatch.Length + BoxValueMatch.Index;
			Page.FillBoundingBox(PBox.Box, BoxIndice, BoxIndice + BoxValueMatch.Length, Line);
			IRect KeyBox = PBox.Box.Copy();
			Page.FillBoundingBox(KeyBox, BoxKeyMatch.Index, BoxIndice, Line);

			PBox.Index = BoxIndice;
			PBox.Text = BoxValueMatch.Value;
			PBox.LeftMarker = KeyBox.Left;

			return PBox;
		}

		/// <summary>
		/// Derives a last name next to a found forename, preferring text right of the forename's
		/// word and falling back to text left of it; returns null without a forename, or when the
		/// last name is empty or starts with a digit.
		/// </summary>
		TypedPair GetNames(TypedItem ForeName, LineItem Line)
		{
			if (ForeName == null) return null;
			if (ForeName.Text.Trim().Length == 0) return null;
			
			Int32 WordIndex = FieldByIndex(Line, ForeName.Index);
			WordItem Word = Line[WordIndex];
			TypedItem LastName = new TypedItem(ItemType.LastName, Line.LineNum, Line.PageNum);
			String Rightstring = Line.Text.Substring(Word.Index + Word.Text.Length).Trim();
			String Leftstring = Line.Text.Substring(0, Word.Index).Trim();

			Int32 RS, RE, LS, LE;
			Int32 Space = Rightstring.IndexOf(' ');
			Int32 Space0, LastEnd = 0;
			// When the first word after the forename is shorter than four characters, the cut
			// moves to the first later space that follows a segment longer than three characters.
			// Example: "von Meier Str" cuts at 9 and yields "von Meier".
			if (Space < 4)
				while (LastEnd + Space + 1 < Rightstring.Length)
				{
					if (Space < 0)
						break;
					Space0 = Rightstring.IndexOf(' ', Space + LastEnd + 1);
					LastEnd = Space0 - Space;
					Space = Space0;
					if (LastEnd > 3)
						break;
				}
			if (Space >= 0)
				Rightstring = StringPart(Rightstring, 0, Space, out RS, out RE);
			else
			{
				RS = 0;
				RE = Rightstring.Length;
			}

			Leftstring = StringPart(Leftstring, 0, Leftstring.Length, out LS, out LE);
			if (Rightstring.Length > 1)
			{
				LastName.Text = Rightstring;
				Int32 End = Word.Index + Word.Text.Length;
				Page.FillBoundingBox(LastName.Box, End + RS, End + RE, Line);
			}
			else if (Leftstring.Length > 1)
			{
				LastName.Text = Leftstring;
				Page.FillBoundingBox(LastName.Box, LS, LE, Line);
			}
			if (LastName.Text.Length == 0) return null;
			if ("0123456789".Contains(LastName.Text.Substring(0, 1))) return null;

			TypedPair Pair = new TypedPair(ItemType.ForeName, ItemType.LastName, Line.LineNum, Line.LineNum, Line.PageNum);
			Pair.KeyItem = ForeName;
			Pair.ValueItem = LastName;
			return Pair;
		}

		/// <summary>
		/// Builds a Title/LastName pair from a salutation match; returns null unless
		/// NameFromTitleFound finds a name.
		/// </summary>
		TypedPair GetTitleAndName(Int32 LeftBound, Match FoundRe, Int32 LineNr, PageItem Lines)
		{
			Boolean NameFound;
			TypedPair Res = new TypedPair(ItemType.Title, ItemType.LastName, LineNr, LineNr, Lines[0].PageNum);
			TypedItem TitleItem = Res.KeyItem;
			TitleItem.Index = FoundRe.Index;
			TitleItem.Text = FoundRe.Value.Trim();
			Page.FillBoundingBox(TitleItem.Box, TitleItem.Index, TitleItem.Index + TitleItem.Text.Length - 1, Lines[LineNr]);
			LineItem Line = Lines[LineNr];
			Int32 RightStart = TitleItem.Index + TitleItem.Text.Length;
			LineItem RestLine = Line.GetRight(RightStart);
			// With text left after the title, that line is temporarily replaced in Lines by its
			// right remainder so the name search starts after the title, then the original line is
			// put back.
			if (RestLine.Text.Trim().Length > 0)
			{
				Lines[LineNr] = RestLine;
				NameFound = NameFromTitleFound(LeftBound, Res, LineNr, Lines);
				Lines[LineNr] = Line;
			}
			else
				NameFound = NameFromTitleFound(LeftBound, Res, LineNr + 1, Lines);
			if (NameFound)
				return Res;
			return null;
		}

		/// <summary>
		/// Searches downward recursively for the name after a title. Empty lines and lines without
		/// a capitalized word among their first four characters are skipped. The search gives up
		/// past the last line or when the line starts more than three title heights below the
		/// title. A capitalized word that begins a street on that line is skipped as well.
		/// </summary>
		Boolean NameFromTitleFound(Int32 LeftBound, TypedPair NameTitle, Int32 LineNr, PageItem Lines)
		{
			if (LineNr >= Lines.Count) return false;
			TypedItem Street = null;
			LineItem Line = Lines[LineNr];
			if (Line.Count == 0)
				return NameFromTitleFound(LeftBound, NameTitle, LineNr + 1, Lines);
			if (Line[0].Box.Top - NameTitle.KeyItem.Box.Bottom > 3 * NameTitle.KeyItem.Box.Height())
				return false;
			LineItem BaseLine = Line;
			Match ReMatch = REName.Match(BaseLine.Text);
			if (!ReMatch.Success)
				return NameFromTitleFound(LeftBound, NameTitle, LineNr + 1, Lines);
			if (ReMatch.Index > 3)
				return NameFromTitleFound(LeftBound, NameTitle, LineNr + 1, Lines);

			Match StreetFromline = REStr0.Match(BaseLine.Text);
			if (!StreetFromline.Success)
				StreetFromline = REStr02.Match(BaseLine.Text);
			Match Street1Match = REStr1.Match(BaseLine.Text);
			Match Street2Match = REStr2.Match(BaseLine.Text);

			if (StreetFromline.Success)
				Street = CompleteMultiLineStreet(LeftBound, StreetFromline, BaseLine);
			else if (Street1Match.Success)
				Street = GetStreet(Street1Match, BaseLine);
			else if (Street2Match.Success)
				Street = CompleteMultiLineStreet(LeftBound, Street2Match, BaseLine);
			if (Street != null)
				if (Street.Index == ReMatch.Index)
					return NameFromTitleFound(LeftBound, NameTitle, LineNr + 1, Lines);

			TypedItem LastName = NameTitle.ValueItem;
			LastName.Index = ReMatch.Index;
			LastName.Text = ReMatch.Value;
			Page.FillBoundingBox(LastName.Box, LastName.Index, LastName.Index + LastName.Text.Length - 1, BaseLine);
			return true;
		}

		/// <summary>
		/// Returns the first word of at least three non-space characters that the forename database
		/// accepts. The tolerance is the word's marker count plus one, and the forename text is
		/// taken from the database, not from the line. Without a forename database it returns null.
		/// </summary>
		TypedItem SearchForeName(LineItem Line, Int32 Start, Int32 End)
		{
			if (ForeNameDB == null) return null;
			try
			{
				foreach (WordItem i in Line)
				{
					if (i.Text.Length == 0) continue;
					String ItemText = Line.Text.Substring(i.Index, i.Text.Length);
					if (ItemText.Trim().Length < 3) continue;
					Int32 Rejects = CountRejects(ItemText, '@');

					Object[] TCLRes = (Object[])ForeNameDB.FullMatch("vornamen", new Object[] { "Vorname" }, new Object[] { ItemText }, new Object[] { Rejects + 1 }, 1000);
					foreach (Int32 j in TCLRes)
					{
						TypedItem ForeName = new TypedItem(ItemType.ForeName, Line.LineNum, Line.PageNum);
						ForeName.Index = i.Index;
						ForeName.Text = ForeNameDB.Select("vornamen", "Vorname", j);
						Page.FillBoundingBox(ForeName.Box, ForeName.Index, ForeName.Index + ForeName.Text.Length - 1, Line);
						return ForeName;
					}
				}
				return null;
			}
			catch (Exception E)
			{
				String Mess = E.Message;
				throw;
			}
		}

		static TypedItem BestFit(List<TypedItem> Items, IRect RefBox, Int32 MaxOffset)
		{
			return (TypedItem)GBestFit(Items, RefBox, MaxOffset);
		}

		static TypedPair BestFit(List<TypedPair> ItemPairs, IRect RefBox, Int32 MaxOffset)
		{
			return (TypedPair)GBestFit(ItemPairs, RefBox, MaxOffset);
		}

		/// <summary>
		/// Shared selection for items or pairs (pairs are judged by their key item). Items
		/// overlapping RefBox are skipped. HorDiv is the LeftMarker's horizontal distance and
		/// VerDiv how far the item starts above RefBox; the first eligible item always wins, as
		/// both bests start at 32767. Example with MaxOffset 30: best at HorDiv 2, VerDiv 30, then
		/// HorDiv 0, VerDiv 60 passes every test and replaces it.
		/// </summary>
		static Object GBestFit(Object ItemList, IRect RefBox, Int32 MaxOffset)
		{
			List<TypedItem> ItemItemList = null;
			List<TypedPair> ItemPairList = null;
			if (ItemList.GetType() == typeof(List<TypedItem>))
				ItemItemList = (List<TypedItem>)ItemList;
			else
				ItemPairList = (List<TypedPair>)ItemList;
			Int32 ItemCount;
			if (ItemItemList != null)
				if (ItemItemList.Count == 0) return null;
			if (ItemPairList != null)
				if (ItemPairList.Count == 0) return null;
			if (ItemPairList == null)
				ItemCount = ItemItemList.Count;
			else
				ItemCount = ItemPairList.Count;

			Object BestItem = null;
			TypedItem SearchedItem;
			Int32 HorizonDiv = 32767, VerticalDiv = 32767;
			Int32 ItemWordLen = 0;
			Int32 ItemLen = 0;

			System.Drawing.Rectangle RefRect = new System.Drawing.Rectangle(RefBox.Left, RefBox.Top, RefBox.Width(), RefBox.Height());
			for (Int32 NextNum = 0; NextNum < ItemCount; NextNum++)
			{
				//Item will be null if it vanished in the list.
				Object NextObject;
				if (ItemPairList != null)
				{
					NextObject = ItemPairList[NextNum];
					// Pair lists can hold null entries because AnalyzeMultiLine adds
					// GetTitleAndName results unchecked.
					if (NextObject == null) continue;
					SearchedItem = ItemPairList[NextNum].KeyItem;
					ItemLen = ItemPairList[NextNum].KeyItem.Text.Length + ItemPairList[NextNum].ValueItem.Length;
					ItemWordLen = Math.Abs(ItemPairList[NextNum].ValueItem.Box.Right - ItemPairList[NextNum].KeyItem.Box.Left);
				}
				else
				{
					NextObject = ItemItemList[NextNum];
					SearchedItem = ItemItemList[NextNum];
					ItemWordLen = Math.Abs(SearchedItem.Box.Right - SearchedItem.Box.Left);
					ItemLen = SearchedItem.Text.Length;
				}
				System.Drawing.Rectangle IRect = new System.Drawing.Rectangle(SearchedItem.Box.Left, SearchedItem.Box.Top, SearchedItem.Box.Width(), SearchedItem.Box.Height());
				if (!System.Drawing.Rectangle.Intersect(RefRect, IRect).IsEmpty) continue;
				if (ItemLen > 0)
					ItemWordLen /= ItemLen;
				else
					ItemWordLen = 20;
				Int32 HorDiv = Math.Abs(SearchedItem.LeftMarker - RefBox.Left);
				Int32 VerDiv = RefBox.Top - SearchedItem.Box.Top;
				// Items starting below the reference top are kept only if aligned within 3 units
				// and at most two item heights lower.
				if (VerDiv < 0)
				{
					if (Math.Abs(HorDiv) > 3) continue;
					if (SearchedItem.Box.Height() * 2 + VerDiv < 0) continue;
				}
				if (VerDiv < MaxOffset && VerDiv > VerticalDiv) continue;
				//Das sind die unabhaengigen Bedingungen (ohne fall-throughs):
				//Alles, was weiter links als das Best-Fit anfaengt, bleibt draußen.
				if (HorDiv - HorizonDiv > 5)
					if (VerticalDiv - VerDiv <= MaxOffset * 2)
						continue;
				//Alles, was um mehr als MaxOffset*2 unter den Best-Fit liegt, bleibt draußen
				if (VerDiv - VerticalDiv > MaxOffset * 2)
					continue;
				//Alles, was halb so hoch und links von Best-Fit liegt ist ausgeschlossen.
				if (VerticalDiv < MaxOffset * 2 && HorDiv > HorizonDiv)
					continue;
				//Wenn gleiche Ebene muss das letzte Wort kleiner sein, wenn es schon gefunden wurde.
				if (HorDiv == HorizonDiv)
					if (VerDiv == VerticalDiv)
					{
						Int32 IHoehe = SearchedItem.Box.Height();
						Int32 BHoehe = ((TypedItem)BestItem).Box.Height();
						if (IHoehe > BHoehe) continue;
					}

				BestItem = NextObject;
				HorizonDiv = HorDiv;
				VerticalDiv = VerDiv;
			}
			return BestItem;
		}

		/// <summary>
		/// True when the text starts with a letter and contains a run of digits.
		/// </summary>
		static Boolean HasNumber(String StreetCand)
		{
			if (StreetCand.Length == 0) return false;
			if (!"ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜ".Contains(StreetCand.ToUpper().Substring(0, 1))) return false;
			String PatternHnr = @"((([., -]*[0-9]+[a-e]?( *[., -] *[0-9]+[a-e]?)?))?)";
			PatternHnr = @"((([., -]*[0-9]+)))";
			Regex RE = RegBase.Expression(PatternHnr);
			Match M = RE.Match(StreetCand);
			return M.Length > 0;
		}

		/// <summary>
		/// Picks a street relative to RefBox, starting from the first item. A later item replaces
		/// the current one unless the current has a number and it does not, both start below
		/// RefBox's bottom, or it is over three RefBox heights farther horizontally or one height
		/// farther vertically. It also loses at equal vertical distance when shorter.
		/// </summary>
		static TypedItem BestStreetInList(List<TypedItem> Items, IRect RefBox)
		{
			if (Items.Count == 0) return null;
			if (Items.Count == 1) return Items[0];
			TypedItem I = Items[0], NI;
			Boolean IHasNumber = HasNumber(I.Text);
			Boolean IOverRef = I.Box.Top < RefBox.Bottom;
			Int32 IHorDiv = Math.Abs(RefBox.Left - I.Box.Left), INHorDiv;
			Int32 IVerDiv = Math.Abs(RefBox.Top - I.Box.Top), INVerDiv;
			Boolean NIHasNumber;
			Boolean NIOverRef;
			for (Int32 NextNum = 1; NextNum < Items.Count; NextNum++)
			{
				NI = Items[NextNum];
				NIHasNumber = HasNumber(NI.Text);
				NIOverRef = NI.Box.Top < RefBox.Bottom;
				INHorDiv = Math.Abs(RefBox.Left - NI.Box.Left);
				INVerDiv = Math.Abs(RefBox.Top - NI.Box.Top);
				if (IHasNumber && !NIHasNumber) continue;
				if (!IOverRef && !NIOverRef) continue;
				if (INHorDiv - IHorDiv > RefBox.Height() * 3) continue;
				if (INVerDiv - IVerDiv > RefBox.Height()) continue;
				if ((INVerDiv == IVerDiv) && NI.Length < I.Length)
					continue;
				I = NI;
				IHasNumber = NIHasNumber;
				IOverRef = NIOverRef;
				IHorDiv = INHorDiv;
				IVerDiv = INVerDiv;
			}
			return I;
		}
		Int32 StoreStreet(IRow Row, TypedItem Street)
		{
			return StoreItem(Row, Street, "STREETHNR");
		}

		Int32 StorePBox(IRow Row, TypedItem BoxItem)
		{
			return StoreItem(Row, BoxItem, "POBOX");
		}

		Int32 StoreCompany(IRow Row, TypedItem CompanyItem)
		{
			return StoreItem(Row, CompanyItem, "COMPANY");
		}

		/// <summary>
		/// Stores the last name when present, then the title or forename; the returned value comes
		/// from the key item's store, or 0 when the key is neither.
		/// </summary>
		Int32 StorePerson(IRow Row, TypedPair Person)
		{
			if (Person.ValueItem.Type == ItemType.LastName)
				StoreItem(Row, Person.ValueItem, "NAME");
			if (Person.KeyItem.Type == ItemType.Title)
				return StoreItem(Row, Person.KeyItem, "TITLE");
			else if (Person.KeyItem.Type == ItemType.ForeName)
				return StoreItem(Row, Person.KeyItem, "FORENAME");
			return 0;
		}

		/// <summary>
		/// Stores the company, then overwrites its characters in Line.Text with spaces. Later
		/// searches on the same line no longer see it, and equal length keeps every index valid.
		/// Returns the company's start index.
		/// </summary>
		Int32 CompleteAndStoreCompany(IRow Row, Match FoundRe, LineItem Line)
		{
			TypedItem CompanyItem = CompleteCompanyInSingleLineAddress(FoundRe, Line);
			StoreCompany(Row, CompanyItem);
			Int32 End = FoundRe.Index + FoundRe.Length - 1;
			String Kill = "";
			for (Int32 i = 0; i < CompanyItem.Text.Length; i++)
				Kill += " ";
			Kill = Line.Text.Substring(0, CompanyItem.Index) + Kill + Line.Text.Substring(End + 1);
			Line.Text = Kill;
			return CompanyItem.Index;
		}

		/// <summary>
		/// Writes forename and last name straight into the FORENAME and NAME fields instead of
		/// going through StoreItem.
		/// </summary>
		Boolean FindAndStoreNames(Int32 PageNum, IRow Row, LineItem Line)
		{
			TypedItem ForeName = SearchForeName(Line, 0, Line.Text.Length - 1);
			TypedPair Names = GetNames(ForeName, Line);
			if (Names == null) return false;
			IField FN = (IField)Row.Regions.get_Item("FORENAME");
			ForeName.Box.AssignTo(FN.BoundingBox);
			FN.Value.Text = ForeName.Text;
			IField LType = (IField)Row.Regions.get_Item("NAME");
			Names.ValueItem.Box.AssignTo(LType.BoundingBox);
			LType.Value.Text = Names.ValueItem.Text;
			return true;
		}

		/// <summary>
		/// Collects candidates from all lines of the window except the zip line: streets, PO boxes,
		/// salutation names and forename/last-name pairs, then companies. It picks one per kind by
		/// position relative to the zip box, resolves street against PO box and stores the winners.
		/// Empty zip and city fields are filled last. Returns false when the zip text is empty or
		/// nothing was found.
		/// </summary>
		Boolean AnalyzeMultiLine(Int32 PageNum, IRow Row, PageItem LineSet, Int32 ZipLineNr, WordItem ZipWord, WordItem CityWord)
		{
			try
			{
				IRect ZipBox = ZipWord.Box;
				List<TypedItem> Street = new List<TypedItem>();
				List<TypedItem> PBoxes = new List<TypedItem>();
				List<TypedItem> Companies = new List<TypedItem>();
				List<TypedPair> LastNames = new List<TypedPair>();

				if (ZipWord == null) return false;
				if (ZipWord.Text.Length == 0) return false;

				for (Int32 n = 0; n < LineSet.Count; n++)
				{
					try
					{
						if (n == ZipLineNr) continue;
						LineItem L = LineSet[n];
						LineItem IsLine = L.Clone();
						// The clone gets "slr", "Slr" and "5tr" corrected to "str"/"Str"; the
						// replacements keep the length, so match positions fit the original line
						// too.
						IsLine.Text = L.Text.Replace("slr", "str").Replace("Slr", "Str").Replace("5tr", "Str");
						MatchCollection StreetMatch = REStr0.Matches(IsLine.Text);
						if (StreetMatch.Count == 0)
							StreetMatch = REStr02.Matches(IsLine.Text);
						MatchCollection Street1Match = REStr1.Matches(IsLine.Text);
						MatchCollection Street2Match = REStr2.Matches(IsLine.Text);
						MatchCollection PBoxMatch = REBox.Matches(L.Text);
						foreach (Match M in StreetMatch)
						{
							// A bare "str" is accepted only at line end or before a digit or
							// space.
							if (M.Value.ToUpper() == "STR")
							{
								Int32 Location = M.Index + 3;
								String NextChar = "";
								if (Location < L.Text.Length)
									NextChar = L.Text.Substring(Location, 1);
								if (NextChar.Length != 0)
									if (!"0123456789 ".Contains(NextChar))
										continue;
							}
							Street.Add(CompleteMultiLineStreet(ZipWord.Box.Left, M, IsLine));
						}
						foreach (Match M in Street1Match)
							Street.Add(GetStreet(M, IsLine));
						foreach (Match M in Street2Match)
						{
							TypedItem StreetItem = CompleteMultiLineStreet(ZipWord.Box.Left, M, IsLine);
							/* Falls eine Straße am rechten Rand der Spalte liegt, muss
							 * Weiter rechts die Stadt stehen.
							 */
							if (StreetItem.Box.Left > CityWord.Box.Left)
								continue;
							Street.Add(StreetItem);
						}
						foreach (Match M in PBoxMatch)
							PBoxes.Add(GetPBox(M, L));
						MatchCollection AnredeMatch = REAnred.Matches(L.Text);
						foreach (Match M in AnredeMatch)
							LastNames.Add(GetTitleAndName(ZipWord.Box.Left, M, n, LineSet));

						TypedItem ForeName = SearchForeName(L, 0, L.Text.Length);
						if (ForeName != null)
						{
							TypedPair Names = GetNames(ForeName, L);
							if (Names != null)
							{
								// Forename pairs whose last name consists entirely of a company
								// form are dropped.
								Match Cmatch = RECompanyLine.Match(Names.ValueItem.Text);
								if (Cmatch.Length != Names.ValueItem.Text.Length)
									LastNames.Add(Names);
							}
						}

						MatchCollection PBoxMatches = REBox.Matches(L.Text);
						foreach (Match M in PBoxMatches)
							PBoxes.Add(GetPBox(M, L));
					}
					catch (Exception E)
					{
						String Mess = E.Message;
						throw;
					}
				}

				// Left edges of all street and PO box candidates;
				// CompleteCompanyInMultiLineAddress uses them to align companies with the address
				// column.
				List<Int32> LeftMarkers = new List<int>();
				foreach (TypedItem I in Street)
					LeftMarkers.Add(I.LeftMarker);
				foreach (TypedItem I in PBoxes)
					LeftMarkers.Add(I.LeftMarker);

				for (Int32 M = 0; M < LineSet.Count; M++)
				{
					try
					{
						LineItem Line = LineSet[M];
						LineItem MLine = null;
						MatchCollection CompanyMatch = RECompanyLine.Matches(Line.Text);
						// A company form at the very start of a line is joined to a copy of the
						// previous line, as in a name wrapped before its legal form. Other forms
						// count only at index 3 or later and when followed by a space or the line
						// end.
						if (CompanyMatch.Count > 0)
							if (CompanyMatch[0].Index == 0)
							{
								if (M == 0) continue;
								MLine = LineSet[M - 1].Clone();
								WordItem NextComp = new WordItem(Line.LineNum, Line.PageNum);
								Match CMatch = CompanyMatch[0];
								NextComp.Text = CMatch.Value;
								NextComp.Index = MLine.Count;
								Page.FillBoundingBox(NextComp.Box, CMatch.Index, CMatch.Index + CMatch.Value.Length-1, Line);
								MLine.Add(NextComp);
								MLine.Text += " " + NextComp.Text;
								TypedItem CompanyItem = CompleteCompanyInMultiLineAddress(CompanyMatch[0], MLine, ZipWord.Box.Left, LeftMarkers);
								if (CompanyItem != null)
									Companies.Add(CompanyItem);
							}
							else
							{
								CompanyMatch = RECompany.Matches(Line.Text);
								foreach (Match M0 in CompanyMatch)
								{
									if (M0.Index < 3) continue;
									if (M0.Index + M0.Length < Line.Text.Length)
										if (Line.Text[M0.Index + M0.Length] != ' ')
											continue;
									TypedItem CompanyItem = CompleteCompanyInMultiLineAddress(M0, Line, ZipWord.Box.Left, LeftMarkers);
									if (CompanyItem != null)
										Companies.Add(CompanyItem);
								}
							}
						MatchCollection FatherHeadMatch = REFHead.Matches(Line.Text);
						foreach (Match M0 in FatherHeadMatch)
							CompleteCompanyFromHeadInMultiLineAddress(Companies, CompanyMatch, Line, M0);
					}
					catch (Exception E)
					{
						String Mess = E.Message;
						throw;
					}
				}

				// Average zip character width; MaxOffset is three of them, e.g. a 250-unit box for
				// "50733" gives 50 and an offset of 150.
				Int32 HorizDiv = (ZipBox.Right - ZipBox.Left) / ZipWord.Text.Length;

				TypedItem StreetT = BestStreetInList(Street, ZipBox);
				TypedItem PBoxT = BestFit(PBoxes, ZipBox, 3 * HorizDiv);
				TypedItem CompanyT = BestFit(Companies, ZipBox, 3 * HorizDiv);
				TypedPair NamesT = BestFit(LastNames, ZipBox, 3 * HorizDiv);

				// With no street and no PO box, but a company or name present, a second, looser
				// pattern is run over all lines and the best hit becomes the street.
				if (StreetT == null)
					if (PBoxT == null)
					{
						if (CompanyT == null)
							if (NamesT == null)
								return false;
						Street.Clear();
						for (Int32 i = 0; i < LineSet.Count; i++)
						{
							LineItem L = LineSet[i];
							LineItem ISearch = L.Clone();
							Regex StreetSearch = RegBase.Expression("[\\p{L}]{2}\\[\\p{L}]* \\d\\[\\p{L}]?");
							MatchCollection StreetMatch = StreetSearch.Matches(ISearch.Text);
							foreach (Match M in StreetMatch)
								Street.Add(CompleteMultiLineStreet(ZipWord.Box.Left, M, ISearch));
						}
						StreetT = BestFit(Street, ZipBox, 3 * HorizDiv);
					}

				// When both a street and a PO box exist, one above the zip wins over one that is
				// not. Otherwise the one more than 10 units farther vertically is dropped.
				// Example: street 40 and box 20 above give a difference of 20, so the street is
				// dropped.
				if (StreetT != null)
					if (PBoxT != null)
					{
						Int32 StreetHorDiv = Math.Abs(StreetT.Box.Left - ZipBox.Left);
						Int32 StreetVerDiv = Math.Abs(StreetT.Box.Top - ZipBox.Top);
						Int32 PBoxHorDiv = Math.Abs(PBoxT.Box.Left - ZipBox.Left);
						Int32 PBoxVerDiv = Math.Abs(PBoxT.Box.Top - ZipBox.Top);
						Boolean StreetOver = StreetT.Box.Top < ZipBox.Top;
						Boolean PBoxOver = PBoxT.Box.Top < ZipBox.Top;
						if (StreetOver & !PBoxOver) PBoxT = null;
						else
							if (!StreetOver & PBoxOver) StreetT = null;
						else
						{
							if (PBoxVerDiv < StreetVerDiv)
								if (StreetVerDiv - PBoxVerDiv > 10)
									StreetT = null;
							if (StreetVerDiv < PBoxVerDiv)
								if (PBoxVerDiv - StreetVerDiv > 10)
									PBoxT = null;
						}
					}
				if (StreetT != null)
					StoreStreet(Row, StreetT);
				if (PBoxT != null)
					StorePBox(Row, PBoxT);
				if (CompanyT != null)
					StoreCompany(Row, CompanyT);
				if (NamesT != null)
					StorePerson(Row, NamesT);

				//Das Firma: sollte oben gefunden sein.
				if (NamesT == null && CompanyT == null)
				{
					TypedItem FirstBaseItem = PBoxT;
					if (StreetT != null)
						FirstBaseItem = StreetT;
					if (FirstBaseItem != null)
						for (Int32 LineCount = LineSet.Count - 1; LineCount >= 0; LineCount--)
						{
							LineItem Line = LineSet[LineCount];
							if (Line.LineNum >= FirstBaseItem.LineNum) continue;
							CompanyT = new TypedItem(ItemType.Company, Line.LineNum, Line.PageNum);
							CompanyT.Text = Line.Text;
							CompanyT.Index = 0;
							Page.FillBoundingBox(CompanyT.Box, 0, CompanyT.Text.Length, Line);
							StoreCompany(Row, CompanyT);
							break;
						}
				}

				// Zip and city are written only if still empty, so values set by ProcessPage stay.
				IField Zip = (IField)Row.Regions.get_Item("ZIPCODE");
				if (Zip.Value.Text.Length == 0)
				{
					Zip.Value.Text = ZipWord.Text;
					Zip.BoundingBox.SetCoordinates(ZipWord.Box.Left, ZipWord.Box.Top, ZipWord.Box.Right, ZipWord.Box.Bottom);
				}

				IField City = (IField)Row.Regions.get_Item("CITY");
				if (City.Value.Text.Length == 0)
				{
					City.Value.Text = CityWord.Text;
					City.BoundingBox.SetCoordinates(CityWord.Box.Left, CityWord.Box.Top, CityWord.Box.Right, CityWord.Box.Bottom);
				}

				ValidZipWords.Add(ZipWord);

				return true;
			}
			catch (Exception E)
			{
				String Mess = E.Message;
				throw;
			}
		}

		/// <summary>
		/// Finds a street on Line after correcting "qasse", "5tr", "slr" and "Slr". These
		/// replacements keep the length, so positions found in T are valid in Line.Text. A
		/// corrected hit is spliced into Line and BaseLine and their word texts refreshed. The
		/// order of preference is REStr0, REStr1 and then REStr2.
		/// </summary>
		TypedItem BuildSingleLineStreet(LineItem Line, LineItem BaseLine)
		{
			String T = Line.Text.Replace("qasse", "gasse").Replace("5tr", "Str").Replace("slr", "str").Replace("Slr", "Str");
			Match StreetFromline = REStr0.Match(T);
			if (!StreetFromline.Success)
				StreetFromline = REStr02.Match(Line.Text);
			if (StreetFromline.Success)
				if (Line.Text != T)
				{
					//Den Treffer auf den richtigen String basteln.
					Line.Text = Line.Text.Substring(0, StreetFromline.Index) + StreetFromline.Value +
						Line.Text.Substring(StreetFromline.Index + StreetFromline.Length);
					foreach (WordItem I in Line)
					{
						if (I.Length == 0) continue;
						String Word = Line.Text.Substring(I.Index, I.Length);
						I.Text = Word;
					}
					//Dasselbe mit der Original-Text Zeile
					String Lowered = BaseLine.Text.Replace("qasse", "gasse").Replace("5tr", "Str").Replace("slr", "str").Replace("Slr", "Str");
					Int32 Index = Lowered.IndexOf(StreetFromline.Value);
					BaseLine.Text = BaseLine.Text.Substring(0, Index) + StreetFromline.Value +
						BaseLine.Text.Substring(Index + StreetFromline.Length);
					foreach (WordItem I in BaseLine)
					{
						if (I.Length == 0) continue;
						String Word = BaseLine.Text.Substring(I.Index, I.Length);
						I.Text = Word;
					}
				}
			Match Street1Match = REStr1.Match(Line.Text);
			Match Street2Match = REStr2.Match(Line.Text);
			TypedItem Street = null;

			if (StreetFromline.Success)
				Street = CompleteSingleLineStreet(StreetFromline, Line);
			else if (Street1Match.Success)
			{
				// A place-word hit starting after the prepositional hit extends it; the whole span
				// is matched again as a literal so GetStreet receives a Match object.
				if (Street2Match.Success)
					if (Street2Match.Index > Street1Match.Index + Street1Match.Length)
					{
						Street1Match = Regex.Match(Line.Text, Regex.Escape(Line.Text.Substring(Street1Match.Index, Street2Match.Index + Street2Match.Length - Street1Match.Index)));
					}
				Street = GetStreet(Street1Match, Line);
			}
			else if (Street2Match.Success)
				Street = CompleteSingleLineStreet(Street2Match, Line);
			return Street;
		}

		/// <summary>
		/// Returns the first company-form match; a hit of exactly "AG" counts only at line end or
		/// when a word starts right after it. Otherwise a failed Match from a pattern that cannot
		/// occur is returned.
		/// </summary>
		Match MatchCompany(LineItem Line)
		{
			Match CompanyMatch = RECompany.Match(Line.Text);
			if (CompanyMatch.Success)
			{
				if (CompanyMatch.Value.ToUpper() != "AG") return CompanyMatch;
				/*AG wird nur genommen weenn direkt einen Zeichen dahinter kommt.*/
				Int32 Pos = CompanyMatch.Index + 2;
				Boolean IsEnd = true;
				if (Pos == Line.Text.Length) return CompanyMatch;
				foreach (WordItem N in Line)
					if (N.Index == Pos)
					{
						IsEnd = false;
						break;
					}
				if (IsEnd)
					CompanyMatch = Regex.Match("abc", "def");
			}
			return CompanyMatch;
		}

		/// <summary>
		/// Applies only when the zip line holds nothing but zip and city. The previous line must
		/// then hold a street, with a company left of it or, failing that, right of it. Both are
		/// stored; clones keep the page lines unchanged.
		/// </summary>
		Boolean AnalyzeDualLine(Int32 PageNum, IRow Row, LineItem PrevLine, LineItem BaseLine, LineItem NextLine, Int32 ZipStart, Int32 CityEnd)
		{
			String BaseTxt = BaseLine.Text;
			String FirstPart = BaseTxt.Substring(0, ZipStart);
			if (CityEnd <= BaseTxt.Length - 1)
				FirstPart += BaseTxt.Substring(CityEnd).Trim();
			if (FirstPart.Length > 0) return false;
			BaseLine = BaseLine.Clone();
			PrevLine = PrevLine.Clone();

			LineItem Line = PrevLine.Clone();
			if (PrevLine.Count == 0) return false;
			TypedItem Street;
			Street = BuildSingleLineStreet(PrevLine, Line);
			if (Street == null) return false;

			Int32 StreetIndice = PrevLine.Text.IndexOf(Street.Text);
			if (StreetIndice < 0) return false;

			Int32 StreetEnd = StreetIndice + Street.Text.Length;

			LineItem FirstPart0 = PrevLine.GetLeft(StreetIndice);
			LineItem SecondPart0 = PrevLine.GetRight(StreetEnd);
			Match CompanyMatch0 = MatchCompany(FirstPart0);
			if (!CompanyMatch0.Success)
			{
				FirstPart0 = SecondPart0;
				CompanyMatch0 = MatchCompany(FirstPart0);
			}
			if (!CompanyMatch0.Success) return false;

			CompleteAndStoreCompany(Row, CompanyMatch0, FirstPart0);
			StoreStreet(Row, Street);
			return true;
		}

		/// <summary>
		/// Looks for the address on the zip line itself. Kette collects the words left of the zip
		/// and right of the city, within the same column. A street or PO box, a company and names
		/// are taken from it. When nothing is stored, the return value follows StripString, which
		/// is false when the next line's text below is clearly larger.
		/// </summary>
		Boolean AnalyzeSingleLine(Int32 PageNum, IRow Row, LineItem PrevLine, LineItem BaseLine, LineItem NextLine, Int32 ZipStart, Int32 CityEnd)
		{
			BaseLine = BaseLine.Clone();
			BaseLine.SetIndexValues();
			if (BaseLine.Text.Length == 0) return false;
			Int32 FirstPos = 0;
			// FirstPos becomes the last word starting at or before CityEnd, one earlier when a
			// word starts exactly there.
			for (Int32 i = BaseLine.Count - 1; i >= 0; i--)
			{
				Int32 BIndex = BaseLine[i].Index;
				FirstPos = i;
				if (BIndex <= CityEnd)
				{
					if (BIndex == CityEnd)
						FirstPos--;
					break;
				}
			}
			if (FirstPos < 0) FirstPos = 0;

			Int32 End = BaseLine.Count;
			// Counting down, End ends at the leftmost gap after the city wider than two line
			// heights; words from there on belong to another column and are removed.
			for (Int32 i = BaseLine.Count - 1; i > FirstPos; i--)
			{
				Int32 LineHeight = Math.Max(BaseLine[i].Box.Height(), BaseLine[i - 1].Box.Height());
				Int32 Diff = BaseLine[i].Box.Left - BaseLine[i - 1].Box.Right;
				if (Diff > 2 * LineHeight)
					End = i;
			}
			for (Int32 i = BaseLine.Count - 1; i >= End; i--)
				BaseLine.RemoveAt(i);
			BaseLine.SetIndexValues();


			Int32 LineHeight0 = BaseLine[FirstPos].Box.Height();

			LineItem Kette = BaseLine.GetLeft(ZipStart);
			if (Kette.Count > 0)
			{
				for (Int32 i = Kette.Count - 1; i >= 0; i--)
				{
					if (Kette[i].Length > 0)
						break;
					Kette.RemoveAt(i);
				}
				Int32 KetteEndVar = Kette[Kette.Count - 1].Box.Right;
				Int32 SignWordFirstIndex = 0;
				for (Int32 i = 0; i <= FirstPos; i++)
				{
					SignWordFirstIndex = i;
					if (BaseLine[i].Index >= ZipStart)
						break;
				}
				Int32 SignWordFirstLeft = BaseLine[SignWordFirstIndex].Box.Left;
				if (BaseLine[SignWordFirstIndex].Index > ZipStart)
				{
					LineItem WL = BaseLine.GetLeft(ZipStart);
					SignWordFirstLeft = WL[WL.Count - 1].Box.Right;
				}
				// Text left of the zip more than two line heights away belongs to another column
				// and is discarded.
				if (SignWordFirstLeft - KetteEndVar > 2 * LineHeight0)
					Kette = new LineItem(Kette.LineNum, Kette.PageNum);
			}


			Int32 KetteBegin = 0;
			// Keeps only the rightmost group of Kette, cut after the last gap of at least two line
			// heights.
			for (Int32 i = Kette.Count - 1; i > 0; i--)
			{
				Int32 Diff = Kette[i].Box.Left - Kette[i - 1].Box.Right;
				if (Diff < 2 * LineHeight0) continue;
				KetteBegin = i;
				break;
			}
			for (Int32 i = 0; i < KetteBegin; i++)
				Kette.RemoveAt(0);
			Kette.SetIndexValues();
			Boolean StripString = true;
			if (Kette.Text.Trim(new Char[] { R, ' ', '\\', '.', ',', '"' }).Length > 3)
			{
				Int32 KetteL = 30000, KetteR = 0;
				Int32 MinHei = 0, MaxHei = 30000;
				// MinHei ends up as the largest word height in Kette and MaxHei as the smallest.
				foreach (WordItem I in Kette)
				{
					KetteL = Math.Min(KetteL, I.Box.Left);
					KetteR = Math.Max(KetteR, I.Box.Right);
					MaxHei = Math.Min(MaxHei, I.Box.Height());
					MinHei = Math.Max(MinHei, I.Box.Height());
				}
				// Compares Kette with the words of the next line under its span. Example: a
				// tallest Kette word of 20 against a smallest next word of 32 gives 30 < 32, so
				// StripString becomes false; a 1.5-times wider average character does the same.
				if (NextLine != null)
				{
					Int32 Last = 0;
					for (Int32 i = 0; i < NextLine.Count; i++)
						if (NextLine[i].Box.Right <= KetteL)
							Last = i;
						else break;
					Int32 FirstNextPos = Last;
					for (Int32 i = Last; i < NextLine.Count; FirstNextPos = i, i++)
						if (NextLine[i].Box.Left > KetteR)
							break;
					Int32 MaxLineHeight = 0;
					Int32 MinLineHeight = 30000;
					Int32 TotalSize = 0;
					for (Int32 i = Last; i <= FirstNextPos; i++)
					{
						MinLineHeight = Math.Min(MinLineHeight, NextLine[i].Box.Height());
						MaxLineHeight = Math.Max(MaxLineHeight, NextLine[i].Box.Height());
						TotalSize += NextLine[i].Text.Length + 1;
					}
					TotalSize--;
					if (TotalSize == 0) TotalSize = 1;
					Int32 KetteHorDiv = (KetteR - KetteL) / Kette.Text.Length;
					Int32 NextLineHorDiv = (NextLine[FirstNextPos].Box.Right - NextLine[Last].Box.Left) / TotalSize;
					if (MinHei * 1.5 < MinLineHeight) StripString = false;
					if (KetteHorDiv * 1.5 < NextLineHorDiv) StripString = false;
				}
			}
			LineItem Rest = BaseLine.GetRight(CityEnd);
			Int32 Pos;
			Kette = Kette.Clone();
			Pos = 0;
			if (Kette.Count > 0)
				Pos = Kette.Text.Length;
			// Appends the words right of the city to a copy of Kette with new indexes, so one text
			// covers both sides of zip and city.
			foreach (WordItem I in Rest)
			{
				I.Index = Pos;
				Pos += I.Text.Length + 1;
				Kette.Add(I);
				Kette.Text += " " + I.Text;
			}
			if (Kette.Text.Trim(new Char[] { R, ' ', '\\', '.', ',', '"' }).Length < 3) return !StripString;
			TypedItem Street = BuildSingleLineStreet(Kette, BaseLine);
			TypedItem PBox = null, Company = null;
			Pos = 0;

			Boolean HaveStreet = false;
			Boolean HavePBox = false;

			Match PBoxMatch = REBox.Match(Kette.Text);
			if (PBoxMatch.Success)
				PBox = GetPBox(PBoxMatch, Kette);

			if (Street != null)
				HaveStreet = true;
			if (PBox != null)
			{
				// HavePBox is true only when both a street and a PO box were found; HaveStreet is
				// true for either.
				HavePBox = HaveStreet;
				HaveStreet = true;
			}
			if (HavePBox)
			{
				// With both present, the street is kept only if it has at least three characters
				// and one of its last two is a digit.
				String MString = Street.Text;
				if (MString.Length < 3)
					Street = null;
				if (!"0123456789".Contains(MString[MString.Length - 1].ToString()))
					if (!"0123456789".Contains(MString[MString.Length - 2].ToString()))
						Street = null;
			}


			BaseLine.SetIndexValues();
			if (Street != null)
			{
				// The street must begin at a word start of the zip line or directly after , : or ;
				// there; otherwise the line is not used.
				Int32 StreetIndex = BaseLine.Text.IndexOf(Street.Text);
				Int32 EndStreetIndex = StreetIndex + Street.Text.Length;
				Boolean StreetFound = false;
				for (Int32 i = 0; i < BaseLine.Count; i++)
				{
					if (BaseLine[i].Index < StreetIndex)
						continue;
					if (BaseLine[i].Index == StreetIndex)
						StreetFound = true;
					if (BaseLine[i].Index > StreetIndex && !StreetFound)
						break;
					if (BaseLine[i].Index < EndStreetIndex)
						continue;
					if (BaseLine[i].Index > EndStreetIndex)
					{
						break;
					}
				}
				if (!StreetFound)
				{
					if (StreetIndex < 1 || !",:;".Contains(BaseLine.Text.Substring(StreetIndex - 1, 1)))
						return !StripString;
				}
			}

			if (Street != null)
				Pos = StoreStreet(Row, Street);
			else if (PBox != null)
			{
				// Pos becomes the start of the stored street or PO box, never later than the PO
				// box match.
				Pos = StorePBox(Row, PBox);
				if (Pos > PBoxMatch.Index)
					Pos = PBoxMatch.Index;
			}
			// After a street or box, only the text left of it is searched for company and names;
			// if nothing remains, the previous line is used.
			if(HaveStreet)
				Kette = Kette.GetLeft(Pos - 1);
			if (Kette.Text.Trim().Length == 0)
				Kette = PrevLine;
			Match CompanyMatch = MatchCompany(Kette);
			if (CompanyMatch.Success)
				CompleteAndStoreCompany(Row, CompanyMatch, Kette);
			Boolean NamesFound = FindAndStoreNames(PageNum, Row, Kette);
			IField N = (IField)Row.Regions.get_Item("FORENAME");
			IField C = (IField)Row.Regions.get_Item("COMPANY");
			if (N.Value.Text.Length + C.Value.Text.Length > 0)
				return true;
			if (!HaveStreet)
				if (StripString)
					return false;
			if (Kette.Text.Length == 0)
				return true;
			// Last resort company: text is cut at the last character outside letters, digits,
			// space, '-' and '.', and the company is what follows the second-to-last such
			// character. Example: "A: Meier Bau, Nord" is cut to "A: Meier Bau" and yields "Meier
			// Bau". Results shorter than three characters are not stored.
			String KetteClone = Kette.Text;
			Int32 Ende = KetteClone.Length;
			Boolean Space = false;
			for (Int32 i = KetteClone.Length - 1; i >= 0; i--)
			{
				Ende = i + 1;
				if (!"ABCDEFGHIJKLMNOPQRSTUVWXYZÄÜÖ1234567890 -.".Contains(KetteClone[i].ToString().ToUpper()))
				{
					Space = true;
					break;
				}
			}
			Ende--;
			if (Ende < 0) Ende = 0;
			if (Ende == 0) Ende = KetteClone.Length;
			KetteClone = KetteClone.Substring(0, Ende);


			if (Space)
			{
				Ende = KetteClone.Length;
				for (Int32 i = KetteClone.Length - 1; i >= 0; i--)
				{
					Ende = i + 1;
					if ("ABCDEFGHIJKLMNOPQRSTUVWXYZÄÜÖ1234567890 -.".Contains(KetteClone[i].ToString().ToUpper()))
						continue;
					Space = true;
					break;
				}
				Ende--;
			}
			else
				Ende = 0;

			if (Ende > KetteClone.Length - 1) Ende = KetteClone.Length - 1;
			String CompanyString = KetteClone.Substring(Ende);
			CompanyString = CompanyString.Trim(new Char[] { ' ', ',', ':', ';' });
			if (CompanyString.Length < 3)
				return true;
			CompanyMatch = Regex.Match(KetteClone, Regex.Escape(CompanyString));
			if (!CompanyMatch.Success) return true;
			CompleteAndStoreCompany(Row, CompanyMatch, Kette);
			return true;
		}

		/// <summary>
		/// A negative page number fills two rows with fixed values and returns. Otherwise each line
		/// is scanned for zip candidates, a row is created for every accepted zip/city pair, and
		/// the remaining fields are filled.
		/// </summary>
		protected override void ProcessPage(Int32 PageNum)
		{
			if (PageNum < 0)
			{
				ITable ADD0 = (ITable)((IRID)ResultRID).Regions.get_Item("ADDRESS");
				IRow Row = ADD0.Rows.Create(-1);
				((IField)Row.Regions.get_Item("DOUBT")).Value.Text = "0";
				((IField)Row.Regions.get_Item("NAME")).Value.Text = "Mustermann";
				((IField)Row.Regions.get_Item("FORENAME")).Value.Text = "Markus";
				((IField)Row.Regions.get_Item("CITY")).Value.Text = "Köln";
				((IField)Row.Regions.get_Item("ZIPCODE")).Value.Text = "50733";
				((IField)Row.Regions.get_Item("STREETHNR")).Value.Text = "Ganz Breite Straße 2000";
				((IField)Row.Regions.get_Item("COMPANY")).Value.Text = "XY-AG";
				((IField)Row.Regions.get_Item("POBOX")).Value.Text = "";
				((IField)Row.Regions.get_Item("POBOXTEXT")).Value.Text = "";

				Row = ADD0.Rows.Create(-1);
				((IField)Row.Regions.get_Item("DOUBT")).Value.Text = "1";
				((IField)Row.Regions.get_Item("NAME")).Value.Text = "Düsentrieb";
				((IField)Row.Regions.get_Item("FORENAME")).Value.Text = "Daniel";
				((IField)Row.Regions.get_Item("CITY")).Value.Text = "Entenhausen";
				((IField)Row.Regions.get_Item("ZIPCODE")).Value.Text = "12345";
				((IField)Row.Regions.get_Item("STREETHNR")).Value.Text = "Bondallee 007";
				((IField)Row.Regions.get_Item("COMPANY")).Value.Text = "Düsentrieb Gbr";
				((IField)Row.Regions.get_Item("POBOX")).Value.Text = "88888";
				((IField)Row.Regions.get_Item("POBOXTEXT")).Value.Text = "Postfach";
				return;
			}

			// Counter of tables in the input; only compared before and after the city loop to tell
			// whether a row was added.
			Int32 ADPos = ((IRID)gRidInp).GetDescendants("SHEETS/SHEET/FRONT/REGIONS/TABLE").Count;
			PageItem PageLines = GetPage(gCfgInp, PageNum);
			for (Int32 LineNum = 0; LineNum < PageLines.Count; LineNum++)
			{
				try
				{
					LineItem SearchLine = PageLines[LineNum].Clone();
					Int32 Pos = -1, LastEnd = 0;
					String WorkPart;
					Match FoundRe;
					String Found;
					WordItem CityWord = null, ZipWord = null;
					Int32 FoundStart = 0;
					while (SearchLine != null)
					{
						// Pos is the last candidate start or city end; searching resumes one
						// character after it.
						Pos++;
						FoundStart = Pos;
						if (FoundStart >= SearchLine.Text.Length)
							break;
						WorkPart = SearchLine.Text.Substring(FoundStart);
						FoundRe = ZipRExp.Match(WorkPart);
						if (FoundRe == null)
							break;
						if (!FoundRe.Success)
							break;
						Found = FoundRe.ToString();
						Pos = SearchLine.Text.IndexOf(Found, FoundStart);
						LastEnd = Pos + Found.Length - 1;
						Int32 CountR = CountRejects(Found, R);
						// Tokens with more than one marker are skipped; the marker count sets the
						// database tolerance below.
						if (CountR > 1) continue;
						// Maps confusable characters to digits, e.g. "5O733" becomes "50733".
						String Zip0 = Found.Replace(" ", "").Replace('O', '0').Replace('l', '1');
						if (CountRejects(Zip0, ' ') > 1 + CountR) continue;
						Zip0 = Zip0.Replace('i', '1').Replace('S', '5').Replace('Z', '2').Replace('L', '1');
						if (ZipMatches.ContainsKey(Zip0))
							if (ZipMatches[Zip0] == null)
								continue;

						if (ZipDB != null)
						{
							if (!ZipMatches.ContainsKey(Zip0))
								ZipMatches.Add(Zip0, new List<String>());
							// Each database hit adds its zip to this token's match list and its
							// city name to the zip's city set.
							Object[] TCLRes = (Object[])ZipDB.FullMatch("plz", new Object[] { "plz" }, new Object[] { Zip0 }, new Object[] { CountR + 1 }, 100000);
							foreach (Int32 hit in TCLRes)
							{
								Found = ZipDB.Select("plz", "plz", hit);
								if (!ZipFound.ContainsKey(Found))
									ZipFound.Add(Found, new HashSet<String>());
								if (!ZipMatches[Zip0].Contains(Found))
									ZipMatches[Zip0].Add(Found);
								String city = null;
								if (Found != null)
									city = ZipDB.Select("plz", "name", hit);
								ZipFound[Found].Add(city);
							}
						}

						if (!ZipMatches.ContainsKey(Zip0)) continue;
						if (ZipMatches[Zip0].Count == 0) continue;

						Int32 Rest = LastEnd + 1;
						// City text is everything after the zip, without leading separators
						// optionally preceded by the marker.
						String City = SearchLine.Text.Substring(Rest);
						Regex RejectRE = RegBase.Expression(@"^(\" + R + "?[ .,-])*");
						Match RejectM = RejectRE.Match(City);
						if (RejectM.Success)
							Rest += RejectM.ToString().Length;
						if (Rest < SearchLine.Text.Length)
							City = SearchLine.Text.Substring(Rest);
						else
							City = "";

						Int32 FirstEnd = LastEnd;
						Int32 OldAdpos = ADPos;
						Int32 HitsFound = 0;
						foreach (String ZipKey in ZipMatches[Zip0])
						{
							ZipWord = new WordItem(SearchLine.LineNum, PageNum);
							Page.FillBoundingBox(ZipWord.Box, Pos, LastEnd, SearchLine);
							ZipWord.Text = ZipKey;
							foreach(String CVal in ZipFound[ZipKey])
							{
								// City names become patterns where each umlaut also matches its
								// two-letter and plain forms and "ß" matches any two characters; a
								// failed match is retried with the spaces removed from the text.
								String NewCVal = CVal.Replace("ä", "(ae|ä|a)").Replace("ö", "(oe|ö|o)").Replace("ü", "(ue|ü|u)").Replace("Ä", "(Ae|Ä|A)").Replace("Ö", "(Oe|Ö|O)").Replace("Ü", "(Ue|Ü|U)").Replace("ß", "..");
								
								FuzzyRegex NaRE = new FuzzyRegex(NewCVal, RegexOptions.IgnoreCase | RegexOptions.Compiled);
								Match NaMatch = NaRE.Match(City);
								if (!NaMatch.Success)
									NaMatch = NaRE.Match(City.Replace(" ", ""));
								if (!NaMatch.Success) continue;
								String CityTextAgain = NaMatch.Value;
								// Rejected only when neither the matched city text nor the zip key
								// occurs literally in the line.
								if (!SearchLine.Text.Contains(CityTextAgain))
									if (!SearchLine.Text.Contains(ZipKey)) continue;
								CityWord = new WordItem(SearchLine.LineNum, PageNum);
								// InternEnd holds the city's start and InternStart its end
								// position in the line.
								Int32 InternEnd = Rest + NaMatch.Index;
								Int32 InternStart = InternEnd + NaMatch.Length;
								Page.FillBoundingBox(CityWord.Box, InternEnd, InternStart, SearchLine);
								// Gap between zip and city in zip character widths; 10 or more
								// rejects the city. Example: 250 units for 5 characters give 50
								// per character, so an 80-unit gap counts 1 and gives DOUBT 0.
								Int32 BoxDist = CityWord.Box.Left - ZipWord.Box.Right;
								BoxDist /= ZipWord.Box.Width() / ZipKey.Length;
								if (BoxDist >= 10) continue;

								ITable ADD0 = (ITable)((IRID)ResultRID).Regions.get_Item("ADDRESS");
								IRow Row = ADD0.Rows.Create(-1);
								IField ZipIF = (IField)Row.Regions.get_Item("ZIPCODE");
								ZipIF.Value.Text = ZipKey;
								ZipIF.SheetIndex = PageNum;
								ZipIF.SheetSide = 0;
								ZipWord.Box.AssignTo(ZipIF.BoundingBox);
								ZipWord.Index = Pos;
								ZipWord.Text = ZipKey;

								IField CityIF = (IField)Row.Regions.get_Item("CITY");
                                CityIF.Value.Text = CVal;
								CityIF.SheetIndex = ZipIF.SheetIndex;
								CityIF.SheetSide = ZipIF.SheetSide;
								CityWord.Box.AssignTo(CityIF.BoundingBox);
								CityWord.Index = InternEnd;
								CityWord.Text = CVal;
								// FirstEnd becomes the farthest city end among accepted hits; it
								// is the CityEnd for the analyses and where scanning resumes.
								if (FirstEnd < InternStart)
									FirstEnd = InternStart;
								Int32 Confidence = 100;
								if (BoxDist < 3)
									Confidence = 0;
								else if (BoxDist < 6)
									Confidence = 1;
								else
									Confidence = 3;
								IField DoubtIF = (IField)Row.Regions.get_Item("DOUBT");
								DoubtIF.Value.Text = Confidence.ToString();
								ADPos++;
								HitsFound++;
							}
						}
						if (OldAdpos == ADPos)
							continue;
						ITable ADDs = (ITable)((IRID)ResultRID).Regions.get_Item("ADDRESS");
						// The last created row receives the street, company and name results; rows
						// created earlier for the same zip copy them afterwards.
						IRow KeyRow = ADDs.Rows[ADDs.Rows.Count - 1];
						Int32 ZipStart = Pos;
						// A country code like "DE", "AT" or "A" less than five characters before
						// the zip is counted as part of the zip area.
						Regex FaultyDRE = RegBase.Expression("((DE|0E|AT|4T|A)([- ]?))");
						Match FaultyD = FaultyDRE.Match(SearchLine.Text.Substring(0, Pos));
						if (FaultyD.Success)
						{
							Int32 FaultyDPos = SearchLine.Text.IndexOf(FaultyD.Value);
							if (ZipStart - FaultyDPos < 5)
							{
								ZipStart = FaultyDPos;
								Page.FillBoundingBox(ZipWord.Box, ZipStart, LastEnd, SearchLine);
							}
						}

						LineItem PrevLine = new LineItem(SearchLine.LineNum, SearchLine.PageNum);
						LineItem NextLine = null;
						if (LineNum > 0)
							PrevLine = PageLines[LineNum - 1].Clone();
						if (LineNum < PageLines.Count - 1)
							NextLine = PageLines[LineNum + 1];

						// Single-line analysis first, then the previous line, then a copy of the
						// seven lines above through three below; FirstLine is the position
						// AnalyzeMultiLine treats as the zip line.
						if (!AnalyzeSingleLine(PageNum, KeyRow, PrevLine, SearchLine, NextLine, ZipStart, FirstEnd))
							if (!AnalyzeDualLine(PageNum, KeyRow, PrevLine, SearchLine, NextLine, ZipStart, FirstEnd))
							{
								Int32 FirstLine;
								PageItem CopiedPage = PageLines.RangeCopy(LineNum - 7, LineNum + 3, LineNum, ZipStart, FirstEnd, out FirstLine, ValidZipWords);
								AnalyzeMultiLine(PageNum, KeyRow, CopiedPage, FirstLine, ZipWord, CityWord);
							}
						// Copies every field except CITY and ZIPCODE from KeyRow to the other rows
						// created for this zip token, which precede KeyRow in the table.
						for(Int32 j=1; j<HitsFound; j++)
						{
							IRow Row = ADDs.Rows[KeyRow.Index-j];
							foreach (IRegion I in Row.Regions)
							{
								if (I.Name == "CITY") continue;
								if (I.Name == "ZIPCODE") continue;
								IField To = (IField)I;
								IField From = (IField)KeyRow.Regions.get_Item(I.Name);
								To.Value.Text = From.Value.Text;
								To.Value.BoundingBox.Assign(From.Value.BoundingBox);
							}
						}
						if (FirstEnd <= FoundStart)
							break;
						Pos = FirstEnd;
					}
				}
				catch (Exception E)
				{
					String Mess = E.Message;
					throw;
				}
			}
		}

		/// <summary>
		/// Resets the zip caches for each document before the base processing.
		/// </summary>
		protected override RID ProcessDocument(RID ResInp, DGraph CfgInp, CFreeText Cft)
		{
			ZipMatches = new Dictionary<string, List<string>>();
			ZipFound = new Dictionary<string, HashSet<string>>();
			return base.ProcessDocument(ResInp, CfgInp, Cft);
		}

		/// <summary>
		/// Builds a configuration with classifier prefix, start and end page, wraps the SuperDoc's
		/// free text and runs ProcessDocument on it.
		/// </summary>
		public RID DoSearch(RID InputResult, Int32 FromPage, Int32 ToPage, Zendelor.DCore.Interop.SuperDoc SuperDoc)
		{
			DGraph Cgf0 = new DGraphClass();
			DNode F0;
			F0 = Cgf0.CreateDescendant(@"/RECONAME");
			F0.SetValueString(ContextGlobals.gClassifierPrefix);
			F0 = Cgf0.CreateDescendant(@"/STARTPAGE");
			F0.SetValueString(FromPage.ToString());
			F0 = Cgf0.CreateDescendant(@"/ENDPAGE");
			F0.SetValueString(ToPage.ToString());
			return ProcessDocument(InputResult, Cgf0, new CFreeText(Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix)));
		}
	}
}
