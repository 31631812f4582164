/*
 * Finds postal addresses on each page of a SuperDoc by fuzzy-matching zip code and city pairs
 * against a table loaded from a ZipDB directory. Each match is then extended with a country prefix
 * read from the page and with a street and a company line found above it. DoSearch walks the
 * document tree depth first and numbers the pages. DoSearchOnPage fills the shared PageFT and
 * PageNumber fields, runs the table search, filters pairs and deduplicates them through AddResult,
 * and only then calls CompleteAddress for this page's results. CompleteBlockAddress must run while
 * PageFT still holds that page, and it picks a formatter by the result's country value.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Zendelor.DCore.Interop;

using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Search;
using BRAROZO.X4D.CAT.Database;

using Rectangle = System.Drawing.Rectangle;
using Char = System.Char;
using CaptureCollection = BRAROZO.X4D.CAT.Search.CaptureCollection;
using Capture = BRAROZO.X4D.CAT.Search.Capture;

namespace DContextEngine.Finders
{
    using Line = BRAROZO.X4D.CAT.FreeText.Line;
    public class AddressFinder
    {
        /// <summary>
        /// Tests a candidate line as a field and may rewrite its value in place. Returning false
        /// makes the caller try the next collected line.
        /// </summary>
        private delegate bool FItemFormater(IRecoItem Candidate);
        /// <summary>
        /// Keyed by the COUNTRY value of a result. CompleteBlockAddress indexes these dictionaries
        /// directly, so a country value must be one of these keys.
        /// </summary>
        Dictionary<string, FItemFormater> StreetFormaters;
        Dictionary<string, FItemFormater> CompanyFormaters;

        /// <summary>
        /// Set for each page by DoSearchOnPage. CompleteBlockAddress and CompanyFormaterDE read
        /// Pages[0] of it.
        /// </summary>
        private FreeText PageFT = null;
        private int PageNumber = 0;

        public AddressFinder()
        {
            StreetFormaters = new Dictionary<string, FItemFormater>();
            StreetFormaters.Add("AT", StreetFormaterDE);
            StreetFormaters.Add("BE", StreetFormaterBE);
            StreetFormaters.Add("DE", StreetFormaterDE);
            StreetFormaters.Add("LU", StreetFormaterLU);
            StreetFormaters.Add("NL", StreetFormaterNL);

            CompanyFormaters = new Dictionary<string, FItemFormater>();
            CompanyFormaters.Add("AT", CompanyFormaterDE);
            CompanyFormaters.Add("BE", CompanyFormaterBE);
            CompanyFormaters.Add("DE", CompanyFormaterDE);
            CompanyFormaters.Add("LU", CompanyFormaterLU);
            CompanyFormaters.Add("NL", CompanyFormaterNL);
        }

        /// <summary>
        /// Returns one dictionary per distinct address. Each has the keys ZIPCODE, CITY and
        /// COUNTRY, plus STREETHNR and COMPANY when they are found. Pages are numbered from 0 in
        /// depth-first order.
        /// </summary>
        public List<Dictionary<string, IRecoItem>> DoSearch(SuperDoc SuperDoc)
        {
            List<Dictionary<string, IRecoItem>> Results = new List<Dictionary<string, IRecoItem>>();
            DoSearch(SuperDoc, 0, Results);
            return Results;
        }

        /// <summary>
        /// Level 0 is a single page; higher levels are walked depth first. InitialPage is advanced
        /// by the number of pages in each child, so nested children continue the numbering.
        /// </summary>
        private void DoSearch(SuperDoc SuperDoc, int InitialPage, List<Dictionary<string, IRecoItem>> Results)
        {
            if (SuperDoc.Level == 0)
            {
                DoSearchOnPage(SuperDoc, InitialPage, Results);
            }
            else
            {
                for (int i = 0; i < SuperDoc.Children.Count; ++i)
                {
                    SuperDoc SubDoc = SuperDoc.Children[i];
                    DoSearch(SubDoc, InitialPage, Results);
                    // For example, a child holding three leaf pages moves the next child's first
                    // page number from 0 to 3.
                    InitialPage += CountPages(SubDoc);
                }
            }
        }

        /// <summary>
        /// Counts the level-0 nodes under Doc. A higher-level node with no children counts as zero
        /// pages.
        /// </summary>
        private int CountPages(SuperDoc Doc)
        {
            if (Doc.Level == 0)
                return 1;

            int Count = 0;
            for (int i = 0; i < Doc.Children.Count; ++i)
                Count += CountPages(Doc.Children[i]);
            return Count;
        }

        private bool StreetFormaterBE(IRecoItem Candidate)
        {
            return false;
        }

        private bool StreetFormaterDE(IRecoItem Candidate)
        {
            // The value holds tab-separated segments, and the last one must parse as an integer.
            // So "HAUPTSTRASSE\t12" passes and "HAUPTSTRASSE\t12a" is rejected before anything is
            // changed.
            string[] ValueSegments = Candidate.Value.Split(new char[] { '\t' });
            string Hnr = ValueSegments[ValueSegments.Length - 1];
            int IntegerTest = 0;
            if (!int.TryParse(Hnr, out IntegerTest))
                return false;

            // Each segment is lower-cased, its first letter is upper-cased, and a space is put in
            // front, so "HAUPTSTRASSE\t12" becomes " Hauptstrasse 12".
            string FormatedString = "";
            for (int i = 0; i < ValueSegments.Length; ++i)
            {
                string NewValue = ValueSegments[i].ToLower();
                if (NewValue.Length > 0)
                    NewValue = NewValue[0].ToString().ToUpper() + NewValue.Substring(1);
                FormatedString += " " + NewValue;
            }
            // Removes the leading space added in the first iteration. Split always returns at
            // least one segment, so the string is never empty here.
            FormatedString = FormatedString.Substring(1);

            (Candidate as RecoItemClass).Value = FormatedString;

            return true;
        }

        private bool StreetFormaterLU(IRecoItem Candidate)
        {
            return false;
        }

        private bool StreetFormaterNL(IRecoItem Candidate)
        {
            return false;
        }

        private bool CompanyFormaterBE(IRecoItem Candidate)
        {
            return false;
        }

        /// <summary>
        /// Accepts every candidate, so the first line tried after the street becomes the company.
        /// Case is kept except that each segment's first letter is upper-cased, and "MUSTER\tGMBH"
        /// becomes "MUSTER GmbH".
        /// </summary>
        private bool CompanyFormaterDE(IRecoItem Candidate)
        {
            Line line = PageFT.Pages[0].Lines[Candidate.Line];
            string[] ValueSegments = Candidate.Value.Split(new char[] { '\t' });
            string Hnr = ValueSegments[ValueSegments.Length - 1];

            string FormatedString = "";
            for (int i = 0; i < ValueSegments.Length; ++i)
            {
                string NewValue = ValueSegments[i];
                if (NewValue.Length > 0)
                    NewValue = NewValue[0].ToString().ToUpper() + NewValue.Substring(1);
                FormatedString += " " + NewValue;
            }
            FormatedString = FormatedString.Substring(1);

            FormatedString = FormatedString.Replace("GMBH", "GmbH");

            (Candidate as RecoItemClass).Value = FormatedString;

            return true;
        }

        private bool CompanyFormaterLU(IRecoItem Candidate)
        {
            return false;
        }

        private bool CompanyFormaterNL(IRecoItem Candidate)
        {
            return false;
        }

        /// <summary>
        /// Adds a non-key lookup column that ignores spaces in the input and has no start or stop
        /// boundary. The two deviation limits set how fuzzy a match may be: Zip is given 0 and 0,
        /// City 3 in total and 25 percent.
        /// </summary>
        private void AddColumnConfig(Configuration SearchConfig, string ColumnName, int DeviationTotal, int DeviationRelative)
        {
            CharSet SpaceCS = new CharSet();
            SpaceCS.SimpleString = " ";

            ColumnConfig ColumnConf = SearchConfig.SimpleLookup.Add(ColumnName);
            ColumnConf.Options.IgnoreInputCharacters = SpaceCS;
            ColumnConf.Options.Replacements.ReplacementClasses.Add("1Il");
            ColumnConf.IsKeyColumn = false;
            ColumnConf.Options.MaxGapSize = 1000;
            ColumnConf.Options.MaxDeviation.Total = DeviationTotal;
            ColumnConf.Options.MaxDeviation.Percent = DeviationRelative;

            ColumnConf.Options.Boundaries.Start = Boundary.None;
            ColumnConf.Options.Boundaries.Stop = Boundary.None;
        }

        /// <summary>
        /// Skips ResultSet when an existing result has the same zip and city values and its zip
        /// starts at the same line and index. Every entry must hold ZIPCODE and CITY.
        /// </summary>
        private void AddResult(List<Dictionary<string, IRecoItem>> Results, Dictionary<string, IRecoItem> ResultSet)
        {
            foreach (Dictionary<string, IRecoItem> Result in Results)
            {
                if (ResultSet["ZIPCODE"].Value != Result["ZIPCODE"].Value)
                    continue;

                if (ResultSet["CITY"].Value != Result["CITY"].Value)
                    continue;

                if (ResultSet["ZIPCODE"].Line != Result["ZIPCODE"].Line)
                    continue;

                if (ResultSet["ZIPCODE"].Index != Result["ZIPCODE"].Index)
                    continue;

                return;     // a perfect(!) match, since all values were the same
            }

            Results.Add(ResultSet);
        }

        /// <summary>
        /// Walks up from the country line and collects, nearest first, lines whose main segment
        /// starts near the country's left edge. It then assigns a street and a company from them in
        /// that order. A company is only assigned after a street is accepted: otherwise SubIndex is
        /// left at 3, or the list is already exhausted and the second loop returns at once.
        /// </summary>
        private void CompleteBlockAddress(Dictionary<string, IRecoItem> ResultSet)
        {
            IRecoItem Country = ResultSet["COUNTRY"];
            int Line = Country.Line;

            BRAROZO.X4D.CAT.FreeText.Page page = PageFT.Pages[0];

            List<IRecoItem> LinesToBeAssigned = new List<IRecoItem>();

            for (int i = Line - 1; i >= 0; --i)
            {
                Line line = page.Lines[i];

                if (Country.Line - line.LocalLineIndex > 5)
                    break;

                SegmentCollection Segments = line.Segments;

                // Chooses the last segment that starts no more than 3 units right of the country's
                // left edge. A lone non-alphanumeric segment there, such as a bullet, is passed
                // over in favour of the next segment.
                int MainSegment = 0;
                for (int SegIdx = 0; SegIdx < Segments.Count; ++SegIdx)
                {
                    if (Segments[SegIdx].BoundingBox.Left - Country.Left > 3)
                    {
                        Segment seg = Segments[MainSegment];

                        if (seg.Length > 1)
                            break;

                        if (Char.IsLetterOrDigit(seg.Value[0]))
                            break;
                    }

                    MainSegment = SegIdx;
                }

                // A line whose main segment is farther from the country's left edge than the
                // country box is tall is skipped, and the walk goes on upward.
                if (Math.Abs(Country.Left - Segments[MainSegment].BoundingBox.Left) > Country.BoundingBox.Height)
                    continue;

                string Value = Segments[MainSegment].Value;
                int StartBoxRight = Segments[MainSegment].BoundingBox.Right;

                // Joins the following segments with tabs while each gap from the previous right
                // edge is at most twice the line height. Words of one address line stay together,
                // and a distant column to the right is left out.
                int EndIdx = MainSegment;
                for (int SegIdx = MainSegment + 1; SegIdx < Segments.Count; ++SegIdx)
                {
                    if (Segments[SegIdx].BoundingBox.Left - StartBoxRight > Segments.BoundingBox.Height * 2)
                        break;

                    Value = Value + "\t" + Segments[SegIdx].Value;
                    StartBoxRight = Segments[SegIdx].BoundingBox.Right;
                    EndIdx = SegIdx;
                }

                Rectangle BoundingBox = Segments[MainSegment].BoundingBox;
                for (int SegIdx = (MainSegment + 1); SegIdx <= EndIdx; ++SegIdx)
                    BoundingBox = Rectangle.Union(BoundingBox, Segments[SegIdx].BoundingBox);

                // Skips lines whose joined box has no height.
                if (BoundingBox.Height == 0)
                    continue;

                // Stored relative to the line start, like the zip and city items.
                int CharIdx = Segments[MainSegment].CharIndex - line.CharIndex;

                IRecoItem OneLine = new RecoItemClass(Value, Value, Value, PageNumber, line.LocalLineIndex, CharIdx, true, true, BoundingBox, -1, -1);

                LinesToBeAssigned.Add(OneLine);
            }

            int Index = 0;

            if (LinesToBeAssigned.Count <= Index)
                return;

            int SubIndex = -1;

            while (SubIndex < 3)
            {
                ++SubIndex;

                if (Index + SubIndex >= LinesToBeAssigned.Count)
                    break;

                IRecoItem Candidate = LinesToBeAssigned[Index + SubIndex];

                // A rejected candidate keeps its value, because the formatters change nothing
                // before returning false.
                if (!StreetFormaters[Country.Value](Candidate))
                    continue;

                ResultSet.Add("STREETHNR", Candidate);
                // The company search starts on the line right after the accepted street.
                Index += SubIndex + 1;
                SubIndex = -1;
                break;
            }

            while (SubIndex < 3)
            {
                ++SubIndex;

                if (Index + SubIndex >= LinesToBeAssigned.Count)
                    return;

                IRecoItem Candidate = LinesToBeAssigned[Index + SubIndex];

                if (!CompanyFormaters[Country.Value](Candidate))
                    continue;

                ResultSet.Add("COMPANY", Candidate);
                Index += SubIndex + 1;
                SubIndex = -1;
                break;
            }
        }

        private void CompleteAddress(Dictionary<string, IRecoItem> ResultSet)
        {
            CompleteBlockAddress(ResultSet);
        }

        private void DoSearchOnPage(SuperDoc SuperDoc, int PageNum, List<Dictionary<string, IRecoItem>> Results)
        {
            if (SuperDoc.Level > 0)
                return;

            // Replaces the shared page text. Everything below, and CompleteAddress, reads this
            // field.
            PageFT = Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix);
            PageNumber = PageNum;
            // Marks where this page's results begin, so that only those are completed at the end.
            int FirstNewResult = Results.Count;

            // Reads the environment variable named by the enum member's text and appends the ZipDB
            // subfolder. The table set is loaded from that folder again for every page.
            string CommonProgramFiles = Environment.SpecialFolder.CommonProgramFiles.ToString();
            CommonProgramFiles = Environment.GetEnvironmentVariable(CommonProgramFiles);
            string[] paths = {CommonProgramFiles, @"Zendelor\DContext\CAT\ZipDB"};
            string ZipDB = System.IO.Path.Combine(paths);

            DataSet set = new DataSet();
            set.LoadFromDirectory(ZipDB);

            Configuration SearchConfig = new Configuration();
            SearchConfig.SearchArea = new Region();
            SearchConfig.SearchArea.AddExcludingRectangle(new Rectangle(0, 0, PageFT.Pages[0].Width, PageFT.Pages[0].Height));
            SearchConfig.SearchArea.Capturing = CapturingMode.LineStart;
            SearchConfig.DocSearchMode = ScanMode.AllDocumentAreas;
            SearchConfig.SimpleLookup = new TableSearch("ZipCodes");

            AddColumnConfig(SearchConfig, "Zip", 0, 0);
            AddColumnConfig(SearchConfig, "City", 3, 25);

            SearchConfig.SimpleLookup.VerticalLines = 1;

            SearchConfig.SearchArea = new Region(new Rectangle(0, 0, PageFT.Pages[0].Width, PageFT.Pages[0].Height));

            SimpleSearchResult SimpleResult = Engine.DoSimpleSearches(SearchConfig, PageFT, set);

            // Each stack is read as the zip at position 0 and the city at position 1, in the order
            // their columns were added.
            foreach (CaptureStack Captures in SimpleResult.CaptureStacks)
            {
                CaptureCollection Capture = Captures.Captures;

                Capture Zip = Capture[0];
                Capture City = Capture[1];

                // Keeps only pairs on one line where the zip comes before the city.
                if (Zip.LineIndex != City.LineIndex)
                    continue;

                if (Zip.CharIndex > City.CharIndex)
                    continue;

                // Rejects a zip followed directly by a digit, so that "123456" is not read as the
                // zip "12345".
                int EndCharIndex = Zip.CharIndex + Zip.Length;
                FuzzyChar FuzzyChar = PageFT.GetFuzzyChar(EndCharIndex);
                if (FuzzyChar != null)
                    if (("0123456789").Contains(FuzzyChar.Value))
                        continue;

                Dictionary<string, IRecoItem> ResultSet = new Dictionary<string, IRecoItem>();

                string NormText = set.Tables["ZipCodes"].Columns["Zip"][Zip.Index].ToString();
                string City_NormText = set.Tables["ZipCodes"].Columns["City"][City.Index].ToString();

                // Both positions are made relative to their line start. CharDistance counts the
                // characters between the end of the zip and the start of the city. For example, a
                // zip at 10 with length 5 and a city at 16 give 1, and anything above 4 rejects
                // the pair.
                int ZipLineCharPosition = Zip.CharIndex - PageFT.Pages[Zip.PageIndex].Lines[Zip.LocalLineIndex].CharIndex;
                int CityLineCharPosition = City.CharIndex - PageFT.Pages[City.PageIndex].Lines[City.LocalLineIndex].CharIndex;
                int CharDistance = CityLineCharPosition - ZipLineCharPosition - Zip.Length;
                if (CharDistance > 4)
                    continue;

                IRecoItem OutputZip = new RecoItemClass(NormText, NormText, Zip.Value, PageNum, Zip.LocalLineIndex, ZipLineCharPosition,
                                                        Zip.StartsAtSegment, Zip.EndsAtSegment, Zip.BoundingBox, Zip.Index, -1);
                IRecoItem OutputCity = new RecoItemClass(City_NormText, City_NormText, City.Value, PageNum, City.LocalLineIndex, CityLineCharPosition,
                                                         City.StartsAtSegment, City.EndsAtSegment, City.BoundingBox, City.Index, -1);

                ResultSet.Add("ZIPCODE", OutputZip);
                ResultSet.Add("CITY", OutputCity);

                // The country texts come from the table row given by OutputZip.Row.
                string CountryText = (string)set.Tables["ZipCodes"].Rows[OutputZip.Row]["Country"];

                Rectangle BoundingBox = Rectangle.Union(Zip.BoundingBox, City.BoundingBox);

                string PostalCountryText = (string)set.Tables["ZipCodes"].Rows[OutputZip.Row]["PostCountry"];

                // Steps back from the character before the zip over at most one tab, then over an
                // optional "-", then over at most one more tab. So "D-12345" and "D\t-\t12345"
                // both end on the "D".
                int CountryCharIndex = Zip.CharIndex - 1;
                int CountryLineCharPosition = ZipLineCharPosition;

                while (CountryCharIndex >= 0)
                {
                    FuzzyChar ItemFT = PageFT.GetFuzzyChar(CountryCharIndex);
                    if (PageFT.GetFuzzyChar(CountryCharIndex).Value != "\t")
                        break;

                    --CountryCharIndex;
                    break;
                }

                if (PageFT.GetFuzzyChar(CountryCharIndex).Value == "-")
                {
                    --CountryCharIndex;
                    while (CountryCharIndex >= 0)
                    {
                        if (PageFT.GetFuzzyChar(CountryCharIndex).Value != "\t")
                            break;

                        --CountryCharIndex;
                        break;
                    }
                }

                if (CountryCharIndex >= 0)
                {
                    FuzzyChar Fuzzy = PageFT.GetFuzzyChar(CountryCharIndex);
                    String Value = Fuzzy.Value;

                    // Grows the prefix leftward while the previous character is on the zip's line,
                    // is not a tab, and lies less than 5 units left of the current one. Setting
                    // CountryCharIndex to 0 ends the loop.
                    while (CountryCharIndex > 0)
                    {
                        FuzzyChar PreFuzzy = PageFT.GetFuzzyChar(CountryCharIndex - 1);
                        if ((PreFuzzy.LineIndex == Zip.LineIndex) && (PreFuzzy.Value != "\t") && (Fuzzy.BoundingBox.Left - PreFuzzy.BoundingBox.Right) < 5)
                        {
                            Value = PreFuzzy.Value + Value;
                            --CountryCharIndex;
                            Fuzzy = PageFT.GetFuzzyChar(CountryCharIndex);
                            continue;
                        }

                        CountryCharIndex = 0;
                    }

                    // The prefix counts only when it equals the row's postal country or country
                    // text. The box is then joined with its leftmost character, and the stored
                    // position becomes the character distance from that character to the zip.
                    if ((Value == PostalCountryText) || (Value == CountryText))
                    {
                        BoundingBox = Rectangle.Union(BoundingBox, Fuzzy.BoundingBox);

                        CountryLineCharPosition = Zip.CharIndex - Fuzzy.CharIndex;
                    }
                }

                // The COUNTRY item always carries the table's country text, whether or not a
                // prefix was found on the page.
                IRecoItem OutputCountry = new RecoItemClass(CountryText, CountryText, CountryText, PageNum, Zip.LineIndex, CountryLineCharPosition,
                                                        Zip.StartsAtSegment, City.EndsAtSegment, BoundingBox, Zip.Index, -1);
                ResultSet.Add("COUNTRY", OutputCountry);

                AddResult(Results, ResultSet);
            }
            ((BRAROZO.X4D.CAT.Internal.Hndl)set).Dispose();

            // Adressen vervollständigen
            foreach (Dictionary<string, IRecoItem> ResultSet in Results.Skip(FirstNewResult))
            {
                // Done after all matches of this page, since street and company come from lines
                // relative to each match.
                CompleteAddress(ResultSet);
            }
        }
    }
}
