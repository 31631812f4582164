/*
 * Runs CAT end to end. FreeText is built from recognition results, strings or per-page buffers.
 * The tests then drive fuzzy regex matching, table lookups, building a database dump, and the
 * extended date, number and barcode searches. They also cover the Search.Configuration engine with
 * cascaded steps, regions, selection modes and configuration strings. Tests that need tables build
 * master data with MasterData.Make and delete its share folder in finally. DataSetLoad lets a
 * DataSet be loaded inside a using header.
 */
using System;
using System.IO;
using System.Linq;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.RegularExpressions;
using Xunit;
using FT = BRAROZO.X4D.CAT.FreeText;

// Mono's loader can fail to load xunit.assert when several test threads load it at once, so these tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BRAROZO.X4D.CAT.Tests
{
	public class CatTests
	{
		[Fact]
		public void FreeTextIsBuiltFromRecognitionAndSurvivesItsDftBuffer()
		{
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Invoice 4711", "Meier AG Berlin"));
				// Writing to a buffer and reading it into a second FreeText shows the reco name,
				// page count, page width and line texts all survive.
				byte[] dft = ft.WriteToBuffer();
				using (var back = new FT.FreeText())
				{
					back.ReadFromBuffer(dft);
					Assert.Equal("OCR1", back.CurrentRecoName);
					Assert.Equal(1, back.PageCount);
					FT.Page page = back.Pages[0];
					Assert.Equal(2480, page.Width);
					Assert.Equal(new[] { "Invoice 4711", "Meier AG Berlin" }, page.Lines.Select(l => l.Value).ToArray());
					// Offset 9, the length of "Invoice 4", is the "7" of "4711", because offsets
					// count from the first character of the text.
					FT.FuzzyChar c = back.GetFuzzyChar("Invoice 4".Length);
					Assert.Equal("7", c.Value);
					// The expected box is the one Inputs.Recognised gives this character.
					Assert.Equal(new System.Drawing.Rectangle(190, 100, 10, 20), c.BoundingBox);
				}
			}
		}

		[Fact]
		public void FuzzyRegexFindsMisrecognisedWordsWithTheirErrorsAndGroups()
		{
			using (var ft = new FT.FreeText())
			using (var rx = new Regex())
			{
				// The text starts with a lowercase "l" where the pattern wants "I", so the exact
				// match below finds nothing.
				ft.ReadFromAbstract(Inputs.Recognised("lnvoice No 4711 dated 12.03.2024"));
				var exact = rx.Matches(ft, @"Invoice\s+No\s+(?<no>\d+)");
				Assert.Empty(exact);

				var opt = new RegularExpressions.Options();
				opt.MaxDeviation._iGlb = 100;   // one error
				// With one error allowed, the match has Deviation 1.0. Value keeps the text as
				// read, Correction gives the pattern-conforming form, and the named group still
				// captures the number.
				var m = rx.Matches(ft, @"Invoice\s+No\s+(?<no>\d+)", opt);
				Assert.Single(m);
				Assert.Equal(1.0, m[0].Deviation);
				Assert.Equal("lnvoice No 4711", m[0].Value);
				Assert.Equal("Invoice No 4711", m[0].Correction);
				Assert.Equal("4711", m[0].Groups["no"].Value);
				// GroupNames lists only the named group, not the implicit whole-match group.
				Assert.Equal(new[] { "no" }, rx.GroupNames);
			}
		}

		[Fact]
		public void LookupFindsTheVendorRowWhoseNameIsInTheText()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet())
				using (var ft = new FT.FreeText())
				{
					ds.LoadFromDirectory(db);
					ft.ReadFromAbstract(Inputs.Recognised("From: Meler AG", "Hamburg"));
					var lookup = new Lookup(ds["Vendors"], ft);
					// The text reads "Meler", one character off the stored name, so the NAME
					// column needs both case-insensitivity and one allowed error.
					LookupColumn col = lookup.AddMatchColumn("NAME", ColumnOptions.IgnoreCase);
					col.Options.MaxDeviation._iGlb = 100;
					lookup.AddMatchColumn("CITY");
					// Single asserts that exactly one vendor row matches, and its ID is "2".
					RowMatch hit = lookup.Matches().Single();
					Assert.Equal("2", hit.Row["ID"].ToString());
					// The lookup is disposed explicitly, before the using blocks dispose its
					// table's DataSet and its FreeText.
					lookup.Dispose();
				}
			}
			finally { Directory.Delete(share, true); }
		}
	
		[Fact]
		public void ManagerBuildsADumpFromCsvFilesThatADataSetReads()
		{
			// A unique temp folder holds the CSV source in src and the built dump in x4d_db, and
			// the whole tree is deleted in finally.
			string dir = Path.Combine(Path.GetTempPath(), "cat057_" + Path.GetRandomFileName()), src = Path.Combine(dir, "src"), db = Path.Combine(dir, "x4d_db");
			Directory.CreateDirectory(src);
			// The CSV uses semicolons, a header row KEY;VALUE, and two data rows.
			File.WriteAllText(Path.Combine(src, "Units.csv"), "KEY;VALUE\nkg;Kilogramm\nSt;Stück\n");
			try
			{
				Manager.Build(db, src);
				// A first Build gives version 1, and each Update raises it, so 2 follows below.
				Assert.Equal(1, Manager.Version(db));
				using (var ds = new DataSet())
				{
					ds.LoadFromDirectory(db);
					Table t = ds["Units"];
					Assert.Equal(2, t.Rows.Count);
					// Row index 1 is the second data row, and its umlaut is expected intact.
					Assert.Equal("Stück", t["VALUE"][1].ToString());
				}
				Manager.Update(db, src);
				Assert.Equal(2, Manager.Version(db));
			}
			finally { Directory.Delete(dir, true); }
		}

		[Fact]
		public void MasterDataFacadeLooksUpRowsThroughTheDCatDatabase()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			var dcat = new Zendelor.DCat2.Database();
			try
			{
				// Init takes the folder above the database, and 0 means success.
				Assert.Equal(0, dcat.Init(Path.GetDirectoryName(db)));
				using (var md = new Iface.MasterData(dcat))
				{
					Assert.Equal(new[] { "Vendors" }, md.Tables);
					// Select reads column CITY of row 1.
					Assert.Equal("Hamburg", md.Select("Vendors", "CITY", 1));
					var name = new Iface.ColumnConfig("NAME", "Schmitt KG") { MatchMode = Iface.MatchMode.Safe };
					// The same value matches row 2 with MatchMode.Safe and nothing with the
					// default mode, so the mode decides the result.
					Assert.Equal(new[] { 2 }, md.Lookup("Vendors", name));
					Assert.Empty(md.Lookup("Vendors", new Iface.ColumnConfig("NAME", "Schmitt KG")));
				}
			}
			finally { dcat.ReleaseInstance(); Directory.Delete(share, true); }
		}

		[Fact]
		public void DateAndNumberSearchesReadValuesFromTheText()
		{
			using (var ft = new FT.FreeText())
			{
				// One date is written with a month name and one numerically, and results come back
				// as yyyy-MM-dd.
				ft.InitWithString("Rechnung vom 3. März 2024, fällig 17.04.2024\nBetrag 1.234,50 EUR");
				var dates = new Extended.DateSearch().Match(ft);
				Assert.Equal(new[] { "2024-03-03", "2024-04-17" }, dates.Select(c => c.Result).ToArray());
				Assert.Equal("3. März 2024", dates[0].Value);
				// With a comma as decimal separator, "1.234,50" is read as 1234.50; the dot is
				// dropped as a thousands mark.
				var amounts = new Extended.NumberSearch { DecimalSeparator = ',', MinimalDecimals = 2 }.Match(ft);
				Assert.Equal("1234.50", amounts.Single().Result);
			}
		}
	
		[Fact]
		public void ConfiguredSearchFindsTheFieldAndKeepsItsConfigurationAsXml()
		{
			var cfg = new Search.Configuration();
			var step = new Search.RexpSearch(@"Rechnungs?nummer\s*:?\s*(?<no>\d+)") { Options = new RegularExpressions.Options() };
			step.Options.MaxDeviation._iGlb = 100;
			cfg.SimpleSearchList.Add(step);
			var back = new Search.Configuration();
			// The search runs on a copy rebuilt from the configuration string, so the fuzzy
			// pattern and its options must survive GetConfiguration and SetConfiguration.
			back.SetConfiguration(cfg.GetConfiguration());
			using (var ft = new FT.FreeText())
			{
				// "Rechnungsnumer" lacks one "m", the one error the step allows; the capture lies
				// on line index 1, the second line.
				ft.ReadFromAbstract(Inputs.Recognised("Meier AG", "Rechnungsnumer: 4711"));
				// The dataset is null because a regex step needs no table.
				Search.SimpleSearchResult res = Search.Engine.DoSimpleSearches(back, ft, null);
				Search.Capture c = res.CaptureStacks.Single().Captures.Single();
				Assert.Equal("4711", c.Value);
				Assert.Equal(1, c.LineIndex);
				Assert.Equal(1.0, c.Deviation);
			}
		}
	
		[Fact]
		public void DeviationCountsEditsAndSyntaxErrorsAreReported()
		{
			using (var rx = new Regex())
			{
				Assert.Equal(0, rx.Deviation("Rechnung", "Rechnung"));
				// The two swapped letters count as two edits, not one transposition.
				Assert.Equal(2, rx.Deviation("Rechnnug", "Rechnung"));
				// Deviation also measures text against a pattern: "lnvoice 42" is one edit from
				// matching "Invoice \d+".
				Assert.Equal(1, rx.Deviation("lnvoice 42", @"Invoice \d+"));
			}
			// CheckSyntax returns null for a valid pattern and a non-null value for one with an
			// unclosed group.
			Assert.Null(Regex.CheckSyntax(@"(?<no>\d+)-[A-Z]{2}"));
			Assert.NotNull(Regex.CheckSyntax("(abc"));
		}

		[Fact]
		public void WithinLineKeepsMatchesFromRunningIntoTheNextLine()
		{
			using (var ft = new FT.FreeText())
			using (var rx = new Regex())
			{
				ft.InitWithString("Total\n100,00");
				// By default \s+ spans the newline, so the match joins both lines; WithinLine
				// forbids that.
				Assert.Single(rx.Matches(ft, @"Total\s+\d+,\d\d"));
				Assert.Empty(rx.Matches(ft, @"Total\s+\d+,\d\d", RegularExpressions.RegexOptions.WithinLine));
			}
		}

		[Fact]
		public void LookupLeavesOutRowsOfAnExcludingColumn()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet())
				using (var ft = new FT.FreeText())
				using (var lookup = new Lookup(ds.LoadAndGet(db)["Vendors"], ft))
				{
					// Rows 0 and 2 match the city in the text.
					ft.InitWithString("Lieferanten in Berlin, nicht Schmidt KG");
					lookup.AddMatchColumn("CITY");
					Assert.Equal(new[] { 0, 2 }, lookup.MatchingRowIndices());
				}
				// A fresh DataSet, FreeText and Lookup keep the first block's column out of this
				// one.
				using (var ds = new DataSet())
				using (var ft = new FT.FreeText())
				using (var lookup = new Lookup(ds.LoadAndGet(db)["Vendors"], ft))
				{
					ft.InitWithString("Lieferanten in Berlin, nicht Schmidt KG");
					lookup.AddMatchColumn("CITY");
					// Marking NAME as excluding drops row 2, whose name column matches the text,
					// which leaves only row 0.
					lookup.AddMatchColumn("NAME").Excluding = true;
					Assert.Equal(new[] { 0 }, lookup.MatchingRowIndices());
				}
			}
			finally { Directory.Delete(share, true); }
		}

		[Fact]
		public void ColumnAndTableStrategiesFindMasterDataInTheText()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet())
				using (var ft = new FT.FreeText())
				{
					ds.LoadFromDirectory(db);
					ft.ReadFromAbstract(Inputs.Recognised("Lieferant Meier AG", "Hamburg"));
					var col = new Search.Configuration();
					col.SimpleSearchList.Add(new Search.ColumnSearch("Vendors", "NAME"));
					Search.Capture c = Search.Engine.DoSimpleSearches(col, ft, ds).CaptureStacks.Single().Captures.Single();
					Assert.Equal("Meier AG", c.Result);
					// Index is the matching row's position in the table, here 1.
					Assert.Equal(1, c.Index);   // the row

					var tab = new Search.Configuration { SimpleLookup = new Search.TableSearch("Vendors") };
					tab.SimpleLookup.Add("NAME"); tab.SimpleLookup.Add("CITY");
					// A table search yields one stack for the matched row, with captures in the
					// order the columns were added.
					Search.CaptureStack row = Search.Engine.DoSimpleSearches(tab, ft, ds).CaptureStacks.Single();
					Assert.Equal(1, row.RowIndex);
					Assert.Equal(new[] { "Meier AG", "Hamburg" }, row.Captures.Select(x => x.Value).ToArray());
				}
			}
			finally { Directory.Delete(share, true); }
		}

		[Fact]
		public void SearchAreaLimitsTheConfiguredSearchToItsPartOfThePage()
		{
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Kunde 1001", "Rechnung 4711"));
				Func<System.Drawing.Rectangle, bool, string> Found = (r, bPercent) =>
				{
					// Each call builds a fresh configuration with one including rectangle;
					// bPercent sets the region's Percent flag, so the same numbers are read as
					// percent or as pixels.
					var cfg = new Search.Configuration { SearchArea = new FT.Region { Percent = bPercent } };
					cfg.SearchArea.AddIncludingRectangle(r);
					cfg.SimpleSearchList.Add(new Search.RexpSearch(@"\d{4}"));
					// Captures of all stacks are joined with commas.
					return string.Join(",", Search.Engine.DoSimpleSearches(cfg, ft, null).CaptureStacks.SelectMany(x => x.Captures).Select(c => c.Value));
				};
				Assert.Equal("1001,4711", Found(new System.Drawing.Rectangle(0, 0, 100, 100), true));   // the whole page
				Assert.Equal("4711", Found(new System.Drawing.Rectangle(0, 125, 2480, 3000), false));    // below the first line (100..120 px)
			}
		}
	}

	public class CatSearchTests
	{
		[Fact]
		public void CascadedSearchFindsTheValueEastOfItsAnchorOnThePagesLastLine()
		{
			using (var ft = new FT.FreeText())
			{
				// Three amounts appear, but only "99,50" lies east of "Total" on the same line;
				// "12,00" lies west of it and "80,00" is on another line.
				ft.ReadFromAbstract(Inputs.Recognised("Netto 80,00", "12,00 Total 99,50"));
				var cfg = new Search.Configuration();
				cfg.SimpleSearchList.Add(new Search.RexpSearch("Total"));
				cfg.SimpleSearchList.Add(new Search.RexpSearch(@"\d+,\d\d") { SearchDirection = Search.SearchDirection.East });
				// The second step searches from the first step's capture, so both captures form
				// one stack.
				Search.CaptureStack chain = Search.Engine.DoSimpleSearches(cfg, ft, null).CaptureStacks.Single();
				Assert.Equal(new[] { "Total", "99,50" }, chain.Captures.Select(c => c.Result).ToArray());
			}
		}

		[Fact]
		public void DateSearchOfTheFirstPageLeavesOutTheOtherPagesDates()
		{
			using (var ft = new FT.FreeText())
			{
				var doc = Inputs.Recognised("Datum 01.02.2024");
				// The second recognition's page is appended, which makes a two-page document.
				doc.Add(Inputs.Recognised("Lieferung 05.03.2024")[0]);
				ft.ReadFromAbstract(doc);
				var cfg = new Search.Configuration();   // first page only
				cfg.SimpleSearchList.Add(new Search.DateSearch());
				var res = Search.Engine.DoSimpleSearches(cfg, ft, null);
				Assert.Equal(new[] { "2024-02-01" }, res.CaptureStacks.SelectMany(x => x.Captures).Select(c => c.Result).ToArray());
				// Extended.DateSearch scans both pages. MDY reads 01.02.2024 as January 2 and
				// 05.03.2024 as May 3, and YearShift -1 moves both into 2023.
				var mdy = new Extended.DateSearch { DateOrdering = Extended.DateOrdering.MDY, YearShift = -1 }.Match(ft);
				Assert.Equal(new[] { "2023-01-02", "2023-05-03" }, mdy.Select(c => c.Result).ToArray());
			}
		}

		[Fact]
		public void ColumnCompletesTheBeginningOfAKey()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet())
				{
					ds.LoadFromDirectory(db);
					// Only the name starting with "Me" completes, and each result is cast to
					// Database.Match for its text.
					Assert.Equal(new[] { "Meier AG" }, ds["Vendors"]["NAME"].Completions("Me").Cast<Database.Match>().Select(m => m.ToString()).ToArray());
				}
			}
			finally { Directory.Delete(share, true); }
		}

		[Fact]
		public void BarcodeSearchKeepsOnlyCodesOfItsType()
		{
			var doc = Inputs.Recognised("Lieferschein");
			doc[0].BarcodeResults = new System.Collections.Generic.List<FreeTextBuilder.BarcodeResult> { new FreeTextBuilder.BarcodeResult { EngineId = "BC1", Barcodes = new[] {
				new FreeTextBuilder.Barcode { TypeName = "EAN13", Value = "4006381333931", BoundingBox = new System.Drawing.Rectangle(100, 300, 200, 80) },
				new FreeTextBuilder.Barcode { TypeName = "QRCode", Value = "https://example.org/x", BoundingBox = new System.Drawing.Rectangle(400, 300, 80, 80) } } } };
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(doc);
				// "ean13" matches the type "EAN13", so the type filter ignores case, and the QR
				// code is left out.
				var found = new Extended.BarcodeSearch { TypeRegex = "ean13" }.Match(ft, null);
				Assert.Equal(new[] { "4006381333931" }, found.Select(b => b.Value).ToArray());
			}
		}

		[Fact]
		public void BarcodeSearchOfTheFirstPageKeepsOnlyItsCodesInTheSearchArea()
		{
			var doc = Inputs.Recognised("Lieferschein");
			doc.Add(Inputs.Recognised("Seite 2")[0]);
			// Each page gets one code whose last digit is its page index p.
			for (int p = 0; p < 2; p++)
				doc[p].BarcodeResults = new System.Collections.Generic.List<FreeTextBuilder.BarcodeResult> { new FreeTextBuilder.BarcodeResult { EngineId = "BC1", Barcodes = new[] {
					new FreeTextBuilder.Barcode { TypeName = "EAN13", Value = "400638133393" + p, BoundingBox = new System.Drawing.Rectangle(100, 300, 200, 80) } } } };
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(doc);
				var cfg = new Search.Configuration { SimpleBarcodeSearch = new Search.BarcodeSearch() };   // first page only
				Assert.Equal(new[] { "4006381333930" }, Search.Engine.DoBarcodeSearch(cfg, ft, null).Select(b => b.Value).ToArray());
				cfg.SearchArea = new FT.Region();
				// This area ends at 200 px, above the codes at 300 px, so nothing is found.
				cfg.SearchArea.AddIncludingRectangle(new System.Drawing.Rectangle(0, 0, 2480, 200));   // above the codes
				Assert.Empty(Search.Engine.DoBarcodeSearch(cfg, ft, null));
			}
		}

		[Fact]
		public void BarcodeSearchOfTheLastPageOfALazilyLoadedTextFindsItsCode()
		{
			var blobs = new byte[2][];
			for (int p = 0; p < 2; p++)
			{
				var page = Inputs.Recognised("Seite " + (p + 1));
				page[0].BarcodeResults = new System.Collections.Generic.List<FreeTextBuilder.BarcodeResult> { new FreeTextBuilder.BarcodeResult { EngineId = "BC1", Barcodes = new[] {
					new FreeTextBuilder.Barcode { TypeName = "EAN13", Value = "400638133393" + p, BoundingBox = new System.Drawing.Rectangle(100, 300, 200, 80) } } } };
				using (var one = new FT.FreeText()) { one.ReadFromAbstract(page); blobs[p] = one.WriteToBuffer(); }
			}
			using (var ft = new FT.FreeText())
			{
				ft.InitWithDelegate(p => blobs[p], 2);   // as 033's SuperFreeText: page 2 gets a text of its own
				var cfg = new Search.Configuration { SimpleBarcodeSearch = new Search.BarcodeSearch(), DocSearchMode = Search.ScanMode.LastPageOnly };
				// The code of page index 1 is found, and its PageIndex says so.
				Assert.Equal(new[] { "4006381333931@1" }, Search.Engine.DoBarcodeSearch(cfg, ft, null).Select(b => b.Value + "@" + b.PageIndex).ToArray());
			}
		}

		[Fact]
		public void PageCompletionOfInputWithACapitalMatchesCase()
		{
			using (var ft = new FT.FreeText())
			using (var page = new Iface.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("hammer Hamburg"));
				// The page text is read from the buffer into the interface's FreeText, whose pages
				// offer completions.
				page.ReadFromBuffer(ft.WriteToBuffer());
				Func<string, string> Completed = s => string.Join(",", page.Pages[0].Completions(s, 0, false).Sippets.Select(x => x.Value));
				// Input starting with a capital matches case, so only "Hamburg" follows "Ham";
				// all-lowercase input matches both words.
				Assert.Equal("Hamburg", Completed("Ham"));
				Assert.Equal("hammer,Hamburg", Completed("ham"));
			}
		}

		[Fact]
		public void DateSearchWithOnlyAMinimumTimeSpanKeepsLaterDates()
		{
			using (var ft = new FT.FreeText())
			{
				ft.InitWithString("Rechnung vom 01.03.2024, Lieferung 01.12.2023");
				// Relative to the reference date, the December 2023 date falls outside the minimum
				// span and is dropped; the March 2024 date is kept.
				var dates = new Extended.DateSearch { ReferenceDate = "2024-01-01", TimeSpanMinimum = -10 }.Match(ft);
				Assert.Equal(new[] { "2024-03-01" }, dates.Select(c => c.Result).ToArray());
			}
		}

		[Fact]
		public void MostRecentDateIsMarkedBestUnderACultureOfAnotherCalendar()
		{
			var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
			// Under this culture the best date must still be the most recent one in the text.
			System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ar-SA");   // Um Al Qura calendar
			try
			{
				using (var ft = new FT.FreeText())
				{
					ft.InitWithString("Rechnung vom 01.03.2024, Lieferung 01.12.2023");
					var cfg = new Search.Configuration();
					cfg.SimpleSearchList.Add(new Search.DateSearch { BestSelection = Search.DateSearch.SelectionMode.MostRecent });
					var best = Search.Engine.DoSimpleSearches(cfg, ft, null).CaptureStacks.SelectMany(x => x.Captures).Where(c => c.Best);
					Assert.Equal(new[] { "2024-03-01" }, best.Select(c => c.Result).ToArray());
				}
			}
			finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
		}

		[Fact]
		public void DateSearchConfigurationBufferKeepsItsMonthNames()
		{
			var date = new Extended.DateSearch();
			date.MonthNames[1].Add("Febr");
			var back = new Extended.DateSearch();
			// The extra month name must survive a configuration buffer round trip through
			// Internal.Hidden.
			Internal.Hidden.SetConfiguration(back, Internal.Hidden.GetConfiguration(date));
			Assert.Equal(new[] { "Febr" }, back.MonthNames[1].ToArray());
		}

		[Fact]
		public void StepRegionAndSearchAreaBothKeepTheirExcludedParts()
		{
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Kunde 1001", "Rechnung 4711", "Auftrag 5555"));
				var cfg = new Search.Configuration { SearchArea = new FT.Region() };
				// The search area leaves out the second line and the step's own region leaves out
				// the first, so only the third line's number remains.
				cfg.SearchArea.AddExcludingRectangle(new System.Drawing.Rectangle(0, 125, 2480, 30));   // the second line
				var step = new Search.RexpSearch(@"\d{4}") { Options = new RegularExpressions.Options() };
				step.Options.Region.AddExcludingRectangle(new System.Drawing.Rectangle(0, 95, 2480, 30));   // the first line
				cfg.SimpleSearchList.Add(step);
				Assert.Equal("5555", string.Join(",", Search.Engine.DoSimpleSearches(cfg, ft, null).CaptureStacks.SelectMany(x => x.Captures).Select(c => c.Value)));
			}
		}

		[Fact]
		public void RecognitionIsWrittenToAFileNamedWithoutAFolder()
		{
			// The name has no folder, so the file lands in the current directory, and finally
			// deletes it there.
			string f = "cat057_" + Path.GetRandomFileName() + ".dft";
			try
			{
				Inputs.Recognised("Invoice 4711").WriteToFile(f);
				using (var ft = new FT.FreeText())
				{
					ft.ReadFromFile(f);
					Assert.Equal(1, ft.PageCount);
				}
			}
			finally { File.Delete(f); }
		}

		[Fact]
		public void PageTextIsReadBeforeAnyOtherCallLoadsThePage()
		{
			using (var ft = new FT.FreeText())
			using (var doc = new Iface.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Invoice 4711", "Meier AG"));
				doc.ReadFromBuffer(ft.WriteToBuffer());
				// Value is the first call after ReadFromBuffer, so the page text must be available
				// before anything else has loaded the page.
				Assert.Contains("Meier AG", doc.Pages[0].Value);
			}
		}

		[Fact]
		public void UniqueCompletionsKeepNoMoreThanTheMaximum()
		{
			using (var ft = new FT.FreeText())
			using (var doc = new Iface.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("hammer Hamburg"));
				doc.ReadFromBuffer(ft.WriteToBuffer());
				// With arguments 1 and true, a single snippet is kept although two words start
				// with "ham".
				Assert.Single(doc.Pages[0].Completions("ham", 1, true).Sippets);
			}
		}

		[Fact]
		public void NearestSegmentIsFoundOnTheLineThePointIsOn()
		{
			using (var ft = new FT.FreeText())
			using (var doc = new Iface.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Invoice 4711", "Meier AG"));
				doc.ReadFromBuffer(ft.WriteToBuffer());
				Assert.Equal("Meier", doc.Pages[0].NearestSegment(new System.Drawing.Point(120, 140)).Value);   // second line, 130..150 px
			}
		}

		[Fact]
		public void ConfiguredSearchReportsTheErrorsOfItsFind()
		{
			var cfg = new Search.Configuration();
			var step = new Search.RexpSearch(@"Rechnungs?nummer") { Options = new RegularExpressions.Options() };
			step.Options.MaxDeviation._iGlb = 100;
			cfg.SimpleSearchList.Add(step);
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Rechnungsnumer: 4711"));
				// One error against the step's pattern gives the stack a Doubt of 100.
				Assert.Equal(100, Search.Engine.DoSimpleSearches(cfg, ft, null).CaptureStacks.Single().Doubt);
			}
		}

		[Fact]
		public void ColumnSearchTakesTheLoadedSelection()
		{
			var col = new Search.ColumnSearch("Vendors", "NAME") { BestSelection = Search.ColumnSearch.SelectionMode.GeometricalFirst };
			// SetConfiguration replaces BestSelection with the loaded value, Undefined from a
			// fresh ColumnSearch, and does not keep GeometricalFirst.
			col.SetConfiguration(new Search.ColumnSearch("Vendors", "NAME").GetConfiguration());
			Assert.Equal(Search.ColumnSearch.SelectionMode.Undefined, col.BestSelection);
		}

		[Fact]
		public void CascadedDateSearchLeavesTheSearchAreaAsConfigured()
		{
			using (var ft = new FT.FreeText())
			{
				ft.ReadFromAbstract(Inputs.Recognised("Datum 01.02.2024"));
				var cfg = new Search.Configuration { SearchArea = new FT.Region() };
				cfg.SearchArea.AddIncludingRectangle(new System.Drawing.Rectangle(0, 0, 2480, 1000));
				cfg.SimpleSearchList.Add(new Search.RexpSearch("Datum"));
				cfg.SimpleSearchList.Add(new Search.DateSearch { SearchDirection = Search.SearchDirection.East });
				// The configuration string is taken before the search; the equal string after it
				// shows the cascade left SearchArea unchanged.
				string sCfg = cfg.GetConfiguration();
				Search.CaptureStack chain = Search.Engine.DoSimpleSearches(cfg, ft, null).CaptureStacks.Single();
				Assert.Equal(new[] { "Datum", "2024-02-01" }, chain.Captures.Select(c => c.Result).ToArray());
				Assert.Equal(sCfg, cfg.GetConfiguration());
			}
		}

		[Fact]
		public void DateSeparatorsWithTheQuestionMarkSurviveTheirString()
		{
			var date = new Search.DateSearch { SeparatorList = new System.Collections.Generic.List<string> { "?", "." } };
			// The separator list goes through the Separators string and back, and "?" must survive
			// that.
			var back = new Search.DateSearch { Separators = date.Separators };
			Assert.Equal(new[] { "?", "." }, back.SeparatorList.ToArray());
		}

		[Fact]
		public void TableSearchLeavesTheSearchAreaAsConfigured()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet())
				using (var ft = new FT.FreeText())
				{
					ds.LoadFromDirectory(db);
					ft.ReadFromAbstract(Inputs.Recognised("Lieferant Meier AG", "Hamburg"));
					var tab = new Search.Configuration { SimpleLookup = new Search.TableSearch("Vendors"), SearchArea = new FT.Region() };
					tab.SearchArea.AddIncludingRectangle(new System.Drawing.Rectangle(0, 0, 2480, 1000));
					tab.SearchArea.AddExcludingRectangle(new System.Drawing.Rectangle(0, 500, 100, 100));
					// With its region set to null, the column uses the configuration's search
					// area.
					tab.SimpleLookup.Add("NAME").Options.Region = null;   // the column takes the search area
					string sCfg = tab.GetConfiguration();
					// The search runs twice, and both runs must find the same value, so the first
					// run leaves nothing behind that changes the second.
					for (int i = 0; i < 2; i++)
						Assert.Equal("Meier AG", Search.Engine.DoSimpleSearches(tab, ft, ds).CaptureStacks.Single().Captures.Single().Value);
					// The unchanged configuration string shows the runs left the search area as
					// configured.
					Assert.Equal(sCfg, tab.GetConfiguration());
				}
			}
			finally { Directory.Delete(share, true); }
		}
	}

	internal static class DataSetLoad
	{
		/// <summary>
		/// Returns the DataSet it loaded, so loading and indexing fit inside a using header.
		/// </summary>
		internal static DataSet LoadAndGet(this DataSet ds, string dir) { ds.LoadFromDirectory(dir); return ds; }
	}
}
