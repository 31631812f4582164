/*
 * Turns recognized amounts into position rows of an output table, page by page. Process calls the
 * inherited GenerateTable(1) and then GenerateTableDienst on the target; it calls AddFieldWeight
 * only when GenerateTable returned a count of zero or more. For each page, GenerateTableDienst
 * uses the rightmost amount on each line to build candidate tables and keeps the candidate ranked
 * first. It inserts rows for that candidate's lines that have no output row yet. It also fills
 * article number and article text for rows already present. GetArticleNumber and GetArticleText
 * join neighbouring OCR fields by regex and horizontal gaps measured against the shared
 * FreeText.SegmentMergeWidth, which GetArticleNumber widens for a while and then restores.
 */
using System;
using System.Text;
using System.Diagnostics;
using DContextEngine.ProjDefsTableFinder;
using DContextEngine.Finders;
using Zendelor.DRID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DCat.Interop;

namespace DContextEngine.Finders
{
	/// <summary>
	/// Tabellenfinder
	/// </summary>
	internal class TableFinderXT : TableFinder
	{
		/// <summary>
		/// Pointer auf Freetext
		/// </summary>
		protected CFreetext FreeText;
		/// <summary>
		/// Field matcher built over the same FreeText; GetArticleNumber and GetArticleText use its
		/// MatchField and TrimValue.
		/// </summary>
		private FieldFinder FF;

		/// <summary>
		/// Processing
		/// </summary>
		public override void Process ()
		{
			modDebug.tPerfStart("TableFinder");
			try {
				// A negative count means no table was found; GenerateTableDienst still runs in
				// that case, but AddFieldWeight is skipped.
				int posCount = GenerateTable (1);
				bool bHaveTable = posCount >= 0;
				GenerateTableDienst (this.Target, posCount);
				if( bHaveTable )  AddFieldWeight ();
			} catch (Exception ex) {
				// With gDebug at 0 the error is only logged and Process returns normally;
				// otherwise it is rethrown as an ApplicationException, with the stack trace added
				// to the message when an inner exception exists.
				if (modDebug.gDebug == 0) {
					modDebug.log_error("TableFinder","Error "+ex.ToString());
				} else {
					if (ex.InnerException==null) {
						throw new System.ApplicationException(ex.Message, ex);
					} else {
						throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
					}
				}
			}
			modDebug.tPerfStop("TableFinder");
		}

		/// <summary>
		/// Konstruktor
		/// </summary>
		/// <param name="TargetRID">Zielbuffer</param>
		/// <param name="Freetext">Recoergebnis</param>
		/// <param name="MatchQuality">Genauigkeit</param>
		/// <param name="FieldMapping"></param>
		public TableFinderXT( Zendelor.DRID.Interop.RID TargetRID, CFreetext Freetext, double MatchQuality, CFieldMapping FieldMapping)
			: base(TargetRID, Freetext.RecoResult, MatchQuality, Freetext.SegmentMergeWidth, FieldMapping)
		{
			// The base constructor has already taken RecoResult and SegmentMergeWidth from the
			// same Freetext object.
			this.FreeText = Freetext;
			this.FF = new FieldFinder(this.FreeText);

			// cpTable must be set here, because GenerateTableDienst and FillTableField read its
			// SearchFields, Name2SearchField and DienstRedirectField.
			this.cpTable = FillTableParameters(1);
		}

		/// <summary>
		/// Artikelnummer in Tabelle finden
		/// </summary>
		/// <param name="Table"></param>
		/// <param name="RecoLine"></param>
		/// <returns></returns>
		protected @field GetArticleNumber(TextTable Table, Amounts RecoLine)
		{
			int i;
			Line l1, l2;
			@field f1, f2;
			int p;
			double m;
			// Keeps the original merge width, which serves two purposes: the column alignment test
			// uses it, and every exit restores FreeText.SegmentMergeWidth to it after the widening
			// below.
			int SegmentMergeWidth = FreeText.SegmentMergeWidth;

			CMatchParams Match = new CMatchParams();

			try
			{
				// FieldFinder works on Line objects, so the recognized amounts are copied into
				// one.
				l1 = new Line();
				for (i = 0; i < RecoLine.Count; i++) 
				{
					l1.Add(RecoLine[i]);
				}

				// The pattern accepts two letters, or 3 to 12 alphanumerics that may be followed
				// by a hyphen, three digits and up to nine more alphanumerics.
				Match.RegExp = "([a-zäöü]{2})|([a-z0-9äöü]{3}[a-z0-9äöü]{0,9}(\\-[0-9]{3}[a-z0-9äöü]{0,9})?)";
				Match.MergeLength = 6;
				Match.MergeChar = "";
				Match.TrimChars = ".,-/";
				Match.bTrimLeft = true;
				Match.bTrimRight = true;

				// With no table, the line itself gives the article column; otherwise the table's
				// first row gives it.
				if (Table == null) 
				{
					l2 = l1;
				} 
				else 
				{
					l2 = Table[0];
				}

				// Finde die Position des ersten Felds, das dem Artikelnummernmuster entspricht
				f1 = l2.fields[0];
				// Stops at the first index where MatchField succeeds; f1 starts as the first field
				// and afterwards holds whatever MatchField left in it.
				for (i = 0; i <= l2.fields.Count-1; i++)
				{
					if (FF.MatchField(Match, l2, i, ref f1)) 
					{
						break;
						// f1 ist belegt, wenn in Table ein Befüllung der Artikelnummer gefunden wurde
					}
				}

				// Keine Artikelnummer gefunden
				if (f1 == null) 
				{
					return f1;
				}

				// Second pass: the merge length is tightened to 2 and the shared width is widened
				// by 2.5, e.g. 20 becomes 50. The local copy stays at 20, so the column test on
				// the next lines still uses the narrow width while the gaps between joined fields
				// use the wide one.
				Match.MergeLength = 2;
				FreeText.SegmentMergeWidth = (int)(FreeText.SegmentMergeWidth * 2.5);

				for (i = 0; i <= l1.fields.Count-1; i++)
				{
					// A field is a candidate only if its left edge lies within the original width
					// of the reference column. For example, with a column at 300, a width of 20
					// and a field at 315, the field is taken.
					if (System.Math.Abs(f1.Left - l1.fields[i].Left) <= SegmentMergeWidth) 
					{
						f2 = null;
						// Trimming and merging act on this clone of field i.
						f1 = l1.fields[i].Clone();

						FF.TrimValue(Match, ref f1.value);

						RegBase.GetMatchDistByRE(Match.RegExp, true, f1.value, out p, out m);

						// ein Wort aus nicht treffenden Zeichensequenzen bilden
						// m=0 wenn value eine regulärere Artikelnummer ist
						if (m != 0) 
						{
							// A near-miss is joined with the next field if the gap is under the
							// widened width. If the combined text matches, the box grows to cover
							// both fields and i skips the field that was consumed.
							if (i < l1.fields.Count-1) 
							{
								if (System.Math.Abs(f1.Right - l1.fields[i+1].Left) < FreeText.SegmentMergeWidth) 
								{
									f1.value = f1.value + l1.fields[i+1].value;
									RegBase.GetMatchDistByRE(Match.RegExp, true, f1.value, out p, out m);

									// Wenn der Wert auf das nachfolgende Feld zutrifft dann mische diese Felder
									if (m == 0) 
									{
										f1.Right = l1.fields[i+1].Right;
										f1.Top = System.Math.Min(f1.Top , l1.fields[i+1].Top);
										f1.Bottom = System.Math.Max(f1.Bottom , l1.fields[i+1].Bottom);
										f1.MergedFields ++;
										i++;
									}
								}
							}
						}

						// wenn m=0 ist positiv geprüft
						if (m == 0) 
						{
							// Once a match exists, the following fields are appended as long as
							// each gap is under the widened width and the concatenation still
							// matches. The first failure ends the run, and the merged field f2 is
							// returned.
							f2 = f1;
							i++;
							while (i < l1.fields.Count) 
							{
								f1 = l1.fields[i];
								if (System.Math.Abs(f2.Right - f1.Left) < FreeText.SegmentMergeWidth) 
								{
									RegBase.GetMatchDistByRE(Match.RegExp, true, f2.value + f1.value, out p, out m);

									// wenn m=0 ist positiv geprüft
									if (m == 0) 
									{
										f2.value = f2.value + f1.value;
										f2.Right = f1.Right;
										f2.Top = System.Math.Min(f2.Top , f1.Top);
										f2.Bottom = System.Math.Max(f2.Bottom , f1.Bottom);
										f2.MergedFields ++;
										i++;
									} 
									else 
									{
										f1 = f2;
										break;
									}
								} 
								else 
								{
									f1 = f2;
									break;
								}
							}
							// Ergebnis: zsm. gesetztes Artikelnummernfeld
							FreeText.SegmentMergeWidth = SegmentMergeWidth;
							return f2;
						}
					}
				}
				// No aligned field produced a match; the width is restored before null is
				// returned.
				FreeText.SegmentMergeWidth = SegmentMergeWidth;
				return null;
			}
			catch (Exception ex)
			{
				// Restoring before the rethrow keeps a failure from leaving the widened width on
				// the shared FreeText.
				FreeText.SegmentMergeWidth = SegmentMergeWidth;
				if (ex.InnerException==null) 
				{
					throw new System.ApplicationException(ex.Message, ex);
				}
				throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
			}
		}

        /// <summary>
        /// Finds the article text: the first text run to the right of x-position start. Numeric
        /// fields before it are skipped, and the run is extended with following fields joined by a
        /// space. The run ends at the first numeric field, at the first field that fails the
        /// pattern, or when the joined text no longer matches. Returns null if nothing qualifies.
        /// </summary>
        protected @field GetArticleText(Amounts RecoLine, int start)
        {
            @field ret = null;
            @field a;
            double m = 0;
            int p = 0;

            CMatchParams MatchRE1 = new CMatchParams();
            CMatchParams MatchRE2 = new CMatchParams();

            try
            {
                Line l1 = new Line();
                for (int i = 0; i < RecoLine.Count; i++)
                {
                    l1.Add(RecoLine[i]);
                }

                // Requires two alphanumerics at the start. After the first match it is loosened to
                // .{0,50}, so continuation fields may begin with any character.
                MatchRE1.RegExp = "[a-z0-9]{2}.{0,50}";
                MatchRE1.MergeLength = 1;

                // Recognizes amounts or grouped numbers with up to five decimals, such as
                // 1.234,50. Such fields are skipped before the text starts and end the text once
                // it has started.
                MatchRE2.RegExp = RegBase.RE_Amount + "|[-\\+]?[0-9]{1,3}([,\\.]?[0-9]{3})*([,\\.][0-9]{1,5})?";
                MatchRE2.MergeLength = 4;
                MatchRE2.bTrimLeft = false;
                MatchRE2.bTrimRight = false;
                MatchRE2.MergeChar = "";

                for (int i = 0; i < l1.fields.Count - 1; i++)
                {
                    a = l1.fields[i];
                    if (a.Left > start)
                    {
                        if (FF.MatchField(MatchRE2, l1, i, ref ret))
                        {
                            // Skips the fields merged into the number; the loop's i++ supplies the
                            // last step. For example, MergedFields 2 gives i += 1, then ++, so two
                            // fields are passed.
                            i += ret.MergedFields - 1;
                        }
                        else if (FF.MatchField(MatchRE1, l1, i, ref ret))
                        {
                            a = ret;
                            // No -1 here, because the inner while loop has no increment of its
                            // own.
                            i += ret.MergedFields;
                            MatchRE1.RegExp = ".{0,50}";
                            while (i < l1.fields.Count - 1)
                            {
                                if (FF.MatchField(MatchRE2, l1, i, ref ret))
                                {
                                    ret = a;
                                    break;
                                }
                                if (FF.MatchField(MatchRE1, l1, i, ref ret))
                                {
                                    // Each joined result is checked against the original strict
                                    // pattern; a mismatch ends the text and keeps a as it was.
                                    RegBase.GetMatchDistByRE("[a-z0-9]{2}.{0,50}", true, a.value + " " + ret.value, out p, out m);
                                    if (m == 0)
                                    {
                                        a.value = a.value + " " + ret.value;
                                        a.Right = ret.Right;
                                        a.Top = Math.Min(a.Top, ret.Top);
                                        a.Bottom = Math.Max(a.Bottom, ret.Bottom);
                                        a.MergedFields++;
                                        i += ret.MergedFields;
                                    }
                                    else
                                    {
                                        ret = a;
                                        break;
                                    }
                                }
                                else
                                {
                                    ret = a;
                                    break;
                                }
                            }
                            // Only the first text run is returned; the outer loop stops here.
                            ret = a;
                            break;
                        }
                    }
                }
                return ret;
            }
            catch (Exception ex)
            {
                if (ex.InnerException == null)
                {
                    throw new System.ApplicationException(ex.Message, ex);
                }
                throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
            }
        }

		#region Find corresponding lines
		/// <summary>
		/// Zeilennummer einer Fläche finden
		/// </summary>
		/// <param name="field"></param>
		/// <param name="lines"></param>
		/// <returns></returns>
		protected int GetFieldlinenr(@field field, AmountTable lines)
		{
			// Returns the first key, in the dictionary's key order, whose line fully contains the
			// field vertically. Returns -1 when no line contains it, and the caller then treats -1
			// as an ordinary key.
			try
			{
				foreach (int i in lines.Keys) 
				{
					if (field.Top >= lines[i].Top && field.Bottom <= lines[i].Bottom) 
					{
						return i;
					}
				}
				return -1;
			}
			catch (Exception ex)
			{
				if (ex.InnerException==null) 
				{
					throw new System.ApplicationException(ex.Message, ex);
				}
				throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
			}
		}

		private bool IsSameLine(TableAmounts Line, TableAmounts Line1)
		{
			try
			{
				// Lines count as the same when Top, Bottom and amount count are all equal;
				// GenerateTableDienst uses this to skip a candidate's own base line.
				if (Line.Bottom != Line1.Bottom) return false;
				if (Line.Top != Line1.Top) return false;
				if (Line.Count != Line1.Count) return false;
				return true;
			}
			catch (Exception ex)
			{
				if (ex.InnerException==null) 
				{
					throw new System.ApplicationException(ex.Message, ex);
				}
				throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
			}
		}

		/// <summary>
		/// The reference edge is the first field of three or more alphanumeric characters in the
		/// table's first row. If the table is null the line's own clone is used, and if no field
		/// qualifies the row's first field is used. The line matches if any of its amounts lies
		/// within SegmentMergeWidth of that edge. Index Count-2 is the highest checked, so the
		/// line's last amount never takes part.
		/// </summary>
		private bool MatchTableLineLeft(TextTable Table, TableAmounts Line)
		{
			try
			{
				int i;
				Line l1;

				if (Table == null) 
				{
					l1 = Line.AsLineClone(Target);
				} 
				else 
				{
					l1 = Table[0];
				}
				// Finde die Position des ersten Felds
				@field f1 = l1.fields[0];
				for (i = 0; i <= l1.fields.Count-1; i++) 
				{
					string value = l1.fields[i].value;
					if (value.Length >= 3 && Matching.Alnum(value))  
					{
						// f1 ist belegt, wenn in Table ein Befüllung der Artikelnummer gefunden wurde
						f1 = l1.fields[i];
						break;
					}
				}

				for (i = 0; i <= Line.Count-2; i++) 
				{
					if (System.Math.Abs(f1.Left - Line[i].Left) <= FreeText.SegmentMergeWidth) 
					{
						return true;
					}
				}
				return false;
			}
			catch (Exception ex)
			{
				if (ex.InnerException==null) 
				{
					throw new System.ApplicationException(ex.Message, ex);
				}
				throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
			}
		}


		#endregion
		#region Write Table

		/// <summary>
		/// For each sheet of the result, output rows already on that page are keyed to page lines
		/// by their net amount box. Candidate tables are then built from the rightmost amounts, and
		/// the candidate ranked first after sorting decides which new rows are inserted. Article
		/// number and text are filled for the existing rows and for the inserted ones.
		/// </summary>
		private void GenerateTableDienst(RID result, int tabanzlines)
		{
			int i, page, lineid, linecounter, insertindex, yMax, yMin, xMax, xMin;
			VarArray<RegionDefinition> Searchfields;
            CDictionary<string, RegionDefinition> dictSearchfields;
			CDictionary<int, int> dictAmountlines;
			VarArray<TextTable> Results = new VarArray<TextTable>();
			ITable table;
			IRow outline;
			IField outfield = null;
			@field field;
			StringBuilder debugsb;

			// Which index in field search list
			Searchfields = cpTable.SearchFields;
			dictSearchfields = cpTable.Name2SearchField;

			// Which totals-amounts where found?
			dictAmountlines = new CDictionary<int, int>();

			// All reads and inserts go to the position table taken from gTmpTableResult.
			table = (ITable) modBase.GetOutputRegion(gTmpTableResult, ContextBase.gFieldMapping.TableOfPositionData);

			for (page = 0; page <= result.Sheets.Count-1; page++) 
			{
				AmountTable PageAmounts = GetTablePage(page);
				// Tolerances are set per page, so every SegmentMergeWidth comparison below uses
				// this page's value.
				FreeText.InitSegmentMergeWidth(page);

				// Candidates and the line-to-row map are rebuilt from scratch for each page.
				Results.RemoveAll();
				dictAmountlines.Clear();

				// Select the found positions for this page
				for (lineid = 0; lineid <= table.Rows.Count-1; lineid++) 
				{
					outline = table.Rows[lineid];
					if (outline.SheetIndex == page) 
					{
						// Existing rows are located only through their PosTotalNetAmount region,
						// so that region must exist on every row.
						outfield = (IField) outline.Regions[ContextBase.gFieldMapping.PosTotalNetAmount];
						field = new @field();
						field.Top = outfield.Value.BoundingBox.Top;
						field.Bottom = outfield.Value.BoundingBox.Bottom;
						field.Left = outfield.Value.BoundingBox.Left;
						field.Right = outfield.Value.BoundingBox.Right;
						field.value = outfield.Value.Text;
						// Maps a page line number to an existing output row. Only the first row
						// that maps to a line key, -1 included, is stored.
						int linekey = GetFieldlinenr(field, PageAmounts);
						if (!dictAmountlines.ContainsKey(linekey))
							dictAmountlines.Add(linekey, outline.Index);
					}
				}

				// Pages without amount lines get no candidates, article filling or inserted rows.
				if (PageAmounts.Keys.Count != 0) 
				{
					VarArray<@field> most = GetMostRightAmountsFromPage(page, PageAmounts);

					// Sort amounts by value and remove everything above the total amount
					if (most.Count > 0) 
					{
						// After sorting, the last entry is taken as the total. The loop then drops
						// trailing entries while their value is at least that total, so duplicates
						// go too: a tail of 20, 30, 30 loses both 30s and stops at 20.
						ISortClass<@field> SortClass = new QSort<@field>();
						SortClass.CompFunc = new CompFieldsBetrag();
						SortClass.Sort(most, 0, most.Count - 1);
						
						// Total amount
						double total = modBase.tDblVal(most[most.Count - 1].value);
						// Remove everything above
						while (total <= modBase.tDblVal(most[most.Count - 1].value)) 
						{
							most.RemoveLast();
							if (most.Count == 0) 
							{
								break;
							}
						}
					}

					// Get all right amounts clustered by total
					if (most.Count > 0) 
					{
						// After sorting by right edge, only the first entry and the entries that
						// directly follow it within the merge width are kept. With a width of 20,
						// right edges 800, 810, 815, 600 keep the first three.
						ISortClass<@field> SortClass = new BubbleSort<@field>();
						SortClass.CompFunc = new CompFieldsRight();
						SortClass.Sort(most, 0, most.Count - 1);

						VarArray<@field> tmp = new VarArray<@field>();

						field = most[0];
						tmp.Add(field);

						for (i = 1; i < most.Count; i++) 
						{
							if (System.Math.Abs(field.Right - most[i].Right) <= FreeText.SegmentMergeWidth) 
							{
								tmp.Add(most[i]);
							} 
							else 
							{
								break;
							}
						}
						most = tmp.Clone();
						tmp.RemoveAll();

						// Remove zero amounts
						for (i = 0; i < most.Count; i++) 
						{
							if (modBase.tDblVal(most[i].value) != 0) 
							{
								tmp.Add(most[i]);
							}
						}
						most = tmp.Clone();
						tmp.RemoveAll();
					}

					// Create data from selected amounts (including recursion check)
					for (i = 0; i < most.Count; i++) 
					{
						TextTable Result = new TextTable();
						Results.Add(Result);
						Result = Results[i];

						Result.goodlines = 1;

						// Create base line with bottom amount
						Line l = PageAmounts[most[i].lIndex].AsLineClone(Target);
						l.TableLine = true;
						l.Add(most[i]);

						l.FieldCandIndex[dictSearchfields[ContextBase.gFieldMapping.PosTotalNetAmount].Index] = 
							l.fields.Count - 1;
						Result.Add(l);
						Result.Linedist = 0;
						Result.Bottom = l.Bottom;
						Result.Left = l.Left;
						Result.Right = l.Right;
						Result.Top = l.Top;

						// Search for all other lines
						for (linecounter = 0; linecounter <= most.Count - 1; linecounter++) 
						{
							// Another amount's line joins the candidate when it is a different
							// line whose amounts line up with the candidate's first-row column;
							// the candidate's box grows to include it.
							if (!IsSameLine(PageAmounts[most[i].lIndex], PageAmounts[most[linecounter].lIndex])) 
							{
								if (MatchTableLineLeft(Results[i], PageAmounts[most[linecounter].lIndex])) 
								{
									l = PageAmounts[most[linecounter].lIndex].AsLineClone(Target);
									l.TableLine = true;
									Results[i].goodlines ++;
									l.fields.Add(most[linecounter]);
									l.FieldCandIndex[dictSearchfields[ContextBase.gFieldMapping.PosTotalNetAmount].Index] = 
										l.fields.Count - 1;
									Result.Add(l);
									Result.Bottom = System.Math.Max(Result.Bottom,l.Bottom);
									Result.Top = System.Math.Min(Result.Top,l.Top);
									Result.Right = System.Math.Max(Result.Right,l.Right);
									Result.Left = System.Math.Min(Result.Left,l.Left);
								}
							}
						}
					}

					// Result with most rows is first
					CompTextTable Comp = new CompTextTable();
					// CompTextTable decides the order here, and only Results[0] is used
					// afterwards.
					ISortClass<TextTable> SortClass1 = new BubbleSort<TextTable>();
					SortClass1.CompFunc = Comp; 
					SortClass1.Sort(Results, 0, Results.Count - 1);
					
					// After sorting, the candidate with the most rows comes first. If most is
					// empty, Results is empty as well and Result1 stays null.
					TextTable Result1 = Results.Count > 0 ? Results[0] : null; 

					// Only runs when an article number field is mapped. Keys with no matching page
					// line, -1 included, are skipped.
					if (ContextBase.gFieldMapping.PosArticleNumber.Length > 0) 
					{
						@field res;
						foreach (int lnr in dictAmountlines.Keys)
						{
							lineid = lnr;
							if (!PageAmounts.ContainsKey(lineid))
								continue;
							outline = table.Rows[dictAmountlines[lineid]];
							res = GetArticleNumber(null, PageAmounts[lineid].CompleteLine);
							if (res != null) 
							{
								outfield = (IField) outline.Regions[ContextBase.gFieldMapping.PosArticleNumber];
								outfield.Value.BoundingBox.Top = res.Top;
								outfield.Value.BoundingBox.Bottom = res.Bottom;
								outfield.Value.BoundingBox.Left = res.Left;
								outfield.Value.BoundingBox.Right = res.Right;
								outfield.Value.Text = res.value;
								outfield.SetSheetRef(page, ESheetSide.SHEETSIDE_FRONT);
							}
						}
					}
					if (ContextBase.gFieldMapping.PosArticleText.Length > 0)
					{
                        @field res;
                        foreach (int lnr in dictAmountlines.Keys)
						{
                            lineid = lnr;
							if (!PageAmounts.ContainsKey(lineid))
								continue;
							outline = table.Rows[dictAmountlines[lineid]];
							// The text search starts right of the row's article number box, so an
							// article number filled just above moves the text start.
							res = GetArticleText(PageAmounts[lineid].CompleteLine, 
								((IField)outline.Regions[ContextBase.gFieldMapping.PosArticleNumber]).Value.BoundingBox.Right);
							if (res != null) 
							{
								outfield = (IField) outline.Regions[ContextBase.gFieldMapping.PosArticleText];
								outfield.Value.BoundingBox.Top = res.Top;
								outfield.Value.BoundingBox.Bottom = res.Bottom;
								outfield.Value.BoundingBox.Left = res.Left;
								outfield.Value.BoundingBox.Right = res.Right;
								outfield.Value.Text = res.value;
								outfield.SetSheetRef(page, ESheetSide.SHEETSIDE_FRONT);
							}
						}
					}
					
					// Each line of the first-ranked candidate becomes a new row unless its line
					// index already has an output row; for those lines the amount value is blanked
					// and the line is skipped.
					if (Result1 != null) 
					{
						for (i = 0; i < Result1.Count; i++) 
						{
							debugsb = new StringBuilder();

							// Total amount of line, search for missing lines
							field = Result1[i].fields[Result1[i].fields.Count - 1];
							foreach (int lnr in dictAmountlines.Keys)
							{
								if (field.lIndex == lnr)
								{
									field.value = "";
									break;
								}
							}
							if (field.value != "") 
							{
								for (linecounter = 0; linecounter <= Searchfields.Count - 1; linecounter++) 
								{
									RegionDefinition tmpField;
									tmpField = Searchfields[linecounter];
									// Each search field is checked against the amount with a
									// threshold of 0.5. The entry at that index is marked not
									// usable with quality 0 when the check fails.
									if (! tmpField.TypeHandler.MatchField(tmpField, field, true, 0.5)) 
									{
										field[linecounter].ValueExt = modBase.csStrNotUsable;
										field[linecounter].GueteKand = 0;
									}
								}

								// The new row goes before the first row on this page whose amount
								// box starts lower than this amount. When no row qualifies, the
								// index stays -1.
								insertindex = -1;
								foreach (IRow row in table.Rows) 
								{
									if (((IField) row.Regions[ContextBase.gFieldMapping.PosTotalNetAmount]).SheetIndex == page && 
										row.Regions[ContextBase.gFieldMapping.PosTotalNetAmount].BoundingBox.Top > field.Top) 
									{
										insertindex = row.Index;
										break;
									}
								}
	
								// Create line
								outline = table.Rows.Create(insertindex);

								// Calc Line position
								yMax = 1000000;
								yMin = 0;
								xMax = 0;
								xMin = 1000000;
	
								for (linecounter = 0; linecounter <= Searchfields.Count-1;linecounter++) 
								{
                                    // Search fields whose names start with ZZZZZ get no region and
                                    // no value.
                                    if (!Searchfields[linecounter].Name.StartsWith("ZZZZZ", StringComparison.Ordinal))
                                    {
                                        if (Searchfields[linecounter].Name != ContextBase.gFieldMapping.PosTotalNetAmount)
                                        {
                                            // With every candidate except the net amount cleared,
                                            // FillTableField falls back to DienstRedirectField for
                                            // the other fields. It writes nothing when that
                                            // redirect is negative.
                                            Result1[i].FieldCandIndex[linecounter] = -1;
                                            Result1[0].FieldCandIndex[linecounter] = -1;
                                        }
                                        outfield = (IField)outline.Regions[Searchfields[linecounter].Name];
                                        FillTableField(outfield, Result1, 0, i, linecounter, page, 1);
                                        if (!outfield.Value.BoundingBox.IsEmpty)
                                        {
                                            if (yMax > outfield.Value.BoundingBox.Top) yMax = outfield.Value.BoundingBox.Top;
                                            if (xMin > outfield.Value.BoundingBox.Left) xMin = outfield.Value.BoundingBox.Left;
                                            if (yMin < outfield.Value.BoundingBox.Bottom) yMin = outfield.Value.BoundingBox.Bottom;
                                            if (xMax < outfield.Value.BoundingBox.Right) xMax = outfield.Value.BoundingBox.Right;
                                        }
                                        outfield.SetSheetRef(page, ESheetSide.SHEETSIDE_FRONT);
                                        debugsb.Append("'" + outfield.Value.Text + "' +");
                                    }
								}

								if (ContextBase.gFieldMapping.PosArticleNumber.Length > 0) 
								{
									// Results[0] is the same table as Result1, so its first row
									// gives the article column.
									field = GetArticleNumber(Results[0], PageAmounts[Result1[i].fields[0].LineNo].CompleteLine);
									if (field != null) 
									{
										outfield = (IField) outline.Regions[ContextBase.gFieldMapping.PosArticleNumber];
										outfield.Value.BoundingBox.Top = field.Top;
										outfield.Value.BoundingBox.Bottom = field.Bottom;
										outfield.Value.BoundingBox.Left = field.Left;
										outfield.Value.BoundingBox.Right = field.Right;
										outfield.Value.Text = field.value;
										outfield.SetSheetRef(page, ESheetSide.SHEETSIDE_FRONT);
									}
								}
								if (ContextBase.gFieldMapping.PosArticleText.Length > 0)
								{
									// The start is the right edge of outfield, which is the
									// article number region if it was just filled and otherwise
									// the last region written in the loop.
									field = GetArticleText(PageAmounts[Result1[i].fields[0].LineNo].CompleteLine, outfield.Value.BoundingBox.Right);
									if (field != null) 
									{
										outfield = (IField) outline.Regions[ContextBase.gFieldMapping.PosArticleText];
										outfield = (IField) outline.Regions[ContextBase.gFieldMapping.PosArticleText];
										outfield.Value.BoundingBox.Top = field.Top;
										outfield.Value.BoundingBox.Bottom = field.Bottom;
										outfield.Value.BoundingBox.Left = field.Left;
										outfield.Value.BoundingBox.Right = field.Right;
										outfield.Value.Text = field.value;
										outfield.SetSheetRef(page, ESheetSide.SHEETSIDE_FRONT);
									}
								}
								if (yMax > 0) 
								{
									// The row box is the union of all non-empty field boxes
									// gathered above.
									outline.BoundingBox.SetCoordinates(xMin, yMax, xMax, yMin);
									outline.SetSheetRef(page, ESheetSide.SHEETSIDE_FRONT);
								}
                                modDebug.log_debug2("GenerateTableDienst", "assign line " + outline.Index + ": " + debugsb.ToString());
							}
						}
					}
				}
			}
		}
		#endregion


		/// <summary>
		/// Get the MostRightAmounts from a specific page
		/// </summary>
		/// <param name="PageNum">page number</param>
		/// <param name="PageAmounts">amounts</param>
		/// <returns></returns>
		protected VarArray<@field> GetMostRightAmountsFromPage(int PageNum, AmountTable PageAmounts)
		{
			// Create and initialize result
			VarArray<@field> ret = new VarArray<@field>();
			RecoAmount myAmount;
			TableAmounts LineAmounts;
			int AmountCount, XAmount, PosOfMaxXAmount;
			@field newField;
			string formattedAmount;

			// Each line yields at most one field: the amount furthest to the right among those on
			// PageNum that Matching.Amount accepts. Lines with no such amount yield nothing.
			foreach (int LineNum in PageAmounts.Keys) 
			{
				LineAmounts = PageAmounts[LineNum];
				// Gibt es Beträge in dieser Reihe?
				AmountCount = LineAmounts.Count;
				// Starting at -1 lets an amount whose right edge is 0 still be chosen.
				XAmount = -1;
				PosOfMaxXAmount = -1;

				for (int i = 0; i < AmountCount; i++) 
				{
					myAmount = LineAmounts[i];
					if (myAmount.PageNo != PageNum) 
					{
						continue;
					}

					if (!Matching.Amount(myAmount.Value)) 
					{
						continue;
					}

					// m.E. ist es vollkommen ausreichend nur nach dem am weitesten rechtsstehendem Wert zu suchen
					if (myAmount.Right > XAmount) 
					{
						XAmount = myAmount.Right;
						PosOfMaxXAmount = i;
					}
				}
	
				if (PosOfMaxXAmount < 0) 
				{
					continue;
				}

				myAmount = LineAmounts[PosOfMaxXAmount];

				// convertiere RecoAmount in @field
				newField = new @field();
				newField.Top = myAmount.Top;
				newField.Bottom = myAmount.Bottom;
				newField.Left = myAmount.Left;
				newField.Right = myAmount.Right;
				newField.value = myAmount.Value;
				// lIndex keeps the line number, which GenerateTableDienst uses to find the line
				// again in PageAmounts.
				newField.lIndex = myAmount.LineNo;
				newField.SheetIndex = myAmount.SheetIndex(this.Target);
				newField.SheetSide = ESheetSide.SHEETSIDE_FRONT;
				formattedAmount = newField.value;
				formattedAmount = Externals.FormatField( (ERegionType) eDiType.DIR_field_type_amount, formattedAmount, default(EFormatFieldFlag), null );
				ret.Add(newField);
			}

			return ret;
		}

		/// <summary>
		/// Fill given field
		/// </summary>
		/// <param name="objField">field</param>
		/// <param name="Tabelle">textable</param>
		/// <param name="rline">result line</param>
		/// <param name="Line">line</param>
		/// <param name="Candindex">candidat index</param>
		/// <param name="SheetCounter">sheet index</param>
		/// <param name="TableSearchMode">mode</param>
		private void FillTableField(IField objField, TextTable Tabelle, int rline, int Line, int Candindex, int SheetCounter, int TableSearchMode)
		{
			try
			{
				// Line is the row being written, and rline is the reference row used to place a
				// missing value.
				int index = Candindex;
				@field field;
				Line l1 = Tabelle[Line];
				Line l2 = Tabelle[rline];
				if (TableSearchMode != 0) 
				{
					// In table search mode a row with no candidate for this field falls back to
					// its DienstRedirectField. A negative result makes the method return without
					// writing.
					if (l1.FieldCandIndex[index] < 0) 
					{
						index = this.cpTable.SearchFields[index].DienstRedirectField;
					}
				} 
				if (index < 0) 
				{
					return;
				}

				RegionDefinition searchfield = this.cpTable.SearchFields[index];
				// Without a usable candidate the default value is written with an empty box. If
				// the reference row has a candidate, its box is moved by the same offset from that
				// row's bottom. Example: reference bottom 500, field 480–495, row bottom 600,
				// giving 580–595.
				if (l1.FieldCandIndex[index] < 0 || l1.FieldCandIndex[index] >= l1.Count) 
				{
					objField.Value.Text = searchfield.DefaultValue;
					objField.Value.BoundingBox.Clear();
					objField.SheetIndex = SheetCounter;
					objField.SheetSide = (int)ESheetSide.SHEETSIDE_FRONT;
					if (l2.FieldCandIndex[index] >= 0) 
					{
						field = l2.FieldCand[index];
						objField.Value.BoundingBox.Top = (int)(l1.Bottom + (field.Top - l2.Bottom));
						objField.Value.BoundingBox.Bottom = (int)(l1.Bottom + (field.Bottom - l2.Bottom));
						objField.Value.BoundingBox.Left = field.Left;
						objField.Value.BoundingBox.Right = field.Right;
					}
				} 
				else 
				{
					field = l1.FieldCand[index];
					// Both branches write the raw field value; a single price outside normalize
					// mode only adds a debug log entry.
					if (ContextGlobals.gPosPriceOutputMode != EPosPriceMode.FORMAT_NORMALIZE && objField.Name == ContextBase.gFieldMapping.PosSinglePrice)
                    {
                        modDebug.log_debug3("FillTableField","Use raw amount for " + field.value + ": " + field.value);
                        objField.Value.Text = field.value;
					} 
					else objField.Value.Text = field.value;
					objField.Value.BoundingBox.Top = field.Top;
					objField.Value.BoundingBox.Bottom = field.Bottom;
					objField.Value.BoundingBox.Left = field.Left;
					objField.Value.BoundingBox.Right = field.Right;
					objField.SheetIndex = field.SheetIndex;
					objField.SheetSide = (int)field.SheetSide;
				}
			}
			catch (Exception ex)
			{
				if (ex.InnerException==null) 
				{
					throw new System.ApplicationException(ex.Message, ex);
				}
				throw new System.ApplicationException(ex.Message + "\r\n" + ex.StackTrace, ex);
			}
		}
	}
}
