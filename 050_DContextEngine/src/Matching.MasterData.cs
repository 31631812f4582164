/*
 * Checks a text candidate against a master-data table column or, when no table is set, against a
 * regular expression, and reports a score and a table row id. Value drives the flow. It formats
 * the candidate and lets a hosted event or a delegate reshape it. It then queries the table
 * through TableColumn and lets an event or delegate veto the hit. The whole check runs a second
 * time on a trimmed copy of the candidate, and the result whose score is larger in magnitude is
 * kept. A negative score marks a hit on a row whose ColumnNList value is "~-".
 */
using System;
using DContextEngine.Finders;

namespace DContextEngine
{
	internal static partial class Matching
	{
		/// <summary>
		/// Looks up value in MatchParams.Table through CatDB4Context.FullMatch, which returns at
		/// most 100 hits, and turns the hits into a score. Values holds one entry per column in
		/// cols, with the candidate in its last slot, and modes gives each column's match mode. In
		/// TABLE_COMPLETE mode the first hit wins with score 1. In other modes the hit with the
		/// smallest normalized edit distance below 0.3 wins. When nothing qualifies, the method
		/// returns false with Guete 0 and RowId -1.
		/// </summary>
		private static bool TableColumn(CMatchParams MatchParams, object cols, object[] Values, object modes, string value, out double Guete, out int RowId, out string tmpMessage, bool bDebugOutput)
		{
			try
			{
				bool bRet;
				string tmp;
				int k;
				int MinKeyId = 0;
				Guete = 0;
				RowId = -1;
				bRet = false;
				tmpMessage = "";
				double DistRe, EditDist;
				string sDistKey = "";


				// Outside TABLE_COMPLETE, spaces are removed from both the candidate and the last
				// lookup value. The table values read in the distance loop below are stripped the
				// same way, so all three compare the same text.
				if (MatchParams.MatchMode != (int)MatchModes.TABLE_COMPLETE) //Do not remove whitespaces when complete value is needed
				{
					value = value.Replace(" ", "");
					Values[Values.GetUpperBound(0)] = Values[Values.GetUpperBound(0)].ToString().Replace(" ", "");
				}

				int[] Treffer;
				// Leading zeros are ignored only in EXACT and TABLE_COMPLETE modes. In any other
				// mode the flag is only logged, and the ordinary FullMatch with the per-column
				// modes is used. FullMatchIgnoringLeadingZeros is not given the modes array.
				if (MatchParams.bIgnoreLeadingZeros)
				{
					if (MatchParams.MatchMode == (int)MatchModes.EXACT || MatchParams.MatchMode == (int)MatchModes.TABLE_COMPLETE)
					{
						Treffer = ConvertTo.IntArray(modBase.FullMatchIgnoringLeadingZeros(MatchParams.Table, cols, Values, 100));
					}
					else
					{
						modDebug.log_debug("AxMatchTableColumn", "bIgnoreLeadingZeros used in invalid context, ignoring...");
						Treffer = ConvertTo.IntArray(CatDB4Context.FullMatch(MatchParams.Table, cols, Values, modes, 100));
					}
				}
				else
				{
					Treffer = ConvertTo.IntArray(CatDB4Context.FullMatch(MatchParams.Table, cols, Values, modes, 100));
				}

				// GetUpperBound(0) is -1 for an empty hit array, so this branch runs only when at
				// least one row was found.
				if (Treffer.GetUpperBound(0) >= 0)
				{
					if (MatchParams.MatchMode == (int)MatchModes.TABLE_COMPLETE)
					{
						Guete = 1;
						RowId = Treffer[0];
						bRet = true;
						// When ColumnNList is set, the row's value there decides the sign: "~-"
						// turns the score into -1, which callers treat as a negative match. The
						// hit still counts as found.
						if (MatchParams.ColumnNList.Length > 0)
						{
							tmp = CatDB4Context.Select(MatchParams.Table, MatchParams.ColumnNList, Treffer[0]);
							if (tmp == "~-")
							{
								Guete = -Guete;
								tmpMessage = "Found negative match : '" + value + "', guete=" + Guete + ", rowId=" + RowId;
							}
							else
								tmpMessage = "Found match : '" + value + "', guete=" + Guete + ", rowId=" + RowId;
						}
						else
							tmpMessage = "Found match : '" + value + "', guete=" + Guete + ", rowId=" + RowId;
					}
					else
					{
						// DistRe starts far above the 0.3 cutoff, so the first hit under the
						// cutoff always replaces it. MinKeyId keeps the row of the best hit so far
						// and breaks equal distances toward the lower row id.
						DistRe = 10000;
						for (k = 0; k <= Treffer.GetUpperBound(0); k++)
						{
							tmp = CatDB4Context.Select(MatchParams.Table, MatchParams.Column, Treffer[k]).Replace(" ", "");
							EditDist = ContextGlobals.LevenshteinValue(value, tmp, true);
							// Normalizing by the longer string makes the cutoff
							// length-independent. If LevenshteinValue gives 1 for two
							// six-character strings, the ratio is 1/6 ≈ 0.167, which passes the
							// cutoff and becomes a score of about 0.833.
							EditDist /= Math.Max(value.Length, tmp.Length); // normalization
							if ((EditDist < 0.3) && ((EditDist < DistRe) || ((EditDist == DistRe) && (Treffer[k] < MinKeyId)))) // choose the lowest rowId
							{
								DistRe = EditDist;
								MinKeyId = Treffer[k];
								sDistKey = tmp;
							}
						}
						// If every hit is at or above the 0.3 cutoff, the method returns false
						// even though FullMatch found rows.
						if (DistRe < 0.3) // keepup good results
						{
							Guete = 1 - DistRe;
							RowId = MinKeyId;
							bRet = true;
							if (MatchParams.ColumnNList.Length > 0)
							{
								tmp = CatDB4Context.Select(MatchParams.Table, MatchParams.ColumnNList, RowId);
								if (tmp == "~-")
								{
									Guete = -Guete;
									tmpMessage = "Found negative match '" + value + "' for key '" + sDistKey + "', guete=" + Guete + ", rowId=" + RowId;
								}
								else
									tmpMessage = "Found match '" + value + "' for key '" + sDistKey + "', guete=" + Guete + ", rowId=" + RowId;
							}
							else
								tmpMessage = "Found match '" + value + "' for key '" + sDistKey + "', guete=" + Guete + ", rowId=" + RowId;
						}
					}
				}

				if (tmpMessage.Length > 0)
				{
					modDebug.log_p_debug2(bDebugOutput, "AxMatchTableColumn", tmpMessage);
				}

				return bRet;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}

		/// <summary>
		/// Checks one candidate and reports its score in Guete, its row id in RowId, and the last
		/// diagnostic text in tmpMessage. An untrimmed pass comes first, then an optional pass on
		/// the trimmed value. The caller's tmpMessage is overwritten, not appended to.
		/// </summary>
		internal static bool Value(CMatchParams MatchParams, string value, out double Guete, out int RowId, ref string tmpMessage, bool bDebugOutput)
		{
			bool bRetVal;
			bool FireRetVal;
			string orgValue;
			double Guete2, GueteDist;
			int RowId2;
			bool bTryTrim;
			object Spaltennamen = null, Modes = null;
			string Filter = null;
			object[] Spaltenwerte = null;

			try
			{
				bRetVal = false;
				int FilterPos;
				bool bCandidateCheckHandled = false;

				Guete = 0;
				RowId = -1;
				orgValue = value;

				tmpMessage = "";
				FilterPos = -1;

				// An empty candidate returns false with Guete 0, RowId -1 and an empty message,
				// before any lookup.
				if (value.Length == 0)
					return bRetVal;
				if (MatchParams.Table.Length > 0)
				{
					// With a filter column, the lookup uses two columns. The filter column must
					// equal the environment value of FilterField exactly (TABLE_COMPLETE), and the
					// candidate goes into slot 1. An empty filter value aborts with false. Without
					// a filter column, the candidate goes into slot 0 of a one-column lookup.
					if (MatchParams.FilterColumn.Length > 0)
					{
						Filter = ContextEnvironment.GetValue(MatchParams.FilterField);
						if (Filter.Length == 0)
						{
							return bRetVal;
						}
						Spaltennamen = new object[] { MatchParams.FilterColumn, MatchParams.Column };
						Modes = new object[] { (int)MatchModes.TABLE_COMPLETE, MatchParams.MatchMode };
						Spaltenwerte = new object[] { Filter, "" };
						FilterPos = 1;
					}
					else
					{
						Spaltennamen = new object[] { MatchParams.Column };
						Modes = new object[] { MatchParams.MatchMode };
						Spaltenwerte = new object[] { "" };
						FilterPos = 0;
					}

					string formated;
					// PreFormatExp reshapes the candidate first. Under VSTA control, a handled
					// PreFormat event replaces the result. The PreFormatFunc delegate runs only
					// when val4test is still empty. An empty result skips the table lookup
					// entirely.
					RegBase.ProcessValueByFormatExp(MatchParams.PreFormatExp, MatchParams.bNoCase, value, out formated);
					string val4test = "";
					if (ContextBase.gVSTAControlled)
					{
						if (formated.Length > 0)
						{
							val4test = "";
							if (MatchParams.FirePreFormatEvent(formated, ref val4test))
							{
								formated = val4test; //Returns v2 as value4Checks
							}
						}
					}
					//if vsta event handler not added
					if (val4test.Length == 0 && MatchParams.PreFormatFunc != null && formated.Length > 0)
						formated = MatchParams.ExecPreFormatFunc(formated);

					if (formated.Length > 0)
					{
						Spaltenwerte[FilterPos] = formated;
						// A table hit, including a negative one, is accepted only after the
						// candidate check. Under VSTA control, a handled CandidateCheck event
						// decides. Otherwise the CandidateCheckFunc delegate decides if it is set,
						// and failing both the hit is accepted. Guete and RowId keep the table's
						// values even when the candidate is rejected.
						if (TableColumn(MatchParams, Spaltennamen, Spaltenwerte, Modes, formated, out Guete, out RowId, out tmpMessage, bDebugOutput))
						{
							bCandidateCheckHandled = false;
							if (ContextBase.gVSTAControlled)
							{
								FireRetVal = false;
								if (MatchParams.FireCandidateCheckEvent(formated, ref FireRetVal))
								{
									bRetVal = FireRetVal;
									bCandidateCheckHandled = true;
									if (!bRetVal)
										tmpMessage = "** Candidate '" + formated + "' matched RegExp and DB, but was rejected by CandidateCheckEvent";
								}
							}
							if (!bCandidateCheckHandled && MatchParams.CandidateCheckFunc != null)
							{
								bRetVal = MatchParams.ExecCandidateCheckFunc(formated);
								if (!bRetVal)
									tmpMessage = "** Candidate '" + formated + "' matched RegExp and DB, but was rejected by CandidateCheckFunc()";
							}
							else if (!bCandidateCheckHandled)
								bRetVal = true;
						}
						else if ((!string.IsNullOrEmpty(MatchParams.PreFormatExp)) && (formated.Length > 0))
							tmpMessage = "** Candidate '" + formated + "' matched RegExp, but is not in DB";
					}
				}
				else
				{
					// Without a table, the candidate is scored against RegExp. A distance of 0 is
					// a full match with score 1, and RowId stays -1.
					GueteDist = RegBase.GetMatchDistByRE(MatchParams.RegExp, MatchParams.bNoCase, value);
					if (GueteDist == 0)
					{
						bRetVal = true;
						Guete = 1;
						tmpMessage = "Found match: '" + value + "', guete=" + Guete + ", rowId=" + RowId;
						if (ContextBase.gVSTAControlled)
						{
							FireRetVal = false;
							if (MatchParams.FireCandidateCheckEvent(value, ref FireRetVal))
							{
								bCandidateCheckHandled = true;
								bRetVal = FireRetVal;
							}
							// bRetVal is still true here unless the event was handled and returned
							// false, so the score drops to 0 only on an explicit rejection.
							if (!bRetVal)
							{
								Guete = 0;
								tmpMessage = "** Candidate '" + value + "' matched RegExp, but was rejected by CandidateCheckEvent";
							}
						}
						if (!bCandidateCheckHandled && MatchParams.CandidateCheckFunc != null)
						{
							bRetVal = MatchParams.ExecCandidateCheckFunc(value);
							if (!bRetVal)
							{
								Guete = 0;
								tmpMessage = "** Candidate '" + value + "' matched RegExp, but was rejected by CandidateCheckFunc()";
							}
						}
					}
					else
					{
						// For a non-zero distance the score falls as the distance grows: distance
						// 2 gives 1/3. bRetVal stays false, and only distances strictly between 0
						// and 3 are reported as near candidates.
						Guete = 1 / (1 + GueteDist);
						if ((GueteDist > 0) && (GueteDist < 3))
						{
							tmpMessage = "** No match, but near candidate: Val='" + value + "', Dist=" + GueteDist + ", ErrPos=, NoCase=" +
										   MatchParams.bNoCase.ToString() + ", RegExp=" + MatchParams.RegExp;
						}
					}
				}

				// The trimmed pass runs only when TrimChars is set, Trim.Value reports success,
				// and the trimmed text is not empty. value now holds the trimmed text, while
				// orgValue keeps the original for messages.
				bTryTrim = true;
				if (MatchParams.TrimChars.Length == 0)
				{
					bTryTrim = false;
				}
				else
				{
					if (!Trim.Value(MatchParams, ref value))
						bTryTrim = false;
					if (value.Length == 0)
						bTryTrim = false;
				}

				if (bTryTrim)
				{
					Guete2 = 0;
					RowId2 = -1;
					// Same formatting and lookup as the first pass. It reuses the column, mode and
					// value arrays and FilterPos built there; this branch can only run after they
					// were built. TableColumn writes tmpMessage, so the first pass's message is
					// replaced even when the trimmed lookup finds nothing.
					if (MatchParams.Table.Length > 0)
					{
						string formated;
						RegBase.ProcessValueByFormatExp(MatchParams.PreFormatExp, MatchParams.bNoCase, value, out formated);
						string val4test = "";
						if (ContextBase.gVSTAControlled)
						{
							if (formated.Length > 0)
							{
								if (MatchParams.FirePreFormatEvent(formated, ref val4test))
								{
									formated = val4test; //Returns v2 as value4Checks
								}
							}
							else
								val4test = "";
						}
						else
							val4test = "";
						//if vsta event handler not added
						if (val4test.Length == 0 && MatchParams.PreFormatFunc != null && formated.Length > 0)
							formated = MatchParams.ExecPreFormatFunc(formated);

						if (formated.Length > 0)
						{
							Spaltenwerte[FilterPos] = formated;
							bool bIsHandled = false;
							if (TableColumn(MatchParams, Spaltennamen, Spaltenwerte, Modes, formated, out Guete2, out RowId2, out tmpMessage, bDebugOutput))
							{
								if (ContextBase.gVSTAControlled)
								{
									FireRetVal = false;
									if (MatchParams.FireCandidateCheckEvent(formated, ref FireRetVal))
									{
										bRetVal = FireRetVal;
										bIsHandled = true;
									}
									if (bIsHandled)
										if (!bRetVal)
										{
											tmpMessage = "** Candidate '" + formated + "' matched RegExp and DB, but was rejected by CandidateCheckEvent";
										}
								}
								if(!bIsHandled)
									if (MatchParams.CandidateCheckFunc != null)
									{
										bRetVal = MatchParams.ExecCandidateCheckFunc(formated);
										if (!bRetVal)
											tmpMessage = "** Candidate '" + formated + "' matched RegExp and DB, but was rejected by CandidateCheckFunc()";
									}
									else
										bRetVal = true;
							}
							else if ((!string.IsNullOrEmpty(MatchParams.PreFormatExp)) && (formated.Length > 0))
							{
								tmpMessage = "** Trimmed candidate ('" + orgValue + "'): '" + formated + "' matched regExp, but is not in DB";
							}
						}
					}
					else
					{
						GueteDist = RegBase.GetMatchDistByRE(MatchParams.RegExp, MatchParams.bNoCase, value);
						if (GueteDist == 0)
						{
							Guete2 = 1;
							bRetVal = true;
							bCandidateCheckHandled = false;
							if (ContextBase.gVSTAControlled)
							{
								FireRetVal = false;
								if (MatchParams.FireCandidateCheckEvent(value, ref FireRetVal))
								{
									bCandidateCheckHandled = true;
									bRetVal = FireRetVal;
								}
								if (!bRetVal)
								{
									Guete = 0;
									Guete2 = 0;
									tmpMessage = "** Candidate '" + value + "' matched RegExp, but was rejected by CandidateCheckEvent";
								}
							}
							if (!bCandidateCheckHandled && MatchParams.CandidateCheckFunc != null)
							{
								bRetVal = MatchParams.ExecCandidateCheckFunc(value);
								if (!bRetVal)
								{
									Guete = 0;
									Guete2 = 0;
									tmpMessage = "** Candidate '" + value + "' matched RegExp, but was rejected by CandidateCheckFunc()";
								}
							}
						}
						else
						{
							Guete2 = 1 / (1 + GueteDist);
							if ((GueteDist > 0) && (GueteDist < 3))
							{
								tmpMessage = "** No match, but near candidate: Val='" + value + "', Dist=" + GueteDist + ", NoCase=" +
											   MatchParams.bNoCase.ToString() + ", RegExp=" + MatchParams.RegExp;
							}
						}
					}

					// The trimmed result replaces the first only when its score is larger in
					// magnitude, so -0.9 beats 0.8, and ties keep the untrimmed result. bRetVal is
					// not reconciled here; it holds whatever either pass assigned last.
					if (Math.Abs(Guete2) > Math.Abs(Guete))
					{
						Guete = Guete2;
						RowId = RowId2;
						if (tmpMessage.Length > 0)
						{
							tmpMessage = "Trimmed ('" + orgValue + "'): '" + tmpMessage;
						}
					}
				}

				if (tmpMessage.Length > 0)
				{
					modDebug.log_p_debug2(bDebugOutput, "AxMatchValue", tmpMessage);
				}

				return bRetVal;
			}
			catch (Exception ex)
			{
				string stackTrace = ex.StackTrace;
                throw;
			}
		}
	}

}
