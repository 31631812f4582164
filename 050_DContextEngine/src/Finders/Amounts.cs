/*
 * Finds numbers in recognized free text and collects them as RecoAmount items. Each constructor
 * builds an XML configuration for a NumberSearch and runs it over the whole text. The
 * configuration comes from the shared static settings, the currency list and the requested
 * NumberKind. AddPage then filters the returned captures by page, top bound, parseability and
 * match quality. After that, line numbers are adjusted and the items are sorted by position. The
 * static settings are shared by every instance, so changing them affects all later searches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using System.Drawing;
using System.ComponentModel;
using System.Xml.Linq;
using Zendelor.DRecoResult.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.CAT.Extended;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Description of RecoAmounts.
    /// </summary>
    /// 
    internal class Amounts : RecoItems
    {
        /// <summary>
        /// Each non-empty entry becomes a "BoundBoth" element in Init's configuration, and
        /// InitCurrencies writes each entry as a "Currency" child of a graph.
        /// </summary>
        private List<string> CurrencyList = null;
        private bool AllNumbers = true;        
        /// <summary>
        /// These static fields are read by Init every time a search is configured. The IsSet flags
        /// are switched to true only through the MinDecimal and MaxDecimal property setters, not by
        /// assigning the fields directly.
        /// </summary>
        internal static int _MinDecimal = 0;
        internal static int _MaxDecimal = 6;
        internal static bool _MinDecimalIsSet = false;
        internal static bool _MaxDecimalIsSet = false;
        internal static string _DecimalSeparator = null;
        internal static int _MaxGapSize = 0;
        internal static bool _MergeValues = false;

        /// <summary>
        /// AddPage uses this value to choose the quality threshold: strong needs about 2/3 and
        /// relaxed needs 0.5.
        /// </summary>
        enum AmountMatchQuality
        {
            strong = 0,
            relaxed = 1
        }

        /// <summary>
        /// Init uses this value to pick the decimal range: PercentRates allows 0 to 3, RealAmounts
        /// uses MinDecimal to MaxDecimal and adds a "/T" bound, and Other allows 0 to 6.
        /// </summary>
        internal enum NumberKind
        {
            RealAmounts,
            PercentRates,
            Other
        }

        private Pages _RecoResult = null;

        /// <summary>
        /// Appends one "Currency" child per list entry to the given graph; a null or empty list
        /// leaves the graph unchanged.
        /// </summary>
        private void InitCurrencies(DGraph AmountCfg)
        {
            if (this.CurrencyList == null) return;
            if (this.CurrencyList.Count == 0) return;

            foreach (string Currency in this.CurrencyList)
            {
                DNode N = AmountCfg.CreateChild("Currency", false);
                N.SetValueString(Currency);
            }
        }

        /// <summary>
        /// Reads the "ClassifierPrefix" attribute of the "Numbers" context configuration, or
        /// returns null when that configuration is absent; Init passes it to SetRecoFromPrefix
        /// before matching.
        /// </summary>
        internal static string RecoPrefix
        {
            get
            {
                DNode RecoCfg = Externals.CIDContextConfig("Numbers");
                if (RecoCfg != null)
                    return RecoCfg.get_Attribute("ClassifierPrefix");
                return null;
            }
        }

        internal static int MinDecimal
        {
            get { return _MinDecimal; }
            set
            {
                _MinDecimalIsSet = true;
                _MinDecimal = value;
            }
        }

        internal static int MaxDecimal
        {
            get { return _MaxDecimal; }
            set
            {
                _MaxDecimalIsSet = true;
                _MaxDecimal = value;
            }
        }

        internal static string DecimalSeparator
        {
            get { return _DecimalSeparator; }
            set { _DecimalSeparator = value; }
        }


        internal static int MaxGapSize
        {
            get { return _MaxGapSize; }
            set { _MaxGapSize = value; }
        }

        internal static bool MergeValues
        {
            get { return _MergeValues; }
            set { _MergeValues = value; }
        }

        /// <summary>
        /// Returns the captures for all pages at once. For example, RealAmounts with SearchRelaxed
        /// true gives decimals MinDecimal to MaxDecimal, AllowLeadingZero true, MinimalQuality 50,
        /// value range ±10^12 and a "/T" bound.
        /// </summary>
        private CaptureCollection Init(CFreeText Ft, NumberKind CurrentNumberKind, bool NoZeros, bool SearchRelaxed)
        {
            XElement Root = new XElement("Root");
            XElement MinimalDecimals = new XElement("MinimalDecimals");
            XElement MaximalDecimals = new XElement("MaximalDecimals");
            XElement AllowBadSingleOne = new XElement("AllowBadSingleOne");
            XElement AllowLeadingZero = new XElement("AllowLeadingZero");
            XElement MinimalQuality = new XElement("MinimalQuality");
            XElement MinimalValue = new XElement("MinimalValue");
            XElement MaximalValue = new XElement("MaximalValue");
            XElement SkipZeros = new XElement("SkipZeros");
            Root.Add(MinimalDecimals);
            Root.Add(MaximalDecimals);
            Root.Add(AllowBadSingleOne);
            Root.Add(AllowLeadingZero);
            Root.Add(MinimalQuality);
            Root.Add(MinimalValue);
            Root.Add(MaximalValue);
            Root.Add(SkipZeros);

            // Each of these three elements is emitted only when its setting is active: a non-empty
            // separator, merging switched on, or a gap size above zero.
            if (!String.IsNullOrEmpty(_DecimalSeparator))
            {
                XElement DecSepElem = new XElement("DecimalSeparator");
                Root.Add(DecSepElem);
                DecSepElem.Add(_DecimalSeparator);
            }

            if (_MergeValues)
            {
                XElement MergeValues = new XElement("MergeValues");
                Root.Add(MergeValues);
                MergeValues.Add(true.ToString());
            }

            if (_MaxGapSize > 0)
            {
                XElement MaxGapSizeElem = new XElement("MaxGapSize");
                Root.Add(MaxGapSizeElem);
                MaxGapSizeElem.Add(_MaxGapSize.ToString());
            }

            if (CurrencyList != null)
            {
                foreach (string Currency in this.CurrencyList)
                {
                    if (string.IsNullOrEmpty(Currency)) continue;
                    XElement CurrencyElem = new XElement("BoundBoth");
                    CurrencyElem.Add(Currency);
                    Root.Add(CurrencyElem);
                }
            }
            // The decimal elements are already attached to Root, so the values added to those same
            // objects here still appear in Root.ToString().
            switch (CurrentNumberKind)
            {
                case NumberKind.PercentRates:
                    MinimalDecimals.Add(0);
                    MaximalDecimals.Add(3);
                    break;
                case NumberKind.RealAmounts:
                    MinimalDecimals.Add(MinDecimal);
                    MaximalDecimals.Add(MaxDecimal);
                    XElement DecimalPt = new XElement("BoundBoth");
                    DecimalPt.Add("/T");
                    Root.Add(DecimalPt);
                    break;
                default:
                    MinimalDecimals.Add(0);
                    MaximalDecimals.Add(6);
                    break;
            }//end switch;
            AllowBadSingleOne.Add(false);
            // Relaxed search allows leading zeros and lowers the minimal quality from 70 to 50.
            AllowLeadingZero.Add(SearchRelaxed);
            if (SearchRelaxed)
                MinimalQuality.Add(50);
            else
                MinimalQuality.Add(70);
            MinimalValue.Add(-1000000000000);
            MaximalValue.Add(1000000000000);
            SkipZeros.Add(NoZeros);
            // The prefix must be set on Ft before matching, because the match runs over
            // Ft.FreeText.
            Ft.SetRecoFromPrefix(RecoPrefix);
            NumberSearch Search = new NumberSearch();
            Search.SetConfiguration(Root.ToString());
            return Search.Match(Ft.FreeText);
        }//end Init();

        /// <summary>
        /// A negative PageNum takes the page from each match, so captures from every page are
        /// accepted and each item is tagged with its own page. Otherwise only captures on PageNum
        /// whose box top is at least Top are kept.
        /// </summary>
        private void AddPage(int PageNum, CaptureCollection FoundAmounts, int Top,
                             AmountMatchQuality MatchQuality)
        {
            try
            {
                int PNum = PageNum;
                foreach (BRAROZO.X4D.CAT.Extended.Capture Match in FoundAmounts)
                {
                    if (Match == null) continue;
                    if (PNum < 0) PageNum = Match.PageIndex;
                    if (Match.PageIndex != PageNum) continue;
                    if (Match.BoundingBox.Top < Top) continue;
                    // Captures with an empty result or an empty value are skipped.
                    if (Match.Result.Length == 0) continue;
                    if (Match.Value.Length == 0) continue;

                    double Value;
                    // The parsed number is used only as a filter: "1234.50" passes, while text
                    // that does not parse under the invariant culture is dropped.
                    if (!double.TryParse(Match.Result, NumberStyles.Any, CultureInfo.InvariantCulture, out Value)) continue;

                    Rectangle R = Match.BoundingBox;

                    // Converts the text-wide character index into an offset within the line; for
                    // example, a line starting at 120 and a match at 135 give 15.
                    int LineChar = Match.CharIndex - Match.FreeText.Pages[Match.PageIndex].Lines[Match.LocalLineIndex].CharIndex;
                    int LineNr = Match.CommonLineIndex;

                    IRecoItem I = new RecoAmount(Match.Result, Match.Result, Match.Value, PageNum,
                                                 LineNr, LineChar, Match.StartsAtSegment, Match.EndsAtSegment, R, -1);

                    // The threshold is tested against the MatchQuality that RecoAmount computes
                    // for the new item.
                    switch (MatchQuality)
                    {
                        case AmountMatchQuality.relaxed:
                            if (I.MatchQuality < 0.5) continue;
                            break;
                        case AmountMatchQuality.strong:
                            if (I.MatchQuality < 0.666666666666) continue;
                            break;
                    }//end switch;
                    Add(I);
                }//next match
            }//end try
            catch (Exception E)
            {
                string ErrMsg = E.Message;
                throw;
            }//end catch;
        }//end AddPage();

        /// <summary>
        /// Searches every page with the strong threshold, even when SearchRelaxed is true, because
        /// SearchRelaxed only changes the search configuration. Currencies must not be null here.
        /// Each page pass reuses the same captures, so every capture is added only under its own
        /// page.
        /// </summary>
        public Amounts(CFreeText CFt, HashSet<string> Currencies, NumberKind CurrentNumberKind, bool SearchRelaxed)
            : base(CFt)
        {
            _RecoResult = ConvertTo.Pages(CFt.FreeText);
            this.AllNumbers = SearchRelaxed;
            this.CurrencyList = Currencies.ToList();
            Clear();
            CaptureCollection FoundAmounts = Init(CFt, CurrentNumberKind, true, SearchRelaxed);
            for (int PageIdx = 0; PageIdx < CFt.Pages.Count; PageIdx++) AddPage(PageIdx, FoundAmounts, 0, AmountMatchQuality.strong);
            // Line numbers are adjusted and items sorted only after all pages have been added.
            AdjustLineNumbers(-1);
            Sort(RecoItemClass.ComparePosition);
        }//end Amounts(CFt);

        /// <summary>
        /// succh only in 1 page
        /// </summary>
        /// <param name="CFt"></param>
        /// <param name="PageNum"></param>
        /// <param name="Top"></param>
        /// <param name="Currencies"></param>
        /// <param name="CurrentNumberKind">for real amounts a hightlevel search is executed</param>
        public Amounts(CFreeText Ft, int PageNum, int Top, HashSet<string> Currencies, NumberKind CurrentNumberKind, bool SearchRelaxed) 
            : base(Ft)
        {
            // Searches a single page below Top with the relaxed threshold and zero skipping on;
            // null Currencies gives an empty currency list.
            try
            {
                this.CurrencyList = new List<string>();
                if (Currencies != null)
                    this.CurrencyList = Currencies.ToList();
                Clear();
                _RecoResult = ConvertTo.Pages(Ft.FreeText);

                CaptureCollection FoundAmounts = Init(Ft, CurrentNumberKind, true, SearchRelaxed);
                AddPage(PageNum, FoundAmounts, Top, AmountMatchQuality.relaxed);
                AdjustLineNumbers(-1);
                Sort(RecoItemClass.ComparePosition);
            }//end try
            catch (Exception E)
            {
                string ErrMsg = E.Message;
                throw;
            }//end catch;
        }//end Amounts(CFt, Top);

        /// <summary>
        /// Same as the single-page constructor, except that the caller chooses whether zeros are
        /// skipped.
        /// </summary>
        public Amounts(CFreeText Ft, int PageNum, 
                        int Top, HashSet<string> Currencies, NumberKind CurrentNumberKind, 
                        bool SkipZeros, bool SearchRelaxed) : base(Ft)
        {
            try
            {
                this.CurrencyList = new List<string>();
                if (Currencies != null)
                    this.CurrencyList = Currencies.ToList();
                Clear();
                _RecoResult = ConvertTo.Pages(Ft.FreeText);

                CaptureCollection FoundAmounts = Init(Ft, CurrentNumberKind, SkipZeros, SearchRelaxed);
                AddPage(PageNum, FoundAmounts, Top, AmountMatchQuality.relaxed);
                AdjustLineNumbers(-1);
                Sort(RecoItemClass.ComparePosition);
            }//end try
            catch (Exception E)
            {
                string ErrMsg = E.Message;
                throw;
            }//end catch;
        }//end Amounts(CFt, Top);

        /// <summary>
        /// Runs no search and leaves the item list as the base constructor creates it.
        /// </summary>
        public Amounts(CFreeText Ft) : base(Ft) 
        { 
        }
    }
}
