/*
 * Classifies text values (digits, letters, numbers, amounts, dates, percentages, quantities,
 * currencies, units) by character tests, regular expressions and table lookups, and builds field
 * candidates from neighbouring line segments. Most string predicates delegate to ValueByRE with
 * RegBase patterns, and the CRegionType overloads only compare the region type. The Field overload
 * that takes a line grows a candidate by merging following segments and scores each stage with the
 * master-data Value check. The dictionary overload records on each value candidate the best
 * attracting key field. The last overload tests whether two fields cover nearly the same box.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DCat.Interop;
using Zendelor.Verify.Interop;
using Zendelor.DFingerprint.Interop;
using System.Globalization;
using DContextEngine.Finders;


namespace DContextEngine
{
	internal static partial class Matching
	{
		/// <summary>
		/// True only for a non-empty string of ASCII digits '0' to '9'; other Unicode digits are
		/// rejected.
		/// </summary>
		internal static bool Digit(String s)
		{
			try
			{

				if (s.Length == 0)
					return false;
				for (int i = 0; i < s.Length; i++)
					if (s[i] < '0' || s[i] > '9')
						return false;
				return true;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		internal static bool Digit(Char c)
		{
			return Digit(c.ToString());
		}

		/// <summary>
		/// Accepts anything double.TryParse takes with NumberStyles.Any under the installed UI
		/// culture. Separators, currency symbols, signs and exponents therefore depend on the
		/// machine's UI language: "1.234,5" parses as intended only where ',' is the decimal
		/// separator.
		/// </summary>
		internal static bool Numeric(string buf)
		{
			double result;
			if (double.TryParse(buf, NumberStyles.Any, CultureInfo.InstalledUICulture, out result))
				return true;
			else
				return false;
		}

		/// <summary>
		/// Accepts non-empty strings made only of ASCII letters plus ä, ö, ü and ß. Lowercasing
		/// first lets the a to z range cover uppercase letters too.
		/// </summary>
		internal static bool Alpha(String s)
		{
			try
			{

				if (s.Length == 0)
					return false;
				s = s.ToLower();
				for (int i = 0; i < s.Length; i++)
				{
					Char c = s[i];
					if (("äöüÄÖÜß").Contains(c.ToString()))
						continue;
					if (c < 'a' || c > 'z')
						return false;
				}
				return true;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		internal static bool Alpha(Char c)
		{
			return Alpha(c.ToString());
		}

		/// <summary>
		/// Every character must pass Alpha or Digit, so "Müller1" is true and "A-1" or "A 1" is
		/// false. An empty string is false.
		/// </summary>
		internal static bool Alnum(String s)
		{
			try
			{
				if (s.Length == 0)
					return false;
				for (int i = 0; i < s.Length; i++)
				{
					Char c = s[i];
					if (Alpha(c) || Digit(c))
						continue;
					return false;
				}
				return true;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		/// <summary>
		/// Requires the pattern to cover the entire value. A match can never be longer than the
		/// value, so the length test passes only when the match spans all of it. NoCase switches on
		/// IgnoreCase for the expression built by RegBase.Expression.
		/// </summary>
		internal static bool ValueByRE(string RegExp, bool NoCase, string value)
		{
			try
			{
				System.Text.RegularExpressions.RegexOptions flags = System.Text.RegularExpressions.RegexOptions.None;
				if (NoCase)
					flags = System.Text.RegularExpressions.RegexOptions.IgnoreCase;
				System.Text.RegularExpressions.Regex expression = RegBase.Expression(RegExp, flags);
				System.Text.RegularExpressions.Match match = expression.Match(value);
				if (!match.Success) // the whole regexp does not match
					return false;
				if (value.Length > match.Length) // the regexp match is shorter as the value (e.g. "3.75,-"
					return false;
				return true;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		internal static bool Amount(string AmountValue)
		{
			// Either of the two amount patterns is enough, and both are tried case-insensitively.
			return ValueByRE(RegBase.RE_Amount, true, AmountValue) || ValueByRE(RegBase.RE_Amount3, true, AmountValue);
		}

		internal static bool Amount(CRegionType TypeNumber)
		{
			return TypeNumber == CRegionType.Amount;
		}

		internal static bool Currency(string v2)
		{

			try
			{
				if (v2.Length == 0)
					return false;
				// The value counts as currency only when RegBase.SplitCurrencyPosition, given the
				// lowercased text with ü folded to u, returns the full string length.
				string v = v2.ToLower().Replace("ü", "u");
				// Special case mix currency and numbers
				int cp = RegBase.SplitCurrencyPosition(v);
				return (cp == v.Length);
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		// Return the normed quality determined by RE
		static double MatchValueByREX(string RegExp, bool NoCase, ref string value)
		{
			// Searches right to left, so matching starts from the end of the value. No match, or
			// an empty value, gives 0. value is passed by ref but left unchanged.
			try
			{
				double Guete = 0;
				if (value.Length == 0)
					return 0;
				System.Text.RegularExpressions.Regex expression;
				if (NoCase)
					expression = RegBase.Expression(RegExp, System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
				else
					expression = RegBase.Expression(RegExp, System.Text.RegularExpressions.RegexOptions.RightToLeft);
				System.Text.RegularExpressions.Match match = expression.Match(value);
				if (!match.Success) // the whole regexp does not match
					return 0;
				// The score is the matched fraction of the value: a 4-character match in an
				// 8-character value gives 0.5, and a full match gives 1.
				Guete = (double)match.Length / value.Length;
				return Guete;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		/// <summary>
		/// Accepts a field when its trimmed text covers at least Qualitaet of the region's pattern
		/// and, if a table is set, also appears in that table. With only a table, the lookup alone
		/// decides. With neither a pattern nor a table, the result is false.
		/// </summary>
		internal static bool Value(@field wert, RegionDefinition Feldtyp, double Qualitaet)
		{
			try
			{
				bool Value = false;
				double f;
				string buf = wert.value.Trim();
				int[] Treffer;
				object Spaltenwert = null, Modes = null, Spaltenname = null;
				f = -1;
				if (Feldtyp.RegExp.Length > 0)
				{
					// f stays -1 when there is no pattern, which lets the table lookup below run.
					f = MatchValueByREX(Feldtyp.RegExp, Feldtyp.IgnoreCase, ref buf);
					if (f == 1)
						Value = true;
					else if (f >= Qualitaet) Value = true;
					else Value = false;
				}
				// f is reused as the match mode: IgnoreCase regions use TABLE_COMPLETE and others
				// use EXACT. The table result (at most 10 hits) overrides the pattern verdict. A
				// pattern score below Qualitaet skips the lookup and returns false.
				if (Feldtyp.Tabelle.Length > 0 && (f == -1 || f >= Qualitaet))
				{
					if (Feldtyp.IgnoreCase)
						f = (int)MatchModes.TABLE_COMPLETE;
					else
						f = (int)MatchModes.EXACT;
					Spaltenname = new object[] { Feldtyp.ValueColumn };
					Modes = new object[] { (short)f };
					Spaltenwert = new object[] { buf };
					if (Spaltenwert != null)
					{
						Treffer = ConvertTo.IntArray(CatDB4Context.FullMatch(Feldtyp.Tabelle, Spaltenname, Spaltenwert, Modes, 10));
						Value = Treffer.GetUpperBound(0) >= 0;
					}
				}

				return Value;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		internal static bool DBLookup(CRegionType TypeNumber)
		{
			return TypeNumber == CRegionType.DBLookup;
		}

		internal static bool Date(string DateValue)
		{
			return ValueByRE(RegBase.RE_Dat, true, DateValue);
		}

		internal static bool Date(CRegionType TypeNumber)
		{
			return TypeNumber == CRegionType.Date;
		}

		internal static bool PercentRate(CRegionType TypeNumber)
		{
			return TypeNumber == CRegionType.Percentrate;
		}

		internal static bool PercentRate(string PercentValue)
		{
			return ValueByRE(RegBase.RE_PercentRate, true, PercentValue);
		}

		internal static bool Quantity(string QuantityValue)
		{
			return ValueByRE(RegBase.RE_Quantity, true, QuantityValue);
		}

		internal static bool Quantity(CRegionType TypeNumber)
		{
			return TypeNumber == CRegionType.Quantity;
		}

		internal static bool QuantityUnit(String wert)
		{
			try
			{
				double f;
				// Trimming whitespace, then trailing punctuation, then whitespace again handles
				// gaps before the punctuation: "kg ." becomes "kg ", then "kg".
				string buf = wert.Trim();
				buf = buf.TrimEnd(new char[] { '.', ',', ';', ':', '#', '*', '§', '&', '%', '\'', '!', '|', '\'', '"' });
				buf = buf.Trim();
				int[] Treffer;
				object Spaltenwert = null, Modes = null, Spaltenname = null;
				string Tabelle = ContextGlobals.gDatabaseMapping.QuantityUnits.Name;
				string Column = ContextGlobals.gDatabaseMapping.QuantityUnits.ColumnKey;
				f = (int)MatchModes.TABLE_COMPLETE;
				// Without the configured units column there is nothing to look up, so the value is
				// not a unit.
				if (!CatDB4Context.ColumnExists(Tabelle, Column))
					return false;
				Spaltenname = new object[] { Column };
				Modes = new object[] { (short)f };
				Spaltenwert = new object[] { buf };
				Treffer = ConvertTo.IntArray(CatDB4Context.FullMatch(Tabelle, Spaltenname, Spaltenwert, Modes, 10));

				return Treffer.GetUpperBound(0) >= 0;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		/// <summary>
		/// Tests the segment at Index and the texts formed by merging it with following segments on
		/// the same line. objField is set to the candidate field with score, row id and matched
		/// text. Only the unmerged segment is also tried split into parts. Returns false with
		/// objField null when no stage matched.
		/// </summary>
		internal static bool Field(CMatchParams MatchParams, CEnhancedText FreeText, Line objLine, int Index, out @field objField)
		{
			bool bFieldValid = false;
			string TmpValue, TestValue, TmpMessage2, MergeValue = "";
			bool bResult;
			double MatchQuality, PrevQuality, MatchQualityWholeString = 0;
			int MatchMode, MatchModeWholeString = 0;
			double SegmentDist;
			string sTmpMessage = "";
			string sTmpMessage2 = "";
			string sTmpMessage2Splitted = "";
			@field afield, keepfield;
			@field MergedField = null;
			int i;
			int SplitCharIdx, SplitIdx = -1;
			string[] splitted = null;

			MatchQuality = 0;
			MatchMode = 0;
			SplitIdx = -1;
			bFieldValid = false;
			objField = null;
			sTmpMessage = "";
			afield = objLine.fields[Index];

			// A start segment whose box is already used by one of ExcludeFields in the current
			// result yields no candidate.
			if (modBase.CheckIfSegmentIsUsed(afield.Left, afield.Top, afield.Right, afield.Bottom, afield.SheetIndex, afield.SheetSide, ContextEnvironment.Result, MatchParams.ExcludeFields))
			{
				modDebug.log_debug2("AxMatchField", "Segment '" + afield.value + "' used by one of the following fields: " + MatchParams.ExcludeFields);

				return bFieldValid;
			}

			// iMerges counts segments from Index to the end of the line, Index included: 5 fields
			// with Index 3 give 2. Merging normally stops at min(iMerges, MergeLength). bContinue
			// can extend it while the score rises, and the i > iMerges check keeps it inside the
			// line.
			int iMerges = objLine.fields.Count - Index;
			int iMergeLength = Math.Min(iMerges, MatchParams.MergeLength);
						
			TmpValue = afield.value;
			PrevQuality = 0;
			bool bContinue = false;

			for (i = 1; (i <= iMergeLength) || bContinue; i++)
			{
				if (i > iMerges)
				{
					break;
				}

				if (i > 1)
				{
					MergedField = objLine.fields[Index + i - 1];

					// Merging stops at the first following segment that is used by an excluded
					// field, has no vertical overlap with the box merged so far, or lies too far
					// to the right.
					if (modBase.CheckIfSegmentIsUsed(MergedField.Left, MergedField.Top, MergedField.Right, MergedField.Bottom, MergedField.SheetIndex, MergedField.SheetSide, ContextEnvironment.Result, MatchParams.ExcludeFields))
					{
						modDebug.log_debug2("AxMatchField", "Merge: Segment '" + MergedField.value + "' used by one of the following fields: " + MatchParams.ExcludeFields);
						break;
					}
					if (afield.Top > MergedField.Bottom || afield.Bottom < MergedField.Top)
					{ // no overlap of vertical range
						break;
					}
					
					if (!MatchParams.bMergeFarSegments)
					{
						// The gap limit is 1.5 × min(3.5 × average character width of both parts,
						// SegmentMergeWidth). For 100 px over 10 characters, that is 10 px per
						// character, giving 35; with SegmentMergeWidth 50 the limit is 52.5 px.
						// afield is the merged field from earlier rounds, so its width and text
						// length accumulate.
						SegmentDist = 1.5 * Math.Min((((double)(afield.Right - afield.Left) + (double)(MergedField.Right - MergedField.Left)) / (afield.value.Length + MergedField.value.Length)) * 3.5, (double)FreeText.SegmentMergeWidth);
						if (Math.Abs(afield.Right - MergedField.Left) >= SegmentDist)
						{  // no near segments -> criteria for 'similar height' is not sufficient
							break;
						}
					}
					
					TmpMessage2 = TmpValue;
					MergeValue = MergedField.value;
					// Trimming both parts before joining them with MergeChar removes trim
					// characters at the seam.
					if (MatchParams.bTrimOnMerge)
					{ // Both parts are trimmed before merging
						Trim.Value(MatchParams, ref TmpMessage2);
						Trim.Value(MatchParams, ref MergeValue);
						TmpValue = (TmpMessage2 + MatchParams.MergeChar + MergeValue).Trim();
					}
					else
						TmpValue = TmpMessage2 + MatchParams.MergeChar + MergeValue;
				}

				// First: complete value 
				TestValue = TmpValue;

				// MatchMode receives the row id written by Value's RowId output and is later
				// stored as CustomSearchRowId.
				bResult = Value(MatchParams, TmpValue, out MatchQuality, out MatchMode, ref sTmpMessage, false);

				// Second: Split candidate in parts
				if (!bResult && i == 1 && MatchParams.SplitChars.Length > 0)
				{
					bool bSplitted = false;
					for (SplitCharIdx = 0; SplitCharIdx < MatchParams.SplitChars.Length; SplitCharIdx++)
					{
						splitted = TmpValue.Split(MatchParams.SplitChars[SplitCharIdx]);
						if (splitted.GetUpperBound(0) > 0)
						{
							for (SplitIdx = 0; SplitIdx <= splitted.GetUpperBound(0); SplitIdx++)
							{
								if (Value(MatchParams, splitted[SplitIdx], out MatchQualityWholeString, out MatchModeWholeString, ref sTmpMessage2Splitted, false))
								{
									bSplitted = true;
									break;
								}
							}
							if (bSplitted)
								break;
						}
					}
					if (bSplitted)
					{
						afield.CustomSearchQuality = MatchQualityWholeString;
						afield.CustomSearchRowId = MatchModeWholeString;
						afield.fvalue = splitted[SplitIdx];
						objField = afield;
						bFieldValid = true;
						modDebug.log_debug2("AxMatchField", "Value (" + TmpValue + ") splitted: " + sTmpMessage2Splitted);
						return bFieldValid;
					}
				}

				if (sTmpMessage.Length > 0)
					sTmpMessage = sTmpMessage + ", mergeCount=" + i;


				// A drop in score magnitude ends the loop only when the previous step scored
				// exactly 1. The message for the best stage is kept only when the score did not
				// drop.
				if (Math.Abs(MatchQuality) < Math.Abs(PrevQuality))
				{
					if (PrevQuality == 1)  // always preferred quality 1
						break;
				}
				else
					sTmpMessage2 = sTmpMessage;

				// After a merge, afield becomes a clone spanning both boxes. Its right edge comes
				// from the new segment, its top and bottom are widened, and its value is the
				// merged text, so later geometry checks use the merged box.
				if (i > 1)
				{
					keepfield = afield.Clone();
					keepfield.Right = MergedField.Right;
					keepfield.Top = Math.Min(keepfield.Top, MergedField.Top);
					keepfield.Bottom = Math.Max(keepfield.Bottom, MergedField.Bottom);
					keepfield.value = TmpValue;
					keepfield.MergedFields = i;
					afield = keepfield;
				}

				// objField ends up as the field of the latest stage whose Value check succeeded,
				// even if that stage scored lower than an earlier one.
				if (bResult)
				{
					afield.CustomSearchQuality = MatchQuality;
					afield.CustomSearchRowId = MatchMode;
					afield.fvalue = TmpValue;
					objField = afield;
					objField.value = TmpValue;
					bFieldValid = true;
				}
				
				// Going past MergeLength continues only while the score strictly rises from a
				// non-negative previous score. A negative previous score ends any extension.
				if(PrevQuality >= 0)
					bContinue = (MatchQuality - PrevQuality) > 0;
				else
					bContinue = false;
				PrevQuality = MatchQuality;
			}

			if (sTmpMessage2.Length > 0)
				modDebug.log_debug2("AxMatchField", sTmpMessage2);
			return bFieldValid;
		}

		/// <summary>
		/// Records on a value candidate, keyed by its Id in cands, the row id, score and distance
		/// of an attracting key field. Repeated calls for the same candidate merge in further keys.
		/// </summary>
		internal static void Field(Dictionary<int, @field> cands, @field candField, @field keyField, double segDist, double pixDist, bool bIsRight)
		{
			try
			{
				Logger.Log("Check value candidate " + candField.value);
				@field candFieldF;
				// gdist = segDist - 3 × pixDist. Non-positive results are shifted below -1 while
				// keeping their order: 0 becomes -1, and segDist 0.5 with pixDist 0.3 gives -0.4,
				// which becomes -1.4.
				double distInclPix = segDist - pixDist * 3;
				if (distInclPix <= 0)
					distInclPix = -1 - Math.Abs(distInclPix);

				if (cands.ContainsKey(candField.Id))
				{
					candFieldF = cands[candField.Id];
					// If the stored candidate has KeyIsRightP set and the new key does not, the
					// new key is ignored entirely. If the stored flag is clear, the new key has it
					// set and gdist exceeds 0.75, the key's values are written onto candField and
					// the row id, score and distance updates below are skipped.
					if (candFieldF.KeyIsRightP && !bIsRight)
					{
						modDebug.log_debug2("Ax.MatchField", "New attractor for candidate '" + keyField.value + "' rejected, because candidate has an attractor direct to the left");
						return;
					}
					else if (!candFieldF.KeyIsRightP & bIsRight)
					{
						if (distInclPix > 0.75)
						{
							modDebug.log_debug2("Ax.MatchField", "New attractor for candidate '" + keyField.value + "' set, because the attractor is direct to the left of the candidate");
							candField.KeyRowIdP = keyField.CustomSearchRowId;
							candField.KeyScoreP = keyField.CustomSearchQuality;
							candField.KeyDistP = distInclPix;
							candField.KeyIsRightP = bIsRight;
							modDebug.log_debug2("Ax.MatchField", "New candidate values'" + candField.value +
								   "' (gdist=" + Math.Round(distInclPix, 4, MidpointRounding.AwayFromZero) +
								   ", seg="+Math.Round(segDist, 4, MidpointRounding.AwayFromZero)+
								   ", pix=" + Math.Round(pixDist, 4, MidpointRounding.AwayFromZero) +
								   "), " +
								   "attractor '" + keyField.value +
								   "' (guete=" + Math.Round(keyField.CustomSearchQuality, 4, MidpointRounding.AwayFromZero) +
								   ", rowid=" + keyField.CustomSearchRowId + ")");
							return;
						}
					}

						// RowId
						if (keyField.CustomSearchRowId > 0)
						{
							if ((candFieldF.KeyRowIdP < 1) || (candFieldF.KeyRowIdP > keyField.CustomSearchRowId))
							{
								candFieldF.KeyRowIdP = keyField.CustomSearchRowId;
								candFieldF.KeyScoreP = keyField.CustomSearchQuality;

								modDebug.log_debug2("Ax.MatchField", "Change candidate '" + candFieldF.value + "': new attractor '" + keyField.value + "', " +
									"new key rowid=" + keyField.CustomSearchRowId + "', new key guete=" + Math.Round(keyField.CustomSearchQuality, 4, MidpointRounding.AwayFromZero));
							}
						}
						// Score
						if (keyField.CustomSearchQuality > 0)
						{
								if (candFieldF.KeyScoreP < keyField.CustomSearchQuality)
								{
									candFieldF.KeyScoreP = keyField.CustomSearchQuality;
									modDebug.log_debug2("Ax.MatchField", "Change candidate '" + candFieldF.value + "': new attractor '" + keyField.value + "', new key guete=" + Math.Round(keyField.CustomSearchQuality, 4, MidpointRounding.AwayFromZero));
								}
						}
						else if (keyField.CustomSearchQuality < 0)
						{
							candFieldF.KeyScoreP = candFieldF.KeyScoreP + keyField.CustomSearchQuality / 3;
							modDebug.log_debug2("Ax.MatchField", "Negative attractor ('" + keyField.value + "'), lower guete of candidate '" + candFieldF.value + "' by " + Math.Round(keyField.CustomSearchQuality / 3, 4, MidpointRounding.AwayFromZero) + " to guete=" + Math.Round(candFieldF.KeyScoreP, 4, MidpointRounding.AwayFromZero));
						}

					// Dist
					if (candFieldF.KeyDistP < distInclPix)
					{
						candFieldF.KeyDistP = distInclPix;
						modDebug.log_debug2("Ax.MatchField", "Change candidate '" + candFieldF.value + "': new attractor '" + keyField.value + "', new gdist=" + distInclPix + " (seg=" + Math.Round(segDist, 4, MidpointRounding.AwayFromZero) + ", pix=" + Math.Round(pixDist, 4, MidpointRounding.AwayFromZero) +")");
					}
				}
				else
				{
					// A new candidate takes all attractor values from this key and is added under
					// its Id.
					candField.KeyRowIdP = keyField.CustomSearchRowId;
					candField.KeyScoreP = keyField.CustomSearchQuality;
					candField.KeyDistP = distInclPix;
					candField.KeyIsRightP = bIsRight;
					cands.Add(candField.Id, candField);
					Logger.Log("Add value candidate " + candField.value);
					modDebug.log_debug2("Ax.MatchField", "Add candidate '" + candField.value +
						   "' (gdist=" + Math.Round(distInclPix, 4, MidpointRounding.AwayFromZero) +
						   ", seg=" + Math.Round(segDist, 4, MidpointRounding.AwayFromZero) +
						   ", pix=" + Math.Round(pixDist, 4, MidpointRounding.AwayFromZero) +
						   "), " +
						   "attractor '" + keyField.value +
						   "' (guete=" + Math.Round(keyField.CustomSearchQuality, 4, MidpointRounding.AwayFromZero) +
						   ", rowid=" + keyField.CustomSearchRowId + ")");
				}
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}


		/// <summary>
		/// Verifies that two fields cover the same area
		/// </summary>
		internal static bool Field(IField Field1, IField Field2)
		{
			// Fields with an empty bounding box never count as covering the same area.
			if (Field1.BoundingBox.IsEmpty) return false;
			if (Field2.BoundingBox.IsEmpty) return false;

			Rectangle R1 = ConvertTo.Rectangle(Field1.BoundingBox);
			Rectangle R2 = ConvertTo.Rectangle(Field2.BoundingBox);
			Rectangle ri = Rectangle.Intersect(R1, R2);

			if (ri.IsEmpty) return false;
			// Rectangle.Intersect returns a zero-width or zero-height box for rectangles that only
			// touch. Rejecting those also keeps the area division below from dividing by zero.
			if (ri.Height == 0) return false;
			if (ri.Width == 0) return false;

			Rectangle ru = Rectangle.Union(R1, R2);
			// The union is the bounding box of both rectangles, and integer division means its
			// area must be less than twice the overlap. Two 10×10 boxes offset vertically by 5
			// give 150/50 = 3, which is false; offset by 2 they give 120/80 = 1, which is true.
			int f = (ru.Width * ru.Height) / (ri.Width * ri.Height);
			if (f > 1) return false;
			return true;
		}
	}

}
