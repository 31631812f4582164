/*
 * Finds an invoice's footer amounts by arithmetic alone: the total, the net and VAT amount per
 * configured rate, and a split of the net total into further fields. ProcessDocument drives the
 * flow. Init reads configuration and the position table's extent, and GetValues scales recognised
 * amounts to integers, splitting them into Values (outside the table) and DocLines (inside it).
 * Each round then rebuilds the lookups, BuildHyps derives triples, candidate totals and
 * hypotheses, and the CompHyp family ranks them. Triples and hypotheses store positions in Values,
 * so FillValue appends synthetic amounts instead of editing existing ones.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Linq;
using DContextEngine;
using Zendelor.DCat.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Microsoft.VisualBasic.Devices;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Exposed to COM with no class interface of its own, so COM clients reach it only through the
    /// _Footer interface. The fields gCfgInp, gRidInp, gFreeText and ResultRID used below are not
    /// declared in this class.
    /// </summary>
    [Guid("E5275ED9-8EBE-4bf4-8BF3-C286541C9A28")]    
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(_Footer))]
    public class Footer : Common, _Footer
    {

        #region New Admin Interface
        private static int _SearchMode = 0;
        /// <summary>
        /// Static, so it applies to every instance. It bounds both the CPU-time limit that
        /// BuildHyps checks through ViolatedRuntimeConstraint and the wall-clock deadline in
        /// ProcessDocument, where a TIMEOUT configuration node can replace it for the latter.
        /// </summary>
        public static int TimeOutSeconds = 45;

        #endregion


        /// <summary>
        /// Returns the interpreter held statically by CatDB4Context; ProcessPage hands it to the
        /// inherited ProcessRid.
        /// </summary>
        public Interp Interp()
        {
            return CatDB4Context.Interp;
        }

        #region implementation of InRid


        /// <summary>
        /// No expressions are compiled for the footer search; it works on recognised amounts, so
        /// only the initialised flag is set.
        /// </summary>
        protected override void InitRegEx()
        {
            this.IsInitialized = true;
        }

        /// <summary>
        /// Each run starts from an empty RIDClass as its result object.
        /// </summary>
        protected override RID PrepareResult()
        {
            return new RIDClass();
        }

        /// <summary>
        /// Nothing is loaded here; all inputs come from the RID, the configuration graph and the
        /// free text passed to ProcessDocument.
        /// </summary>
        protected override void PrepareDatabase(DGraph Cfg)
        {
        }

        /// <summary>
        /// Late-bound entry for COM callers; the casts throw InvalidCastException when the
        /// arguments are not an RID and a DGraph.
        /// </summary>
        public RID ProcessPage(object rid, object cfg)
        {
            return ProcessPage((RID)rid, (DGraph)cfg);
        }

        /// <summary>
        /// Delegates to the inherited ProcessRid with the interpreter from Interp().
        /// </summary>
        public RID ProcessPage(RID rid, DGraph cfg)
        {
            var Interp = this.Interp();
            return ProcessRid(Interp, rid, cfg);
        }


        #endregion


        #region Settings

        /// <summary>
        /// Selects how the position table bounds the search; Init tests for the value 1.
        /// </summary>
        public static int SearchMode
        {
            get
            {
                return Footer._SearchMode;
            }
            set
            {
                // Values outside -1..1 are rejected before the static field is touched, so a
                // failed assignment leaves the previous mode in effect.
                if(value < -1) throw new ArgumentOutOfRangeException("FooterSearchMode", "Valid arguments are -1 (disabled), 0 (search outside table) and 1 (search below table)!");
                if(value > +1) throw new ArgumentOutOfRangeException("FooterSearchMode", "Valid arguments are -1 (disabled), 0 (search outside table) and 1 (search below table)!");
                Footer._SearchMode = value;
            }
        }

        /// <summary>
        /// Name of the position table, read from the POSTABLENAME configuration node in Init.
        /// </summary>
        private string gPositionDataTableName = null;
        /// <summary>
        /// Position table of the input RID. Init, TableSum, MaxVat, TableRows and ProcessDocument
        /// all read it, and Init dereferences it without a null check, so a table name must be
        /// configured and found.
        /// </summary>
        private ITable TableOfPositionData = null;
        /// <summary>
        /// Page of the lowest CtxAboveRegions field, or -1 for no upper limit. GetValues skips
        /// amounts on earlier pages and, on this page, those whose top lies above AboveY.
        /// </summary>
        private int AbovePage = -1;
        /// <summary>
        /// Largest bottom coordinate among the CtxAboveRegions fields accepted by Init; -1 when
        /// none was accepted.
        /// </summary>
        private int AboveY = -1;
        #endregion



        /// <summary>
        /// Chooses between the TimeOutSeconds limits and one-day limits in BuildHyps and
        /// ProcessDocument.
        /// </summary>
        private bool UseTimeOut = true;
        /// <summary>
        /// Page and line of the table's last row. An amount lies below the table when it comes
        /// after this point, as CheckPositionToTable and GetValues test it.
        /// </summary>
        private int TableEndPage = 0;
        private int TableEndLine = 0;
        /// <summary>
        /// Page and line of the table's first row. They start at int.MaxValue so that Math.Min in
        /// Init can lower them, and a row whose line can't be found keeps int.MaxValue.
        /// </summary>
        private int TableStartPage = int.MaxValue;
        private int TableStartLine = int.MaxValue;
        /// <summary>
        /// First page that may hold the footer. Init raises it to one page before the end page when
        /// the span is wider, and it serves as the table end page when the table has no rows.
        /// </summary>
        private int DocStartPage = 0;
        /// <summary>
        /// Power of ten by which every amount is divided after GetValues. Amounts enter with six
        /// decimal places (12.35 becomes 12350000); with CommaFactor 10000 they are stored as 1235,
        /// and 1000000 / CommaFactor converts them back to currency units.
        /// </summary>
        private long CommaFactor = 1;
        /// <summary>
        /// Amounts inside the table region, keyed by page * 1000 + line so that sorted order runs
        /// down the document. ProcessDocument moves lines from the end of this map into Values when
        /// it searches again.
        /// </summary>
        private SortedDictionary<int, List<IntItem>> DocLines = new SortedDictionary<int, List<IntItem>>();
        /// <summary>
        /// Subset sums of document amounts, each mapped to the position lists that make it up;
        /// built by BuildInvValues through ExtraSum and null until the first build.
        /// </summary>
        private Dictionary<long, List<List<int>>> DocValSums = null;
        /// <summary>
        /// Hypotheses kept by BuildHyps after pruning; after SortHyps, index 0 is the one
        /// WriteResult writes as the result.
        /// </summary>
        private List<HypClass> Hyps = new List<HypClass>();

        /// <summary>
        /// Amount candidates recognised in the free text or taken from a searched field; GetValues
        /// filters them.
        /// </summary>
        private Amounts FoundAmounts;
        /// <summary>
        /// Configured VAT rates in percent, sorted descending by Init; a 0 entry enables the
        /// zero-tax paths of FiberSum.
        /// </summary>
        private List<double> VATs;
        /// <summary>
        /// Tolerance on the ToleranceFactor grid: a TOLERANCE of 0.05 gives ToleranceFactor 100 and
        /// Tolerance 5.
        /// </summary>
        private long Tolerance;
        private long ToleranceFactor;
        /// <summary>
        /// Lower bound read from MINTOTALFOUND, clamped to at least 1 in Init.
        /// </summary>
        private long MinTotal;
        /// <summary>
        /// Read from PRECISION; ProcessDocument throws when its absolute value exceeds 2.
        /// </summary>
        private int Precision;
        /// <summary>
        /// Its user processor time bounds the hypothesis search through ViolatedRuntimeConstraint.
        /// </summary>
        private Process CurrentProcess;
        private ComputerInfo ComputerInfo;
        /// <summary>
        /// Lower bound on how many rounds ProcessDocument may run, moving table lines into Values,
        /// while the best hypothesis has no VAT amount; read from SUSPICIOUSROWS, default 3.
        /// </summary>
        private int SuspiciousRows;

        /// <summary>
        /// Initialize private and global parameters
        /// </summary>
        /// <remarks></remarks>
        private void Init()
        {
            // Resets per-document state because one instance may process several documents; Hyps
            // is cleared separately in ProcessDocument.
            TableEndPage = 0;
            TableEndLine = 0;
            TableStartPage = int.MaxValue;
            TableStartLine = int.MaxValue;
            DocStartPage = 0;
            CommaFactor = 1;
            DocLines.Clear();
            AbovePage = -1;
            AboveY = -1;
            // CurrentProcess supplies the CPU time checked during the hypothesis search.
            ComputerInfo = new ComputerInfo();
            CurrentProcess = Process.GetCurrentProcess();

            // POSTABLENAME names the position table. When the name is empty the table field keeps
            // whatever it held before, and the attribute read below needs it to be set.
            var gCfgInpCategory = ((IDGraph)gCfgInp).GetDescendant("POSTABLENAME");
            gPositionDataTableName = ((IDNode)gCfgInpCategory).GetValueString();

            // Only a non-empty name looks the table up among the input RID's regions.
            if(gPositionDataTableName.Length > 0)
                TableOfPositionData = (ITable)((IRID)gRidInp).Regions[gPositionDataTableName];
            // CtxAboveRegions lists field names separated by ';', and missing or non-field names
            // are skipped. A field on an earlier page than the current AbovePage is ignored;
            // otherwise AbovePage rises to its page and AboveY rises to its bottom if larger.
            // AboveY is one running maximum, so fields at page 0, bottom 300 and page 1, bottom
            // 100 give page 1 with Y 300.
            string AbovePosTableName = TableOfPositionData.get_Attribute("CtxAboveRegions");
            if(!String.IsNullOrEmpty(AbovePosTableName))
            {
                string[] limitfields = AbovePosTableName.Split(';');
                foreach(var limitfield in limitfields)
                {
                    if(!((IRID)gRidInp).Regions.ItemExists[limitfield]) continue;
                    IField limitField = ((IRID)gRidInp).Regions[limitfield] as IField;
                    if(limitField == null) continue;
                    IRect limitFieldBBox = limitField.BoundingBox;
                    if(AbovePage > limitField.SheetIndex) continue;
                    AbovePage = Math.Max(AbovePage, limitField.SheetIndex);
                    if(limitFieldBBox.Bottom < AboveY) continue;
                    AboveY = Math.Max(AboveY, limitFieldBBox.Bottom);
                    Logger.Log("Set " + limitfield + " as above limit coordinate of the footer search at page " + limitField.SheetIndex + ", Y=" + AboveY);
                }
            }


            // STARTPAGE and ENDPAGE narrow the pages; without ENDPAGE the last sheet is used.
            DocStartPage = 0;
            var xStartPage = ((IDGraph)gCfgInp).GetDescendant("STARTPAGE");
            if(xStartPage != null)
                if(((IDNode)xStartPage).Value != null)
                    DocStartPage = Convert.ToInt32(((IDNode)xStartPage).Value);

            int EndPage = ((IRID)gRidInp).Sheets.Count - 1;
            var xEndPage = ((IDGraph)gCfgInp).GetDescendant("ENDPAGE");
            if(xEndPage != null)
                if(((IDNode)xEndPage).Value != null)
                    EndPage = Convert.ToInt32(((IDNode)xEndPage).Value);

            // The search covers at most two pages: STARTPAGE 0 with end page 4 moves DocStartPage
            // to 3.
            if(EndPage - DocStartPage > 1)
                DocStartPage = EndPage - 1;

            // Default of three table lines that may be moved into the amounts.
            SuspiciousRows = 3; // default
            var scfg = ((IDGraph)gCfgInp).GetDescendant("SUSPICIOUSROWS");
            if(scfg != null)
                if(((IDNode)scfg).Value != null)
                    SuspiciousRows = Convert.ToInt32(((IDNode)scfg).Value);

            // Without rows the table end page defaults to DocStartPage and the start page to
            // EndPage, while the lines stay 0 and int.MaxValue.
            int RowIdx = TableOfPositionData.Rows.Count - 1;
            TableEndPage = DocStartPage;
            TableStartPage = EndPage;
            if(RowIdx >= 0)
                {
                // The end page is the sheet of the last row's first region whose box is not empty.
                IRow LastRow = TableOfPositionData.Rows[RowIdx];
                
                foreach(IRegion Region in LastRow.Regions)
                    if(!Region.BoundingBox.IsEmpty)
                        {
                        IField F = (IField)Region;
                        TableEndPage = F.SheetIndex;
                        break;

                    }
                // The end line is the largest line index among the last row's regions. The first
                // free-text segment under a region's box gives the index, or else the free text's
                // LineNumber lookup does, and an unresolved -1 can't raise the maximum.
                foreach(IRegion Region in LastRow.Regions)
                    {
                    IRect RegRect = Region.BoundingBox;
                    Rectangle RekRectangle = ConvertTo.Rectangle(RegRect);
                    int SheetIndex = ((IField)Region).SheetIndex;
                    // Regions are located in the free text through their boxes converted to
                    // rectangles.
                    var segments = gFreeText.FreeText.Pages[SheetIndex].GetSegments(RekRectangle);
                    int tmpLastLine = -1;
                    if (segments != null)
                        if (segments.Count > 0)
                            tmpLastLine = segments[0].CommonLineIndex;
                    if (tmpLastLine < 0)
                        tmpLastLine = gFreeText.LineNumber(((IField)Region).SheetIndex, ConvertTo.Rectangle(Region.BoundingBox));
                    TableEndLine = Math.Max(TableEndLine, tmpLastLine);
                }

                // The first row gives the start page and the smallest line index in the same way.
                IRow FirstRow = TableOfPositionData.Rows[0];
                foreach (IRegion Region in FirstRow.Regions)
                    if (!Region.BoundingBox.IsEmpty)
                    {
                        IField F = (IField)Region;
                        TableStartPage = F.SheetIndex;
                        break;
                    }
                foreach (IRegion Region in FirstRow.Regions)
                {
                    IRect RegRect = Region.BoundingBox;
                    Rectangle RekRectangle = ConvertTo.Rectangle(RegRect);
                    int SheetIndex = ((IField)Region).SheetIndex;
                    var segments = gFreeText.FreeText.Pages[SheetIndex].GetSegments(RekRectangle);
                    int tmpFirstLine = -1;
                    if(segments != null)
                        if (segments.Count > 0)
                            tmpFirstLine = segments[0].CommonLineIndex;
                    if (tmpFirstLine < 0)
                        tmpFirstLine = gFreeText.LineNumber(((IField)Region).SheetIndex, ConvertTo.Rectangle(Region.BoundingBox));
                    // An unresolved line becomes int.MaxValue so that it can't pull the start line
                    // down to -1.
                    if (tmpFirstLine < 0)
                        tmpFirstLine = int.MaxValue;
                    TableStartLine = Math.Min(TableStartLine, tmpFirstLine);
                }
            }
            // Search mode 1: nothing precedes the table start, so only amounts after the table end
            // count as outside the table.
            if(SearchMode == 1)
            {
                TableStartLine = 0;
                TableStartPage = 0;
            }
            // Every MWST node with a value adds a rate. Sorting and then reversing leaves the
            // rates in descending order, so 7, 19 and 0 become 19, 7, 0.
            VATs = new List<double>();
            var xTaxes = ((IDGraph)gCfgInp).GetDescendants("MWST");
            foreach(DNode x in xTaxes)
            {
                if(x == null)
                    continue;
                if(((IDNode)x).Value == null)
                    continue;
                double tax = 0;
                try {
                    tax = Convert.ToDouble(((IDNode)x).Value);
                } catch(Exception ex) {
                    string xTryStr = ex.Message;
                    tax = Convert.ToInt32(((IDNode)x).Value);
                }
                Logger.Log("Footer_Init: Tax for country '" + tax.ToString());
                VATs.Add(tax);
            }
            VATs.Sort();
            VATs.Reverse();
            // TOLERANCE defaults to 1.0 currency unit.
            double ToleranceVal = 1.0d;
            var xToleranceVal = ((IDGraph)gCfgInp).GetDescendant("TOLERANCE");
            if(xToleranceVal != null)
                if(((IDNode)xToleranceVal).Value != null)
                    ToleranceVal = Convert.ToDouble(((IDNode)xToleranceVal).Value);

            ToleranceFactor = 1L;
            modDebug.log_debug3("Footer::Init", "Using ToleranceVal " + ToleranceVal);
            Logger.Log("Footer_Init: Using ToleranceVal " + ToleranceVal);

            // ToleranceFactor becomes the smallest power of ten that makes ToleranceVal a whole
            // number. For 0.05 the product is 0.5 at 10 and 5 at 100, so the loop stops at 100. A
            // tolerance that is not positive leaves the factor at 1.
            if(ToleranceVal > 0)
                while(ToleranceFactor * ToleranceVal - Math.Truncate(ToleranceFactor * ToleranceVal) > 0)
                {
                    ToleranceFactor *= 10;
                    modDebug.log_debug3("Footer::Init", "Try ToleranceFactor " + ToleranceFactor + " ToleranceFactor * ToleranceVal " + (ToleranceFactor * ToleranceVal) + " should fit to an integer type.");
                }

            // Tolerance is the rounded integer tolerance on that grid, 5 in the example.
            Tolerance = Convert.ToInt64(Math.Round(ToleranceVal * ToleranceFactor, 0, MidpointRounding.AwayFromZero));

            MinTotal = 2;
            var xMinTotal = ((IDGraph)gCfgInp).GetDescendant("MINTOTALFOUND");
            if(xMinTotal != null)
                if(((IDNode)xMinTotal).Value != null)
                    MinTotal = Convert.ToInt32(((IDNode)xMinTotal).Value);

            // PRECISION defaults to 2.
            Precision = 2;
            var xPrecission = ((IDGraph)gCfgInp).GetDescendant("PRECISION");
            if(xPrecission != null)
                if(((IDNode)xPrecission).Value != null)
                    Precision = Convert.ToInt32(((IDNode)xPrecission).Value);

            if(MinTotal < 1)
                MinTotal = 1;
            // CENTABBREV counts as set only when it is a positive integer without a leading zero:
            // "12" sets Centabbrev, while "0" or an absent node leave it false.
            string centabbrev = "";
            var xCentabbrev = ((IDGraph)gCfgInp).GetDescendant("CENTABBREV");
            if(xCentabbrev != null)
                if(((IDNode)xCentabbrev).Value != null)
                    centabbrev = ((IDNode)xCentabbrev).Value.ToString();

            Centabbrev = Regex.Match(centabbrev, "^[1-9][0-9]*$").Success;
        }

        /// <summary>
        /// Set by Init from the CENTABBREV configuration.
        /// </summary>
        private bool Centabbrev = false;

        /// <summary>
        /// Groups amounts by line key. A negative key is refused with false; otherwise the item is
        /// appended to that line's list, which is created on first use, and true is returned.
        /// </summary>
        private bool Add2Document(int LineNo, IntItem Item)
        {
            if (LineNo < 0) return false;
            if(!DocLines.ContainsKey(LineNo))
                DocLines.Add(LineNo, new List<IntItem>());

            List<IntItem> Line = DocLines[LineNo];
            Line.Add(Item);

            return true;
        }

        /// <summary>
        /// Positions in this list identify amounts everywhere else, since triples, hypotheses and
        /// lookups store positions rather than values. It holds the amounts outside the table,
        /// sorted by ValuePosCompare in each round, followed by synthetic entries appended by
        /// FillValue.
        /// </summary>
        private List<IntItem> Values;
        /// <summary>
        /// Exact lookup from a stored value to every position holding it, in ascending position
        /// order.
        /// </summary>
        private Dictionary<long, List<int>> InvVal;
        /// <summary>
        /// Tolerant lookup: each position is registered under every value within ±Eps of its own,
        /// so a key hit means some amount lies within the tolerance.
        /// </summary>
        private Dictionary<long, List<int>> InvEps;
        /// <summary>
        /// Positions that came from the document. BuildInvValues adds every position present at
        /// build time, so positions below DocVal.Count are document amounts and higher ones are
        /// synthetic.
        /// </summary>
        private HashSet<int> DocVal;

        /// <summary>
        /// Rebuilds the three lookups from scratch for the current Values. It must run again
        /// whenever Values is reordered or trimmed, since every stored position would otherwise
        /// point at the wrong amount.
        /// </summary>
        private void BuildInvValues(long Eps)
        {
            InvVal.Clear();
            InvEps.Clear();
            DocVal.Clear();
            DocValSums = null;
            for(int Pos = 0; Pos < Values.Count; Pos++)
                    {
                IntItem Item = Values[Pos];
                if(!InvVal.ContainsKey(Item.Value))
                    InvVal.Add(Item.Value, new List<int>());
                InvVal[Item.Value].Add(Pos);
                DocVal.Add(Pos);
                // Each value is entered under 2 * Eps + 1 keys: value 1000 with Eps 2 lands under
                // 998 to 1002. The cost grows with Eps, so Eps must already be in the scaled units
                // of Values.
                for(long Eps0 = (-Eps); Eps0 <= Eps; Eps0++)
                        {
                    long Val = Item.Value + Eps0;
                    if(!InvEps.ContainsKey(Val))
                        InvEps.Add(Val, new List<int>());
                    InvEps[Val].Add(Pos);

                }
            }

            // DocValSums uses only document positions, and ExtraSum returns an empty map when more
            // than 32 remain after its narrowing.
            DocValSums = ExtraSum(DocVal.ToList<int>());
        }

        /// <summary>
        /// Turns recognised amounts into IntItems in three passes: it filters and rounds each
        /// candidate into a WordItem, groups the words per line into Line, then converts each to a
        /// six-decimal integer filed by page and line. Finally every line outside the table's
        /// extent moves from DocLines to Values, so on return Values holds the outside amounts and
        /// DocLines the table's.
        /// </summary>
        private void GetValues(CFreeText CFt, PageItem Line, long eps, long EpsFactor)
        {
            List<WordItem> WordAmounts = new List<WordItem>();
            modDebug.log_debug3("Footter::GetValues", "Using ToleranceFactor " + ToleranceFactor);
            // Amounts limited to 0..6 decimals get the stricter checks below.
            bool IncreaseFactor = false;
            if(Amounts.MinDecimal == 0)
                // If the limits of Amounts are set to min 0, max 6 we know that the FreeText is generated by an OCR engine.
                if(Amounts.MaxDecimal == 6)
                    IncreaseFactor = true;
            // long.MaxValue has 19 digits, so this is 18; digit strings that reach this length are
            // skipped before Convert.ToInt64 could overflow.
            int numDigits = long.MaxValue.ToString().Length - 1; // That should be the maximum possible number of digits: 18
            var ToleranceFctLength = ToleranceFactor.ToString().Length;

            for(int amntIdx = 0; amntIdx < FoundAmounts.Count; amntIdx++)
            {
                try {
                    // Amounts above the CtxAboveRegions limit are ignored; with AbovePage -1
                    // nothing is skipped here.
                    if(FoundAmounts[amntIdx].Page < AbovePage)
                        continue;
                    if(FoundAmounts[amntIdx].Page == AbovePage)
                        if(FoundAmounts[amntIdx].Top < AboveY)
                        {
                            Logger.Log(FoundAmounts[amntIdx].Value + " on line " + FoundAmounts[amntIdx].Line + " is above search and it is ignored");
                            continue;
                        }
                    modDebug.log_debug3("Footter::GetValues", "Check AmountCand: " + FoundAmounts[amntIdx].Value);
                    // Matches with a quality below 0.75 are dropped.
                    if(FoundAmounts[amntIdx].MatchQuality < 0.75)
                        continue;
                    if(IncreaseFactor)
                    {
                        // Under the stricter checks an amount needs at least as many characters as
                        // ToleranceFactor has digits, and an integer part of two or more digits
                        // must not start with 0, so "05.00" is dropped and "0.50" is kept.
                        if(FoundAmounts[amntIdx].Value.Length < ToleranceFctLength)
                            continue;
                        int dotpos = FoundAmounts[amntIdx].Value.IndexOf('.');
                        if(dotpos < 0)
                            dotpos = FoundAmounts[amntIdx].Value.Length;
                        if(dotpos > 1)
                            if(FoundAmounts[amntIdx].Value.StartsWith("0"))
                                continue;
                        // With a fractional tolerance an amount needs a separator, and the span
                        // from the last ',' or '.' to the end, separator included, must be at
                        // least the factor's digit count. With factor 100, "12.50" gives 3 and
                        // passes, while "12.5" gives 2 and is dropped.
                        if(ToleranceFactor > 1)
                        {
                            if (FoundAmounts[amntIdx].Value.Length == FoundAmounts[amntIdx].Value.Replace(",", "").Replace(".", "").Length)
                                continue;
                            int decpos = FoundAmounts[amntIdx].Value.LastIndexOf(',');
                            int decpost = FoundAmounts[amntIdx].Value.LastIndexOf('.');
                            decpos = Math.Max(decpos, decpost);
                            if(decpos < 0)
                                continue;
                            decpos = FoundAmounts[amntIdx].Value.Length - decpos;
                            if(decpos < ToleranceFctLength)
                                continue;
                        }
                        // drcnt is the number of decimals the tolerance implies, 2 for factor 100;
                        // the last '.' is preferred over ',' when measuring.
                        int drcnt = ToleranceFactor.ToString().Length - 1;
                        if(drcnt > 0)
                        {
                            if (!FoundAmounts[amntIdx].Value.Contains('.'))
                                if (!FoundAmounts[amntIdx].Value.Contains(','))
                                    continue;
                            int decpost = FoundAmounts[amntIdx].Value.LastIndexOf('.');
                            if (decpost < 0)
                                decpost = FoundAmounts[amntIdx].Value.LastIndexOf(',');
                            if(FoundAmounts[amntIdx].Value.Length - decpost < drcnt)
                                continue;
                        }
                        // Amounts for which ContextGlobals.CountDigits reports fewer than 3 are
                        // rejected.
                        int nCnt = ContextGlobals.CountDigits(FoundAmounts[amntIdx].Value);
                        if(nCnt < 3)
                            continue;
                    }
                    double amntval = 0;
                    // Parsing uses the invariant culture with NumberStyles.Any, where ',' is a
                    // group separator, so "12,50" parses as 1250.
                    if(!Double.TryParse(FoundAmounts[amntIdx].Value, NumberStyles.Any, CultureInfo.InvariantCulture, out amntval))
                        continue;

                    // Rounds the amount to the tolerance grid and drops it when its magnitude is
                    // within the tolerance. With factor 100 and eps 5, 0.04 becomes 4 and is
                    // dropped, while 12.346 becomes 1235 and then 12.35.
                    amntval *= ToleranceFactor;
                    amntval = Math.Round(amntval, MidpointRounding.AwayFromZero);
                    if(Math.Abs(amntval) <= eps)
                        continue;
                    amntval /= ToleranceFactor;

                    // Text holds the rounded amount with two decimals; ReadText keeps the text as
                    // read, for writing back later.
                    WordItem add = new WordItem(FoundAmounts[amntIdx].Line, FoundAmounts[amntIdx].Page);
                    add.Text = amntval.ToString("F2", CultureInfo.InvariantCulture);
                    add.ReadText = FoundAmounts[amntIdx].Value;
                    add.Index = 0;
                    add.Box.Top = FoundAmounts[amntIdx].Top;
                    add.Box.Left = FoundAmounts[amntIdx].Left;
                    add.Box.Right = FoundAmounts[amntIdx].Right;
                    add.Box.Bottom = FoundAmounts[amntIdx].Bottom;
                    WordAmounts.Add(add);
                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 1\r\n" + ex.StackTrace, ex); }
            }



            // Words are grouped by line number alone, and each LineItem takes the page of its
            // first word.
            Dictionary<int, List<WordItem>> DocWords = new Dictionary<int, List<WordItem>>();
            foreach(WordItem Word in WordAmounts)
            {
                try {
                    if(!DocWords.ContainsKey(Word.LineNum))
                        DocWords.Add(Word.LineNum, new List<WordItem>());
                    DocWords[Word.LineNum].Add(Word);
                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 2\r\n" + ex.StackTrace, ex); }
            }


            // One LineItem per line number is added to the caller's PageItem, holding cloned
            // words.
            foreach(int Key in DocWords.Keys)
            {
                try {
                    if(DocWords[Key].Count < 1)
                        continue;
                    LineItem Item = new LineItem(Key, DocWords[Key][0].PageNum);
                    foreach(WordItem Word in DocWords[Key])
                        Item.Add(Word.Clone());
                    Line.Add(Item);

                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 3\r\n" + ex.StackTrace, ex); }
            }

            // Converts "12.35" to a six-decimal integer: two digits follow the point, so after the
            // point is removed four zeros are appended, giving 12350000. Text always carries two
            // decimals here, so every amount gets four zeros.
            foreach(WordItem Word in WordAmounts)
            {
                try {
                    string TempStr = Word.Text;
                    int RelVal = 6;
                    int DecimalPos = TempStr.LastIndexOf('.');
                    if(DecimalPos < 0)
                        DecimalPos = TempStr.LastIndexOf(',');
                    if(DecimalPos < 0)
                    {
                        TempStr += ".";
                        DecimalPos = TempStr.Length - 1;
                    }
                    // RelVal is the number of zeros that pad the decimals out to six.
                    RelVal = 6 - (TempStr.Length - DecimalPos - 1);
                    TempStr = TempStr.Replace(".", "");
                    TempStr = TempStr.Replace(",", "");

                    for(int i = 0; i < RelVal; i++)
                        TempStr += "0";
                    // Strings of 18 or more digits are skipped.
                    if(TempStr.Length >= numDigits)
                        continue;
                    IntItem Item2 = new IntItem(Word.LineNum, Word.PageNum);
                    Item2.Value = Convert.ToInt64(TempStr);
                    Item2.ReadText = Word.ReadText;
                    Item2.Box = Word.Box;

                    Add2Document(Item2.PageNum * 1000 + Item2.LineNum, Item2);
                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 4\r\n" + ex.StackTrace, ex); }
            }
            // Walks the line keys from the bottom of the document upward, copying them first
            // because lines are removed during the walk. Lines on pages outside the table's page
            // range, after the end line on the end page, or before the start line on the start
            // page move to Values; lines inside the table stay in DocLines.
            int[] Keys = new int[DocLines.Count];
            DocLines.Keys.CopyTo(Keys, 0);
            for(int I = Keys.GetUpperBound(0); I >= 0; I--)
                    {
                try {
                    int Key2 = Keys[I];
                    IntItem Item = DocLines[Key2][0];
                    if(Item.PageNum > TableEndPage | Item.PageNum < TableStartPage)
                    {
                        foreach(IntItem Item2 in DocLines[Key2])
                            Values.Add(Item2);
                        DocLines.Remove(Key2);
                        continue;
                    }
                    if(Item.PageNum == TableEndPage)
                    {
                        if(Item.LineNum > TableEndLine) {
                            foreach (IntItem Item2 in DocLines[Key2])
                                Values.Add(Item2);
                            DocLines.Remove(Key2);
                            continue;
                        }
                    }
                    if(Item.PageNum == TableStartPage)
                    {
                        if(Item.LineNum < TableStartLine) {
                            foreach (IntItem Item2 in DocLines[Key2])
                                Values.Add(Item2);
                            DocLines.Remove(Key2);
                            continue;
                        }
                    }

                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 5\r\n" + ex.StackTrace, ex); }
            }
        }

        /// <summary>
        /// Per-page processing is empty; all footer work happens per document.
        /// </summary>
        protected override void ProcessPage(int PageNum)
        {

        }

        /// <summary>
        /// Returns a position holding exactly Val, the last one when several exist. Otherwise it
        /// appends a synthetic amount with page and line -1 and no read text, registers it in
        /// InvVal and under its exact key only in InvEps, and leaves DocVal untouched, so the new
        /// position counts as not read from the document.
        /// </summary>
        private int FillValue(long Val)
        {
            if(InvVal.ContainsKey(Val))
                    return InvVal[Val][InvVal[Val].Count - 1];
            int New = Values.Count;
            IntItem Item = new IntItem(-1, -1);
            Item.Value = Val;
            Values.Add(Item);
            if(InvVal.ContainsKey(Val))
                    InvVal[Val].Add(New);
            else
                    InvVal.Add(Val, new List<int> { New });
            if(InvEps.ContainsKey(Val))
                    InvEps[Val].Add(New);
            else
                    InvEps.Add(Val, new List<int> { New });
            return New;
        }

        /// <summary>
        /// Casts one vote: a negative comparison adds Val to Res1 (for the second hypothesis), a
        /// positive one adds it to Res0, and 0 adds nothing. The weights passed in are never
        /// negative, so Res0 and Res1 only grow.
        /// </summary>
        private void UpdateRes(ref int Res0, ref int Res1, ref long Cmp, int Val)
        {
            if(Cmp < 0)
                    Res1 = Res1 + Val;
            else if(Cmp > 0)
                    Res0 = Res0 + Val;
        }

        /// <summary>
        /// Sloppy comparison used for pruning in CheckHyp, with debug logging around it; a positive
        /// result prefers Hyp0.
        /// </summary>
        private int CompHyp(HypClass Hyp0, HypClass Hyp1, HashSet<int> NoPos, PageItem Line, Hashtable Connectivity, ref int[] ILog, ref int[] ValProb, Hashtable Trio)
        {
            if((modDebug.gDebug & 4) > 0)
                modDebug.log_debug3("CompHyp", "Comparing \r\n" + Hyp0.DebugString + " with \r\n" + Hyp1.DebugString);
            int Res = CompHyp(Hyp0, Hyp1, Line, Connectivity, ref ILog, ref ValProb, Trio, true);
            modDebug.log_debug3("CompHyp", "Result = " + Res);
            return Res;
        }

        /// <summary>
        /// ILog[i] is the bit length of the amount's magnitude in whole currency units. With
        /// CommaFactor 10000, Normalized is 100, so 1235 (12.35) gives 12 and I = 4, since 12 &lt;
        /// 16; zero gives 1. ValProb gets at least 32 entries, filled from a fixed table.
        /// </summary>
        private void PrepareLookup(ref int[] ILog, ref int[] ValProb)
        {
            ILog = new int[Values.Count];
            var Idx2Size = 0;
            long Normalized = 1000000 / CommaFactor;
            for(int Idx = 0; Idx < Values.Count; Idx++)
            {
                long Val = Values[Idx].Value / Normalized;
                if(Val < 0)
                    Val = -Val;
                int I = 1;
                for(; I < 32; I++)
                    if(Val < (1 << I))
                        break;
                ILog[Idx] = I;
                Idx2Size = Math.Max(Idx2Size, I);
            }
            Idx2Size = Math.Max(Idx2Size + 1, 32);
            ValProb = new int[Idx2Size];
            for(int I = 0; I < Idx2Size; I++)
                ValProb[I] = 0;
            // C# has no octal literals, so these indices are the decimal numbers 10 through 21.
            ValProb[010] = 0x001;
            ValProb[011] = 0x005;
            ValProb[012] = 0x009;
            ValProb[013] = 0x014;
            ValProb[014] = 0x040;
            ValProb[015] = 0x047;
            ValProb[016] = 0x039;
            ValProb[017] = 0x011;
            ValProb[018] = 0x007;
            ValProb[019] = 0x003;
            ValProb[020] = 0x002;
            ValProb[021] = 0x001;
        }

        /// <summary>
        /// Distance between two index lists, stored in Result under the pair. Each pair of
        /// positions subtracts their gap, and a second position that is not a document amount
        /// subtracts the first position instead. [3] against [5] with both in the document gives
        /// -2. The value is never positive, so closer lists score higher, and n needs at least as
        /// many entries as m.
        /// </summary>
        private int GetMDist(Hashtable Result, IntIndexList m, IntIndexList n)
        {
            HashSet<IntIndexList> Args = new HashSet<IntIndexList>();
            Args.Add(m);
            Args.Add(n);
            if(Result.ContainsKey(Args))
                    return (int)Result[Args];
            int Dist = 0;
            for(int I = 0; I < m.Count; I++)
                    {
                int I1 = m[I];
                int I2 = n[I];
                if(!DocVal.Contains(I2))
                    Dist -= I1;
                else if(I1 < I2)
                    Dist += I1 - I2;
                else
                    Dist += I2 - I1;

            }
            Result[Args] = Dist;
            return Dist;
        }

        /// <summary>
        /// Scores a set of index lists, given either a SingleIndexList or one IntIndexList. The
        /// line of every document position is entered first, so Forward counts only the first
        /// synthetic entry (line -1). Each list scores its length, less one when it holds a
        /// synthetic entry: [3, 5, 9] with 9 synthetic scores 2. Per-list and total scores are
        /// stored in Result.
        /// </summary>
        private int GetConnectivity(Hashtable Result, object FieldSetsObject)
        {
            SingleIndexList FieldSets = new SingleIndexList();
            // The set is cloned before sorting, so the caller's order is kept.
            if(FieldSetsObject.GetType() == FieldSets.GetType())
                    FieldSets = ((SingleIndexList)FieldSetsObject).Clone();
            else
                FieldSets.Add((IntIndexList)FieldSetsObject);
            try{
                FieldSets.Sort();
            } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 9\r\n" + ex.StackTrace, ex); }
            if(Result.ContainsKey(FieldSets))
                    return (int)Result[FieldSets];


            int Total = 0;
            foreach(IntIndexList Fields in FieldSets)
                    {
                if(!Result.ContainsKey(Fields))
                        {
                    Dictionary<int, int> IntLineNo = new Dictionary<int, int>();
                    HashSet<int> SetLineNo = new HashSet<int>();
                    foreach(var I in Fields)
                            {
                        if(DocVal.Contains(I))
                                {
                            IntLineNo[I] = Values[I].LineNum;
                            SetLineNo.Add(IntLineNo[I]);
                        } else
                            IntLineNo[I] = -1;
                    }
                    int Forward = 0;
                    foreach(var I in Fields)
                            {
                        var L0 = IntLineNo[I];
                        if(SetLineNo.Contains(L0))
                                {
                            continue;
                        } else
                            SetLineNo.Add(L0);
                        Forward++;
                    }
                    Result[Fields] = Fields.Count - Forward;
                }
                Total += (int)Result[Fields];
            }
            Result[FieldSets] = Total;
            return Total;
        }

        /// <summary>
        /// Scores one row of a hypothesis. For a taxed row, Log10 is the text length of the squared
        /// rate: 3 for 19 (361) and 2 for 7 (49). A document gross adds Log10 + 3, a net Log10 + 2
        /// and a VAT Log10 + 1, so a fully read 19% row scores 6 + 5 + 4 = 15. A zero-tax row gets
        /// 2 for a positive net and 1 for a document VAT position.
        /// </summary>
        private int GetTriplet(Hashtable Result, HypClass Hyp, int HypIndex)
        {
            HypSummand Data = new HypSummand(Hyp, HypIndex);
            if(Result.ContainsKey(Data))
                    return (int)Result[Data];
            int Value = 0;
            if(Data.Tax != 0)
                    {
                var Log10 = (Data.Tax * Data.Tax).ToString().Length;
                if(DocVal.Contains(Data.Gross))
                    Value = Value + Log10 + 3;
                if(DocVal.Contains(Data.Netto))
                    Value = Value + Log10 + 2;
                if(DocVal.Contains(Data.Vat))
                    Value = Value + Log10 + 1;
            } else {
                if(Values[Data.Netto].Value > 0)
                    Value = Value + 2;
                if(DocVal.Contains(Data.Vat))
                    Value = Value + 1;
            }
            Result[Data] = Value;
            return Value;
        }

        /// <summary>
        /// Sums the row scores of a hypothesis and stores the total in Result under the hypothesis.
        /// </summary>
        private int GetTriplet(Hashtable Result, HypClass Hyp)
        {
            if(Result.ContainsKey(Hyp))
                    return (int)Result[Hyp];
            int Val = 0;
            for(int Idx = 0; Idx < Hyp.Tax.Count; Idx++)
                    Val = Val + GetTriplet(Result, Hyp, Idx);
            Result[Hyp] = Val;
            return Val;
        }

        /// <summary>
        /// Quick decisions, 0 when none applies; a positive result prefers Hyp0. With the same
        /// total position and differing tax lists, the one whose tax compares equal to 0 loses. If
        /// the lists match and compare equal to 0, the first VAT positions decide; with one rate,
        /// Hyp0's gap between total and first gross minus Hyp1's gap decides. With different
        /// totals, a hypothesis whose tax compares equal to 0 loses when its total matches the
        /// other's gross or net.
        /// </summary>
        private int CmpTrivial(HypClass Hyp0, HypClass Hyp1)
        {
            if(Hyp0.SumIdx == Hyp1.SumIdx)
            {
                if(Hyp0.Tax != Hyp1.Tax)
                {
                    if(Hyp0.Tax == 0)
                        return -1;
                    if(Hyp1.Tax == 0)
                        return 1;

                } else {
                    if(Hyp0.Tax == 0)
                        return Hyp0.Vat[0] - Hyp1.Vat[0];
                    else if(Hyp0.Tax.Count == 1)
                    {
                        var Val = 0;
                        if(Hyp0.SumIdx < Hyp0.Gross[0])
                            Val = Val + Hyp0.Gross[0] - Hyp0.SumIdx;
                        else
                            Val = Val + Hyp0.SumIdx - Hyp0.Gross[0];
                        if(Hyp1.SumIdx < Hyp1.Gross[0])
                            Val = Val + Hyp1.SumIdx - Hyp1.Gross[0];
                        else
                            Val = Val + Hyp1.Gross[0] - Hyp1.SumIdx;
                        if(Val != 0)
                            return Val;
                    }
                }
            } else if(Hyp0.Tax == 0 && Hyp1.Tax != 0) {
                if(Hyp0.SumIdx == Hyp1.SumIdx)
                    return -1;
                if(Hyp0.SumIdx == Hyp1.Gross)
                    return -1;
                if(Hyp0.SumIdx == Hyp1.Netto)
                    return -1;
            } else if(Hyp1.Tax == 0 && Hyp0.Tax != 0) {
                if(Hyp1.SumIdx == Hyp0.SumIdx)
                    return 1;
                if(Hyp1.SumIdx == Hyp0.Gross)
                    return 1;
                if(Hyp1.SumIdx == Hyp0.Netto)
                    return 1;
            }
            return 0;
        }

        /// <summary>
        /// +1 when only i is a document position, -1 when only j is, 0 when both or neither are.
        /// </summary>
        private int CmpExistence(int i, int j)
        {
            if(DocVal.Contains(i))
            {
                if(DocVal.Contains(j))
                    return 0;
                else
                    return +1;
            } else if(DocVal.Contains(j))
                    {
                return -1;
            } else
                return 0;
        }

        /// <summary>
        /// Counts, per list, the entries that can't be explained; an entry is explained when it is
        /// a document position, equals a subset sum of document amounts, or is zero. Returns
        /// List2's count minus List1's, so one unexplained entry in List1 against none in List2
        /// gives -1.
        /// </summary>
        private int CmpExistence(IntIndexList List1, IntIndexList List2)
        {
            var Exist1 = 0;
            var Exist2 = 0;
            foreach(var i in List1)
                if(DocVal.Contains(i))
                    Exist1 = Exist1 + 1;
                else if(DocValSums.ContainsKey(Values[i].Value))
                    Exist1 = Exist1 + 1;
                else if(Values[i].Value == 0)
                    Exist1 = Exist1 + 1;

            foreach(var i in List2)
                if(DocVal.Contains(i))
                    Exist2 = Exist2 + 1;
                else if(DocValSums.ContainsKey(Values[i].Value))
                    Exist2 = Exist2 + 1;
                else if(Values[i].Value == 0)
                    Exist2 = Exist2 + 1;
            Exist1 = List1.Count - Exist1;
            Exist2 = List2.Count - Exist2;
            return Exist2 - Exist1;
        }

        /// <summary>
        /// Prefers the hypothesis whose amounts appear later in Values. Positions below
        /// DocVal.Count are document amounts, so each step compares positions only when both are
        /// real: the totals, then the first gross, then the first net, and otherwise the existence
        /// of the totals decides.
        /// </summary>
        private int CmpAmountPos(PageItem Line, HypClass Hyp0, HypClass Hyp1)
        {
            int Res;
            if(Hyp0.SumIdx < DocVal.Count && Hyp1.SumIdx < DocVal.Count)
                Res = Hyp0.SumIdx - Hyp1.SumIdx;
            else
                Res = CmpExistence(Hyp0.SumIdx, Hyp1.SumIdx);

            if(Hyp0.SumIdx < DocVal.Count && Hyp1.SumIdx < DocVal.Count)
                Res = Hyp0.SumIdx - Hyp1.SumIdx;
            else if(Hyp0.Gross[0] < DocVal.Count && Hyp1.Gross[0] < DocVal.Count)
                Res = Hyp0.Gross[0] - Hyp1.Gross[0];
            else if(Hyp0.Netto[0] < DocVal.Count && Hyp1.Netto[0] < DocVal.Count)
                Res = Hyp0.Netto[0] - Hyp1.Netto[0];
            else
                Res = CmpExistence(Hyp0.SumIdx, Hyp1.SumIdx);

            // Prefer when different sums are found bu same top row
            // priority SUM > Gross > Netto
            if(Res < 0)
            {
                // When the hypothesis that loses on position has the winner's total among its own
                // gross positions, the vote is cancelled.
                if(Hyp0.Gross.Contains(Hyp1.SumIdx))
                    Res = 0;
            } else if(Res > 0) {
                if(Hyp1.Gross.Contains(Hyp0.SumIdx))
                    Res = 0;
            }

            return Res;
        }

        // Variant of the function above for zero tax: prefers a sum that has a decimal separator
        private int CmpAmountZeroTaxPos(PageItem Line, HypClass Hyp0, HypClass Hyp1)
        {
            int Res;
            // Uses Values.Count, so synthetic totals are compared by position too. When exactly
            // one of the two totals was read with a ',' or '.', that one wins: "120.00" beats
            // "120" regardless of position.
            if(Hyp0.SumIdx < Values.Count && Hyp1.SumIdx < Values.Count)
            {
                Res = Hyp0.SumIdx - Hyp1.SumIdx;

                string gt0 = Values[Hyp0.SumIdx].ReadText;
                string gt1 = Values[Hyp1.SumIdx].ReadText;
                bool gt0comma = gt0.Contains(",") | gt0.Contains(".");
                bool gt1comma = gt1.Contains(",") | gt1.Contains(".");
                if(gt0comma == gt1comma)
                    Res = Res;
                else if(gt0comma)
                    Res = 1;
                else
                    Res = -1;
            } else
                Res = CmpExistence(Hyp0.SumIdx, Hyp1.SumIdx);

            // Prefer when different sums are found bu same top row
            // priority SUM > Gross > Netto
            if(Res < 0)
            {
                if(Hyp0.Gross.Contains(Hyp1.SumIdx))
                    Res = 0;
            }
            else if(Res > 0)
            {
                if(Hyp1.Gross.Contains(Hyp0.SumIdx))
                    Res = 0;
            }

            return Res;
        }

        /// <summary>
        /// Treats magnitudes within a factor of eight as equal: a0 wins only when a1 is at most a0
        /// shifted right by 3. 1000 against 200 gives 0, since 200 &gt; 125, while 1000 against 100
        /// gives +1. Swapped arguments give the negated result.
        /// </summary>
        private int CmpAbsVal(long a0, long a1)
        {
            if(a0 == a1)
                return 0;
            else if(a1 > a0)
                return -CmpAbsVal(a1, a0);
            else if(a1 > a0 >> 3)
                return 0;
            else
                return +1;
        }

        /// <summary>
        /// A larger magnitude wins only beyond the factor-of-eight band; inside it the signed
        /// difference decides, so a positive total beats a negative one of the same size.
        /// </summary>
        private long CmpAmountVal(int g0, int g1)
        {
            var val0 = Values[g0].Value;
            var val1 = Values[g1].Value;
            var aVal0 = Math.Abs(val0);
            var aVal1 = Math.Abs(val1);
            int Res = CmpAbsVal(aVal0, aVal1);
            if(Res != 0)
                return Res;
            return val0 - val1;
        }

        /// <summary>
        /// The total whose value occurs at more positions wins, synthetic positions included; a
        /// zero value counts as never occurring.
        /// </summary>
        private int CmpAmountFreq(int Sum0, int Sum1)
        {
            var Val0 = Values[Sum0].Value;
            var Val1 = Values[Sum1].Value;
            var nF0 = InvVal[Val0].Count;
            var nF1 = InvVal[Val1].Count;
            if(Val0 == 0)
                nF0 = 0;
            if(Val1 == 0)
                nF1 = 0;
            return nF0 - nF1;
        }

        /// <summary>
        /// Difference of the two field sets' connectivity scores.
        /// </summary>
        private int CmpConnectivity(Hashtable conn, object Xtra0, object Xtra1)
        {
            int val0 = GetConnectivity(conn, Xtra0);
            int val1 = GetConnectivity(conn, Xtra1);
            return val0 - val1;
        }

        /// <summary>
        /// Compares the VAT placement of two hypotheses through GetMDist between their net and VAT
        /// positions. Identical net and VAT lists give 0; a tie otherwise returns 1, favouring
        /// Hyp0.
        /// </summary>
        private int CmpVat(HypClass Hyp0, HypClass Hyp1, Hashtable Dist)
        {
            if(Hyp0.Netto.Equals(Hyp1.Netto) & Hyp0.Vat.Equals(Hyp1.Vat))
                    return 0;
            int val0 = GetMDist(Dist, Hyp0.Netto, Hyp0.Vat);
            int val1 = GetMDist(Dist, Hyp1.Netto, Hyp1.Vat);
            int diff = val0 - val1;
            if(diff != 0)
                    return diff;
            return 1;
        }

        /// <summary>
        /// Compares row scores from GetTriplet. When the two total entries compare equal, the lower
        /// score wins, otherwise the higher. On a tie, rows whose gross and net positions coincide
        /// are counted, and equal totals invert that preference in the same way.
        /// </summary>
        private int CmpTriplet(Hashtable Trio, HypClass Hyp0, HypClass Hyp1)
        {
            var Val0 = GetTriplet(Trio, Hyp0);
            var Val1 = GetTriplet(Trio, Hyp1);
            if(Val0 != Val1)
                    {
                if(Values[Hyp0.SumIdx] == Values[Hyp1.SumIdx])
                    return Val1 - Val0;
                else
                    return Val0 - Val1;
            } else {
                var CntTrio0 = 0;
                var CntTrio1 = 0;
                for(int I = 0; I < Hyp0.Gross.Count; I++)
                    if(Hyp0.Gross[I] == Hyp0.Netto[I])
                        CntTrio0++;
                for(int I = 0; I < Hyp1.Gross.Count; I++)
                    if(Hyp1.Gross[I] == Hyp1.Netto[I])
                        CntTrio1++;

                if(Values[Hyp0.SumIdx] == Values[Hyp1.SumIdx])
                    return CntTrio0 - CntTrio1;
                else
                    return CntTrio1 - CntTrio0;
            }
        }

        /// <summary>
        /// Counts document amounts across rows: gross, net (or a net equal to a subset sum of
        /// document amounts) and VAT, so a fully read hypothesis scores 3 per row.
        /// </summary>
        private int CountValues(HypClass Hyp)
        {
            var Res = 0;
            for(int Idx = 0; Idx < Hyp.Vat.Count; Idx++)
                    {
                if(DocVal.Contains(Hyp.Gross[Idx]))
                    Res = Res + 1;
                if(DocVal.Contains(Hyp.Netto[Idx]))
                    Res = Res + 1;
                else {
                    if(DocValSums.ContainsKey(Values[Hyp.Netto[Idx]].Value))
                        Res = Res + 1;
                }
                if(DocVal.Contains(Hyp.Vat[Idx]))
                    Res = Res + 1;
            }
            return Res;
        }

        /// <summary>
        /// Document positions among the first gross and net, 0 to 2.
        /// </summary>
        private int CountZeroTaxValues(HypClass Hyp)
        {
            var Res = 0;
            if(DocVal.Contains(Hyp.Gross[0]))
                Res = Res + 1;
            if(DocVal.Contains(Hyp.Netto[0]))
                Res = Res + 1;
            return Res;
        }

        /// <summary>
        /// Measures how tightly each row's positions cluster. Positions not in the document are
        /// replaced by the placeholders Base, Base + 111 and Base + 222, with Base 1111 for row 0
        /// and 2222 for row 1, and the gaps between sorted positions add up. Row 0 with 38, 39 and
        /// 40 scores 0; with the VAT missing, 38, 40 and 1333 score 1 + 1292 = 1293, so a missing
        /// amount costs far more than a gap.
        /// </summary>
        private int CountCompactness(HypClass Hyp)
        {
            var Res = 0;
            var Base = 0;
            for(int Idx = 0; Idx < Hyp.Vat.Count; Idx++)
                    {
                Base = Base + 1111;
                List<int> Indices = new List<int>();
                if(DocVal.Contains(Hyp.Gross[Idx]))
                    Indices.Add(Hyp.Gross[Idx]);
                else
                    Indices.Add(Base);
                if(DocVal.Contains(Hyp.Netto[Idx]))
                    Indices.Add(Hyp.Netto[Idx]);
                else
                    Indices.Add(Base + 111);
                if(DocVal.Contains(Hyp.Vat[Idx]))
                    Indices.Add(Hyp.Vat[Idx]);
                else
                    Indices.Add(Base + 222);
                // Equal positions add nothing, as when gross and net share one amount.
                Indices.Sort();
                for(int i = 0; i < Indices.Count - 1; i++)
                    if(Indices[i + 1] != Indices[i])
                        Res = Res + Indices[i + 1] - Indices[i] - 1;
            }
            return Res;
        }


        /// <summary>
        /// Fewer gaps win, since the counts are subtracted in reverse.
        /// </summary>
        private int CmpCompactnessZeroTax(HypClass Hyp0, HypClass Hyp1)
        {
            return CountCompactnessZeroTax(Hyp1) - CountCompactnessZeroTax(Hyp0);
        }


        /// <summary>
        /// Like CountCompactness for the first row, but missing amounts are left out instead of
        /// being penalised: positions 10 and 14 give 3.
        /// </summary>
        private int CountCompactnessZeroTax(HypClass Hyp)
        {
            var Res = 0;
            List<int> Indices = new List<int>();
            if(DocVal.Contains(Hyp.Gross[0]))
                Indices.Add(Hyp.Gross[0]);
            if(DocVal.Contains(Hyp.Netto[0]))
                Indices.Add(Hyp.Netto[0]);
            Indices.Sort();
            for(int i = 0; i < Indices.Count - 1; i++)
                Res = Res + Indices[i + 1] - Indices[i] - 1;
            return Res;
        }

        /// <summary>
        /// Fewer gaps win.
        /// </summary>
        private int CmpCompactness(HypClass Hyp0, HypClass Hyp1)
        {
            return CountCompactness(Hyp1) - CountCompactness(Hyp0);
        }


        /// <summary>
        /// Votes on two zero-tax hypotheses; a positive result prefers Hyp0, and each criterion
        /// adds its weight to the side it favours through UpdateRes. With Sloppy set, the
        /// comparison gives up with 0 as soon as both sides hold votes, so pruning keeps both. The
        /// order is: amount count, position, magnitude, frequency (which can decide at once),
        /// existence of gross, net and total, then compactness.
        /// </summary>
        private int CompZeroTaxHyp(HypClass Hyp0, HypClass Hyp1, PageItem Line, Hashtable Conn, ref int[] ILog, ref int[] ValProb, Hashtable Trio, bool Sloppy)
        {
            int Res0 = 0;
            int Res1 = 0;

            // A hypothesis with both its first gross and net read from the document beats one with
            // fewer.
            int Cnt0 = CountZeroTaxValues(Hyp0);
            int Cnt1 = CountZeroTaxValues(Hyp1);
            long Val = 0;
            if(Cnt0 < 2)
                {
                if(Cnt1 >= 2)
                    Val = -1;
            }
            if(Cnt1 < 2)
                {
                if(Cnt0 >= 2)
                    Val = 1;
            }
            UpdateRes(ref Res0, ref Res1, ref Val, 100);

            Val = CmpAmountZeroTaxPos(Line, Hyp0, Hyp1);
            UpdateRes(ref Res0, ref Res1, ref Val, 100);
            // Both scores are never negative, so this '> 0' test means the same as the '!= 0'
            // tests further down.
            if(Sloppy)
                if(Res0 > 0)
                    if(Res1 > 0)
                        return 0;

            Val = CmpAmountVal(Hyp0.SumIdx, Hyp1.SumIdx);
            UpdateRes(ref Res0, ref Res1, ref Val, 100);
            if(Sloppy)
                if(Res0 > 0)
                    if(Res1 > 0)
                        return 0;

            // Row sum with single charge item
            long g0Val = Values[Hyp0.Gross.ElementAt(0)].Value;
            long g1Val = Values[Hyp1.Gross.ElementAt(0)].Value;
            // A gross amount that occurs exactly once beats one that occurs several times, and
            // that decides at once.
            Val = CmpAmountFreq(Hyp0.SumIdx, Hyp1.SumIdx);
            if(InvVal[g0Val].Count == 1)
                if(InvVal[g1Val].Count > 1)
                    return -1;
            if(InvVal[g1Val].Count == 1)
                if(InvVal[g0Val].Count > 1)
                    return 1;
            UpdateRes(ref Res0, ref Res1, ref Val, 100);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;
            // Without Sloppy the existence weights rise to the larger running score, so one
            // existence vote can reverse everything before it: scores of 300 to 100 give Base 300,
            // and one vote for Hyp1 makes it 300 to 400.
            int Base = 100;
            if(Sloppy == false)
            {
                Base = Math.Max(Base, Res0);
                Base = Math.Max(Base, Res1);
            }

            Val = CmpExistence(Hyp0.Gross, Hyp1.Gross);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;
            Val = CmpExistence(Hyp0.Netto, Hyp1.Netto);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;
            Val = CmpExistence(Hyp0.SumIdx, Hyp1.SumIdx);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;

            Val = CmpCompactnessZeroTax(Hyp0, Hyp1);
            UpdateRes(ref Res0, ref Res1, ref Val, 100);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;
            // A positive result prefers Hyp0.
            return Res0 - Res1;
        }


        /// <summary>
        /// Full comparison of two hypotheses; a positive result prefers Hyp0 and 0 leaves them
        /// undecided. Zero-tax pairs go to CompZeroTaxHyp, a single zero-tax row loses to a single
        /// taxed row, and CmpTrivial may decide at once. The rest is a weighted vote as in
        /// CompZeroTaxHyp, with Sloppy ending in 0 on conflicting votes.
        /// </summary>
        private int CompHyp(HypClass Hyp0, HypClass Hyp1, PageItem Line, Hashtable Conn, ref int[] ILog, ref int[] ValProb, Hashtable Trio, bool Sloppy)
        {
            int Res0 = 0;
            int Res1 = 0;
            // Two hypotheses whose first row has rate 0 follow the zero-tax rules.
            if(Hyp0.Tax[0] == 0)
                if(Hyp1.Tax[0] == 0)
                {
                    return CompZeroTaxHyp(Hyp0, Hyp1, Line, Conn, ref ILog, ref ValProb, Trio, Sloppy);
                }
            // Between single-row hypotheses, zero tax loses to positive tax.
            if(Hyp0.Tax.Count == 1)
                if(Hyp1.Tax.Count == 1)
                {
                    if(Hyp0.Tax[0] == 0)
                        if(Hyp1.Tax[0] > 0)
                            return -1;
                    if(Hyp1.Tax[0] == 0)
                        if(Hyp0.Tax[0] > 0)
                            return 1;
                }

            var Res = CmpTrivial(Hyp0, Hyp1);
            if(Res != 0)
                    return Res;

            // Full hypotheses, with 3 document amounts per row, beat partial ones.
            int CountValues0 = CountValues(Hyp0);
            int CountValues1 = CountValues(Hyp1);
            long Val = 0;
            if(CountValues0 < 3 * Hyp0.Tax.Count)
                if(CountValues1 >= 3 * Hyp1.Tax.Count)
                    Val = -1;
            if(CountValues1 < 3 * Hyp1.Tax.Count)
                if(CountValues0 >= 3 * Hyp0.Tax.Count)
                    Val = 1;
            UpdateRes(ref Res0, ref Res1, ref Val, 100);

            // Position and magnitude votes, each worth 100; under Sloppy, votes on both sides end
            // the comparison with 0.
            Val = CmpAmountPos(Line, Hyp0, Hyp1);
            UpdateRes(ref Res0, ref Res1, ref Val, 100);
            if(Sloppy)
                if(Res0 > 0)
                    if(Res1 > 0)
                        return 0;

            Val = CmpAmountVal(Hyp0.SumIdx, Hyp1.SumIdx);
            UpdateRes(ref Res0, ref Res1, ref Val, 100);
            if(Sloppy)
                if(Res0 > 0)
                    if(Res1 > 0)
                        return 0;

            // Hypotheses with the same total and tax list are compared in detail. With the same
            // gross and net lists the VAT positions are compared, and then all four field sets are
            // compared by connectivity.
            if(Hyp0.SumIdx == Hyp1.SumIdx)
                if(Hyp0.Tax.Equals(Hyp1.Tax))
                {
                    if(Hyp0.Gross.Equals(Hyp1.Gross))
                        if(Hyp0.Netto.Equals(Hyp1.Netto))
                        {
                            // A fresh table, so GetMDist results are not shared between
                            // comparisons.
                            Hashtable Dist = new Hashtable();
                            Val = CmpVat(Hyp0, Hyp1, Dist);
                            UpdateRes(ref Res0, ref Res1, ref Val, 100);
                            if(Sloppy)
                                if(Res0 != 0)
                                    if(Res1 != 0)
                                        return 0;
                        }
                    SingleIndexList Fields0 = new SingleIndexList();
                    SingleIndexList Fields1 = new SingleIndexList();
                    IntIndexList field0 = new IntIndexList { Hyp0.SumIdx };
                    Fields0.Add(field0);
                    Fields0.Add(Hyp0.Gross);
                    Fields0.Add(Hyp0.Netto);
                    Fields0.Add(Hyp0.Vat);
                    IntIndexList field1 = new IntIndexList { Hyp1.SumIdx };
                    Fields1.Add(field1);
                    Fields1.Add(Hyp1.Gross);
                    Fields1.Add(Hyp1.Netto);
                    Fields1.Add(Hyp1.Vat);
                    Val = CmpConnectivity(Conn, Fields0, Fields1);
                    UpdateRes(ref Res0, ref Res1, ref Val, 100);
                    if(Sloppy)
                        if(Res0 != 0)
                            if(Res1 != 0)
                                return 0;
                }



            // Frequency rule for single-row hypotheses whose tax compares equal to 0, as in
            // CompZeroTaxHyp.
            if(Hyp0.Tax.Count == 1 && Hyp1.Tax.Count == 1)
            {
                if(Hyp0.Tax == 0)
                {
                    long g0Val = Values[Hyp0.Gross.ElementAt(0)].Value;
                    long g1Val = Values[Hyp1.Gross.ElementAt(0)].Value;
                    Val = CmpAmountFreq(Hyp0.SumIdx, Hyp1.SumIdx);
                    if(InvVal[g0Val].Count == 1)
                        if(InvVal[g1Val].Count > 1)
                            return -1;
                    if(InvVal[g1Val].Count == 1)
                        if(InvVal[g0Val].Count > 1)
                            return 1;
                    UpdateRes(ref Res0, ref Res1, ref Val, 100);
                    if(Sloppy)
                        if(Res0 != 0)
                            if(Res1 != 0)
                                return 0;
                }
            }

            // Without Sloppy, Base rises to the larger score; see CompZeroTaxHyp.
            int Base = 100;
            if(Sloppy == false)
            {
                Base = Math.Max(Base, Res0);
                Base = Math.Max(Base, Res1);
            }


            // Existence votes for the gross, net and VAT lists and the total, each worth Base.
            Val = CmpExistence(Hyp0.Gross, Hyp1.Gross);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0) 
                    if (Res1 != 0)
                        return 0;

            Val = CmpExistence(Hyp0.Netto, Hyp1.Netto);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;

            Val = CmpExistence(Hyp0.Vat, Hyp1.Vat);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;

            Val = CmpExistence(Hyp0.SumIdx, Hyp1.SumIdx);
            UpdateRes(ref Res0, ref Res1, ref Val, Base);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;

            // Val keeps this triplet result for the tie-break below; compactness uses its own
            // variable.
            Val = CmpTriplet(Trio, Hyp0, Hyp1);
            UpdateRes(ref Res0, ref Res1, ref Val, 100);

            // Compactness vote: fewer gaps between a row's positions win.
            long CPCT = CmpCompactness(Hyp0, Hyp1);
            UpdateRes(ref Res0, ref Res1, ref CPCT, 100);
            if(Sloppy)
                if(Res0 != 0)
                    if(Res1 != 0)
                        return 0;


            // On a full tie with equal triplet scores, the hypothesis whose total lies earlier in
            // Values wins: Hyp1.SumIdx 12 against Hyp0.SumIdx 9 gives +3 for Hyp0.
            if(!Sloppy)
                if(Res0 == Res1)
                    {
                    if(Val == 0)
                        if(Hyp0.SumIdx != Hyp1.SumIdx)
                            return Hyp1.SumIdx - Hyp0.SumIdx;
                }

            return Res0 - Res1;
        }

        /// <summary>
        /// Reports where a position lies relative to the table. A position beyond Values leaves all
        /// flags false, and a synthetic one sets only IsIndocument false. A document amount before
        /// the start page, or on it before the start line, is above; after the end page, or on it
        /// after the end line, is below; anything between, the end line included, is neither.
        /// </summary>
        internal void CheckPositionToTable(int Index, out bool IsIndocument, out bool IsAbove, out bool IsBelow)
        {
            IsAbove = false;
            IsBelow = false;
            IsIndocument = false;
            if(Index >= Values.Count)
                return;
            IsIndocument = DocVal.Contains(Index);
            if(!IsIndocument)
                return;
            IntItem item = Values[Index];
            IsAbove = true;
            if(item.PageNum < TableStartPage)
                return;
            if(item.PageNum == TableStartPage)
                if(item.LineNum < TableStartLine)
                    return;
            IsAbove = false;
            if(item.PageNum == TableEndPage)
                if(item.LineNum <= TableEndLine)
                    return;
            if(item.PageNum < TableEndPage)
                    return;
            IsBelow = true;
        }

        /// <summary>
        /// Rejects hypotheses that don't fit the page layout, returning false on the first failure
        /// and true otherwise. A null free text or an empty tax list fails at once.
        /// </summary>
        private bool CheckHypConstraints(HypClass Hyp, CFreeText CFt)
        {
            if(CFt == null)
                return false;
            if(Hyp.Tax.Count == 0)
                return false;
            bool IsAbove = false;
            bool IsBelow = false;
            // Largest page height in the free text, the bound for vertical spread.
            int MaxFieldHeight = CFt.Pages[0].Height;
            int NumPages = CFt.Pages.Count;
            for(int i = 1; i < NumPages; i++)
                MaxFieldHeight = Math.Max(MaxFieldHeight, CFt.Pages[i].Height);
            for(int Idx = 0; Idx < Hyp.Tax.Count; Idx++)
                    {
                int net_idx = Hyp.Netto[Idx];
                int vat_idx = Hyp.Vat[Idx];
                int brutto_idx = Hyp.Gross[Idx];


                // Above and below flags accumulate over all rows, so a net or gross above the
                // table in one row and below it in another rejects the hypothesis.
                CheckPositionToTable(net_idx, out bool DocIdx, out bool Above, out bool Below);
                IsAbove |= Above & DocIdx;
                IsBelow |= Below & DocIdx;
                CheckPositionToTable(brutto_idx, out DocIdx, out Above, out Below);
                IsAbove |= Above & DocIdx;
                IsBelow |= Below & DocIdx;
                if(IsAbove & IsBelow)
                    return false;

                IntItem vNettoVal = Values[net_idx];
                IntItem vTaxVal = Values[vat_idx];
                IntItem vBruttoVal = Values[brutto_idx];
                // A later row with zero VAT whose net and gross are one amount lying after the
                // total is rejected.
                if(Idx > 0)
                    if(vTaxVal.Value == 0)
                        if(net_idx == brutto_idx)
                            if(net_idx > Hyp.SumIdx)
                                return false;
                // Vertical distances are measured only between amounts with boxes; synthetic
                // amounts have none and add 0.
                int dYN = 0;
                int dYT = 0;
                int dYB = 0;
                if(!vTaxVal.Box.IsEmpty)
                    if(!vNettoVal.Box.IsEmpty)
                        dYN = Math.Abs(vNettoVal.Box.Top - vTaxVal.Box.Top);
                if(!vTaxVal.Box.IsEmpty)
                    if(!vBruttoVal.Box.IsEmpty)
                        dYT = Math.Abs(vBruttoVal.Box.Top - vTaxVal.Box.Top);
                if(!vNettoVal.Box.IsEmpty)
                    if(!vBruttoVal.Box.IsEmpty)
                        dYB = Math.Abs(vBruttoVal.Box.Top - vNettoVal.Box.Top);
                int dYMax = Math.Max(dYN, dYT);
                dYMax = Math.Max(dYMax, dYB);
                // Rejected when any two tops differ by more than two thirds of the tallest page:
                // with height 3300, tops 2300 apart give 6900 > 6600.
                if(dYMax * 3 > MaxFieldHeight * 2)
                    // Values are getting to far appart (more than 2/3 of the page height)
                    return false;
                // A document net may lie at most 12 positions after its gross, and after a
                // non-zero VAT, in Values order.
                if(DocVal.Contains(net_idx))
                {
                    if(DocVal.Contains(brutto_idx))
                        if(net_idx > brutto_idx + 12)
                            return false;
                    if(DocVal.Contains(vat_idx))
                        if(net_idx > vat_idx + 12)
                            if(Values[vat_idx].Value != 0)
                                return false;
                }
            }
            return true;
        }

        // Dropping Sublist of larger sum
        private void CheckHyp(List<HypClass> Hyp, PageItem gLine, HashSet<int> NoPos, Hashtable Connectivity, ref int[] ILog, ref int[] ValProb, Hashtable Trio)
        {
            // Prunes the list after a new hypothesis was appended at its end. The DebugString text
            // from "::" on is compared first, and an earlier hypothesis with the same text makes
            // the new one redundant. Otherwise CompHyp decides: an earlier hypothesis that loses
            // is removed, and one that wins removes the new one and stops. Walking from the end
            // lets RemoveAt(i) drop an entry without shifting those still to be visited.
            HypClass Hyp2 = Hyp[Hyp.Count - 1];
            int NdxTax2 = Hyp2.DebugString.IndexOf("::");
            string Tax2 = Hyp2.DebugString.Substring(NdxTax2);
            for(int i = Hyp.Count - 2; i >= 0; i--)
                    {
                try {
                    HypClass Hyp1 = Hyp[i];
                    int NdxTax1 = Hyp1.DebugString.IndexOf("::");
                    string Tax1 = Hyp1.DebugString.Substring(NdxTax1);
                    if(Tax1 == Tax2)
                        {
                        Hyp.RemoveAt(Hyp.Count - 1);
                        return;
                    }
                    int Result = CompHyp(Hyp1, Hyp2, NoPos, gLine, Connectivity, ref ILog, ref ValProb, Trio);
                    if(Result == 0)
                        continue;
                    if(Result < 0)
                        Hyp.RemoveAt(i);
                    else if (Result > 0)
                        {
                        Hyp.RemoveAt(Hyp.Count - 1);
                        return;
                    }
                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 11\r\n" + ex.StackTrace, ex); }
            }
        }

        /// <summary>
        /// Joins the entries with spaces. The initial " " with one character removed leaves a
        /// leading space, so [1, 2] gives " 1 2" and an empty list gives an empty string.
        /// </summary>
        private string FieldsToValues(DoubleIndexList Fields)
        {
            string result = " ";
            foreach(var idx in Fields)
                result = result + " " + idx.ToString();
            return result.Remove(0, 1);
        }

        /// <summary>
        /// The same joining for index lists.
        /// </summary>
        private string FieldsToValues(IntIndexList Fields)
        {
            string result = " ";
            foreach(var idx in Fields)
                result = result + " " + idx.ToString();
            return result.Remove(0, 1);
        }

        /// <summary>
        /// Removes hypotheses that agree in total value, tax list and gross, net and VAT positions.
        /// The key is built from those fields, and when a key repeats, the earlier index is marked,
        /// so of three equal hypotheses only the last survives. Null entries are kept.
        /// </summary>
        private void RemoveDublets(ref List<HypClass> Hyp)
        {
            HashSet<int> Remove = new HashSet<int>();
            Hashtable Map = new Hashtable();
            for(int i = 0; i < Hyp.Count; i++)
                    {
                HypClass Cand = Hyp[i];
                if(Cand == null)
                    continue;
                string CmpStr = Values[Cand.SumIdx].Value.ToString();
                CmpStr = CmpStr + " " + FieldsToValues(Cand.Tax);
                CmpStr = CmpStr + " " + FieldsToValues(Cand.Gross);
                CmpStr = CmpStr + " " + FieldsToValues(Cand.Netto);
                CmpStr = CmpStr + " " + FieldsToValues(Cand.Vat);
                if(Map.ContainsKey(CmpStr))
                        Remove.Add((int)Map[CmpStr]);
                Map[CmpStr] = i;
            }
            List<HypClass> NewHyps = new List<HypClass>();
            for(int i = 0; i < Hyp.Count; i++)
                    {
                if(Remove.Contains(i))
                    continue;
                NewHyps.Add(Hyp[i]);
            }
            Hyp = NewHyps;
        }

        // Compairing each pair of Hyps
        private void SortHyps(PageItem Line, Hashtable Connectivity, int[] ILog, int[] ValProb, Hashtable Trio, DateTime TimeOut)
        {
            // Fills a table with every pairwise full comparison, storing the negated result for
            // the swapped pair, then sorts with HypCompare over that table. n hypotheses cost
            // n(n-1)/2 comparisons, 6 for 4. Past the deadline the method returns before sorting,
            // leaving Hyps in its earlier order.
            int cnt = Hyps.Count;
            if(cnt < 2)
                return;
            Dictionary<HypPairStruct, int> CmpTable = new Dictionary<HypPairStruct, int>();
            for(int i = 0; i < cnt; i++)
                    {
                for(int j = i + 1; j < cnt; j++)
                        {
                    HypPairStruct Tmp = new HypPairStruct();
                    Tmp.Hyp0 = Hyps[i];
                    Tmp.Hyp1 = Hyps[j];
                    if((modDebug.gDebug & 4) > 0)
                        modDebug.log_debug3("SortHyps", "Comparing \r\n" + Tmp.Hyp0.DebugString + " with \r\n" + Tmp.Hyp1.DebugString);
                    CmpTable[Tmp] = CompHyp(Tmp.Hyp0, Tmp.Hyp1, Line, Connectivity, ref ILog, ref ValProb, Trio, false);
                    modDebug.log_debug3("SortHyps", "Result: " + CmpTable[Tmp]);
                    HypPairStruct TmpOpp = new HypPairStruct();
                    TmpOpp.Hyp0 = Hyps[j];
                    TmpOpp.Hyp1 = Hyps[i];
                    CmpTable[TmpOpp] = -CmpTable[Tmp];
                    if(DateTime.Now > TimeOut)
                        return;
                }
            }

            HypCompare Cmp = new HypCompare(CmpTable);
            Hyps.Sort(Cmp);
        }

        /// <summary>
        /// Records the field's current value as an alternative carrying the text as read; a
        /// negative sheet index becomes 0.
        /// </summary>
        private void WriteAlternative(IField Field, string OrigText)
        {
            IValue Alt = Field.Alternatives.Create(Field.Index);
            Alt.Assign(Field.Value);
            int Sheet = Math.Max(0, Field.Value.SheetIndex);
            Alt.SetSheetRef(Sheet, (ESheetSide)Field.Value.SheetSide);
            Alt.Text = OrigText;
        }

        /// <summary>
        /// Serves three modes. Null Regions creates the column only; null Columns creates the field
        /// in Regions if needed and writes it; with both set, the field in an existing column is
        /// written. The text is the value in currency units, replaced by the read text when there
        /// is one: 1235 with CommaFactor 10000 is divided by 100 and gives "12.35".
        /// </summary>
        private void WriteIdxField(IRegions Regions, string FieldName, int Idx, IColumns Columns)
        {
            bool Init = Regions == null | Columns == null;
            bool Write = Regions != null;
            if(Init)
                CreateRegion(Columns, Regions, FieldName);
            if(Write == false)
                return;
            // 1000000 / CommaFactor is integer division, done before the conversion to double.
            double LocalComma = 1000000 / CommaFactor;
            IField Field = (IField)Regions[FieldName];
            Field.Value.Text = (Values[Idx].Value / LocalComma).ToString("F");
            string OrigText = Values[Idx].ReadText;
            if(!String.IsNullOrEmpty(OrigText))
                Field.Value.Text = OrigText;
            Values[Idx].Box.AssignTo(Field.BoundingBox);
            // Synthetic amounts have page -1, so they land on sheet 0.
            Field.SheetIndex = Math.Max(0, Values[Idx].PageNum);
            Field.SheetSide = 0;
            WriteAlternative(Field, Values[Idx].ReadText);
        }

        /// <summary>
        /// Works like WriteIdxField but writes the magnitude and never replaces it with the read
        /// text, so a discount read as -5.00 is written as 5.00.
        /// </summary>
        private void WriteIdxFieldWithAbsValue(IRegions Regions, string FieldName, int Idx, IColumns Columns)
        {
            bool Init = Regions == null | Columns == null;
            bool Write = Regions != null;
            if(Init)
                CreateRegion(Columns, Regions, FieldName);
            if(Write == false)
                return;
            double LocalComma = 1000000 / CommaFactor;
            IField Field = (IField)Regions[FieldName];
            Field.Value.Text = (Math.Abs(Values[Idx].Value) / LocalComma).ToString("F");
            Values[Idx].Box.AssignTo(Field.BoundingBox);
            Field.SheetIndex = Math.Max(0, Values[Idx].PageNum);
            Field.SheetSide = 0;
            WriteAlternative(Field, Values[Idx].ReadText);
        }

        /// <summary>
        /// Returns the list in the reverse of the CIndexValuePairComparer order, dropping positions
        /// outside Values; lists with fewer than two entries come back unchanged.
        /// </summary>
        private IntIndexList SortExtraCharges(IntIndexList Extra)
        {
            CIndexValuePairList List = new CIndexValuePairList();
            if(Extra.Count < 2)
                return Extra;
            foreach(var i in Extra)
                if(i >= 0)
                    if(i < Values.Count)
                        List.Add(i, Values[i].Value);
            List.Sort(new CIndexValuePairComparer());
            IntIndexList Ret = new IntIndexList();
            for(int i = List.Count - 1; i >= 0; i--)
                    Ret.Add(List[i].Index);
            return Ret;
        }

        /// <summary>
        /// Writes under en-US so that "F" formatting uses '.' as the decimal separator; the finally
        /// block restores the previous culture even when writing throws.
        /// </summary>
        private void WriteResultWithCulture(RID ResultRid, PageItem Line, List<HypClass> Hyp)
        {
            CultureInfo priorCulture = CultureInfo.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            try {
                WriteResult(ResultRid, Hyp);
            } finally {
                Thread.CurrentThread.CurrentCulture = priorCulture;
            }
        }

        /// <summary>
        /// Creates a field named Name in Columns, or in Regions when no columns are given, unless
        /// it already exists.
        /// </summary>
        private void CreateRegion(IColumns Columns, IRegions Regions, string Name)
        {
            if(Columns == null)
            {
                if(!Regions.ItemExists[Name])
                    Regions.Create(Name, ERegionType.ertField);
            } else if(!Columns.ItemExists[Name])
                    Columns.Create(Name, ERegionType.ertField);
        }

        /// <summary>
        /// Sum of the PosTotalNetAmount fields of all position rows in currency units; 0 when the
        /// table, the column or the rows are missing.
        /// </summary>
        private double TableSum
        {            
            get
            {
                if(TableOfPositionData == null)
                    return 0;
                if(!TableOfPositionData.Columns.ItemExists[ContextBase.gFieldMapping.PosTotalNetAmount])
                    return 0;
                IRows TableRows = this.TableOfPositionData.Rows;
                if(TableRows == null)
                    return 0;
                double Sum = 0;
                foreach(IRow Row in TableRows)
                {
                    IField Val = (IField)Row.Regions[ContextBase.gFieldMapping.PosTotalNetAmount];
                    double Add = modBase.tDblVal(Val.Value.Text);
                    Sum = Sum + Add;
                }
                return Sum;
            }
        }

        /// <summary>
        /// Writes the first hypothesis into the result's own regions, then one HYPOTHESES row per
        /// hypothesis for at most three, each holding a one-row HYPOTHESE table. An empty list
        /// writes nothing.
        /// </summary>
        private void WriteResult(RID ResultRid, List<HypClass> Hyp)
        {
            if(Hyp.Count == 0)
                return;
            // Write best hypothesis as RID fields
            try {
                Logger.Log("Selecting best result for net, vat and gross amounts: " + Hyp[0].DebugString);
                // A failure here propagates, while failures for single table rows below are only
                // logged.
                CreateResult(ResultRid.Regions, Hyp[0], null);
            } catch(Exception ex) { string Tmp = ex.Message; throw; }

            // Write all hypotheses as a RID table
            ResultRid.Regions.Create("HYPOTHESES", ERegionType.ertTable);
            ITable HypTable = (ITable)ResultRid.Regions["HYPOTHESES"];
            HypTable.Columns.Create("HYPOTHESE", ERegionType.ertTable);
            for(int j = 0; j < Hyp.Count; j++)
                    {
                try {
                    HypClass xHyp = Hyp[j];
                    // Columns are created first, then one row, then the row's fields are filled.
                    IRow HypRow = HypTable.Rows.Create(-1);
                    ITable Hypothesis = (ITable)HypRow.Regions["HYPOTHESE"];
                    CreateResult(null, xHyp, Hypothesis.Columns);
                    Hypothesis.Rows.Create(-1);
                    CreateResult(Hypothesis.Rows[0].Regions, xHyp, Hypothesis.Columns);
                    // Stops after the third hypothesis.
                    if(j >= 2)
                        return;
                } catch(Exception ex) { modDebug.log_debug3("Footer::WriteResult", "Error " + ex.Message + " with hyp " + j); }
            }
        }

        /// <summary>
        /// Divides by 1024 once and switches the unit name when Value is at least 1024: 5000
        /// becomes 4.
        /// </summary>
        private void AdjustUnit(ref long Value, ref string OldUnit, string NewUnit)
        {
            if(Value < 1024)
                return;
            Value = Value / 1024;
            OldUnit = NewUnit;
        }

        /// <summary>
        /// Probes memory by allocating nine arrays of 100 to 900 bytes. An OutOfMemoryException
        /// yields true after the arrays are released and collection is forced through
        /// Externals.ClearGC.
        /// </summary>
        private bool OutOfMemory
        {
            get
            {
                List<byte[]> chunks = null;
                bool Out = false;
                try {
                    chunks = new List<byte[]>();
                    try {
                        for(int i = 1; i < 10; i++)
                            chunks.Add(new byte[i * 100]);

                    } catch (OutOfMemoryException myEx)
                        {
                        Out = true;
                        if(chunks != null)
                            {
                            chunks.Clear();
                            chunks = null;
                        }
                        Externals.ClearGC();
                        string msg = myEx.Source;
                    }
                } catch (OutOfMemoryException myEx)
                    {
                    Out = true;
                    if(chunks == null)
                        return true;
                    chunks.Clear();
                    Externals.ClearGC();
                    string msg = myEx.Source;
                    chunks = null;
                }
                chunks = null;
                return Out;
            }
        }

        /// <summary>
        /// TimeOut is an absolute CPU time for this process. Exceeding it, or failing the memory
        /// probe, logs an error and returns the negation of what log_error returns; otherwise the
        /// result is false.
        /// </summary>
        private bool ViolatedRuntimeConstraint(double TimeOut)
        {
            if(CurrentProcess.UserProcessorTime.TotalSeconds > TimeOut)
                    return !modDebug.log_error("ViolatedRuntimeConstraint", "Footer search reached timeout limit");
            else if(OutOfMemory == true)
                return !modDebug.log_error("ViolatedRuntimeConstraint", "Insufficient Memory for footer search.");
            return false;
        }

        /// <summary>
        /// Treats NetCand as a net amount at TestVAT percent: net 10000 at 19 gives VAT 1900 and
        /// gross 11900. The VAT must exceed the tolerance; it and the gross are matched within ±Eps
        /// through InvEps, and at least one of them must be found. Every found VAT value pairs with
        /// every found gross value, and a gross not found is taken as computed.
        /// </summary>
        private void MapNetto(long NetCand, double TestVAT, VATTripleList VATTriples)
        {
            // The rate is converted from percent to a fraction.
            TestVAT /= 100d;
            long VatCand = Convert.ToInt64(Math.Round(NetCand * TestVAT, MidpointRounding.AwayFromZero));
            HashSet<long> VatVals = new HashSet<long>();
            if(Math.Abs(VatCand) <= Tolerance)
                return;
            if(InvEps.ContainsKey(VatCand))
            {
                foreach(int Idx in InvEps[VatCand])
                    VatVals.Add(Values[Idx].Value);
            } else
                VatVals.Add(VatCand);
            long GrossCand = NetCand + VatCand;
            HashSet<long> GrossVals = new HashSet<long>();
            if(InvEps.ContainsKey(GrossCand))
            {
                foreach(int Idx in InvEps[GrossCand])
                    GrossVals.Add(Values[Idx].Value);
            }
            // The hit weights 1, 2, 4 and 8 tell near and exact matches apart, but only whether
            // their sum is 0 is tested.
            int VatHit = 0;
            if(InvVal.ContainsKey(VatCand))
                VatHit = 2;
            else if(InvEps.ContainsKey(VatCand))
                VatHit = 1;
            int GrossHit = 0;
            if(InvVal.ContainsKey(GrossCand))
                GrossHit = 8;
            else if(InvEps.ContainsKey(GrossCand))
                GrossHit = 4;
            if(VatHit + GrossHit == 0)
                return;
            if(GrossVals.Count == 0)
                GrossVals.Add(GrossCand);
            // VATTripleList.Add creates synthetic amounts for values that are not stored yet.
            foreach(long VatVal in VatVals)
                foreach(long GrossVal in GrossVals)
                    VATTriples.Add(NetCand, VatVal, GrossVal);
        }

        /// <summary>
        /// Treats GrossCand as a gross amount, with net = gross / (1 + rate) and VAT = gross * rate
        /// / (1 + rate). If the computed net is near an existing amount, nothing is added here.
        /// Otherwise the VAT must be near a stored amount, and for each such VAT the net is gross
        /// minus that VAT: 11900 at 19% with a read VAT of 1900 gives net 10000.
        /// </summary>
        private void MapGross(long GrossCand, double TestVAT, VATTripleList VATTriples)
        {
            TestVAT /= 100d;
            long NetCand = Convert.ToInt64(Math.Round(GrossCand / (1d + TestVAT), MidpointRounding.AwayFromZero));
            if(InvEps.ContainsKey(NetCand))
                return;
            if(Math.Abs(NetCand) <= Tolerance)
                return;
            long VatCand = Convert.ToInt64(Math.Round(GrossCand * TestVAT / (1d + TestVAT), MidpointRounding.AwayFromZero));
            if(!InvEps.ContainsKey(VatCand))
                return;
            List<int> VatIdxs = InvEps[VatCand].ToList();
            foreach(int VatIdx in VatIdxs)
            {
                long VatVal = Values[VatIdx].Value;
                NetCand = GrossCand - VatVal;
                VATTriples.Add(NetCand, VatVal, GrossCand);
            }
        }

        /// <summary>
        /// Rate 0 builds no triples; each other rate gets one VATTripleList, created on first use.
        /// </summary>
        private void BuildVatTriples(Footer Footer, double TestVAT, Dictionary<double, VATTripleList> VatTriples)
        {
            if(TestVAT == 0)
                return;
            if(!VatTriples.ContainsKey(TestVAT))
                VatTriples.Add(TestVAT, new VATTripleList(Footer));
            BuildVatTriples(TestVAT, VatTriples[TestVAT]);
        }

        /// <summary>
        /// Tries every distinct stored value as a net and as a gross. Count is fixed before the
        /// loop, so it runs once per key present at the start even though triples add keys through
        /// FillValue.
        /// </summary>
        private void BuildVatTriples(double TestVAT, VATTripleList VatTriples)
        {
            if(TestVAT == 0)
                return;
            int Count = InvVal.Count;
            for(int Idx = 0; Idx < Count; Idx++)
            {
                try {
                    long Cand = InvVal.Keys.ElementAt(Idx);
                    if(Math.Abs(Cand) <= Tolerance)
                        continue;
                    MapNetto(Cand, TestVAT, VatTriples);
                    MapGross(Cand, TestVAT, VatTriples);
                } catch(Exception ex) { string Tmp = ex.Message; throw; }
            }
        }

        /// <summary>
        /// Positions that appear in no triple of any rate, in ascending order.
        /// </summary>
        private List<int> GetUnusedFromTriples(Dictionary<double, VATTripleList> VATTriples)
        {
            List<int> Unused = new List<int>();
            for(int Idx = 0; Idx < Values.Count; Idx++)
                Unused.Add(Idx);
            foreach(VATTripleList Triples in VATTriples.Values)
            {
                foreach(VATTripleClass Triple in Triples)
                {
                    if(Unused.Contains(Triple.GrossIdx))
                        Unused.Remove(Triple.GrossIdx);
                    if(Unused.Contains(Triple.NetIdx))
                        Unused.Remove(Triple.NetIdx);
                    if(Unused.Contains(Triple.VatIdx))
                        Unused.Remove(Triple.VatIdx);
                }
            }
            return Unused;
        }

        // Combines gross amounts of the VAT triples into candidate totals
        private SortedDictionary<StringList, ComparableIntSet> FiberSum(Dictionary<double, VATTripleList> VatTriples)
        {
            // Builds candidate totals from combinations of triples, at most one triple per rate. A
            // key is a StringList of "rate position" parts such as "19 42"; Sums holds the
            // combined gross value and UsedIdx the positions used. Each combination whose sum is
            // near a stored amount maps to the positions that can be its total.
            SortedDictionary<StringList, ComparableIntSet> Result = new SortedDictionary<StringList, ComparableIntSet>();
            Dictionary<StringList, long> Sums = new Dictionary<StringList, long>();
            Dictionary<StringList, HashSet<int>> UsedIdx = new Dictionary<StringList, HashSet<int>>();
            char Separator = ' ';
            // Past a million combinations the method returns Result, which is still empty at that
            // point, so BuildHyps finds no totals.
            int MaxCombinations = 1000000;
            try {
                foreach(double Vat in VatTriples.Keys)
                {
                    if(VatTriples[Vat].Count == 0)
                        continue;
                    VATTripleList Triples = VatTriples[Vat];
                    // The combinations known before this rate are extended by one triple of this
                    // rate whose three positions are distinct and unused; then each triple alone
                    // starts a new combination.
                    StringList[] Known = new StringList[Sums.Count];
                    Sums.Keys.CopyTo(Known, 0);
                    foreach(StringList Key in Known)
                    {
                        foreach(VATTripleClass Triple in Triples)
                        {
                            if(Triple.GrossVal == 0)
                                continue;
                            StringList NewKey = new StringList(Key) { Vat.ToString() + Separator.ToString() + Triple.GrossIdx.ToString() };
                            int OldCount = UsedIdx[Key].Count;
                            HashSet<int> NewIdx = new HashSet<int>(UsedIdx[Key]);
                            NewIdx.Add(Triple.NetIdx);
                            NewIdx.Add(Triple.VatIdx);
                            NewIdx.Add(Triple.GrossIdx);
                            // All three positions must be new to the combination, so that no
                            // amount is counted twice.
                            if(NewIdx.Count != OldCount + 3)
                                continue;
                            Sums[NewKey] = Sums[Key] + Triple.GrossVal;
                            UsedIdx[NewKey] = NewIdx;
                            if(Sums.Count > MaxCombinations)
                                return Result;
                        }
                    }
                    foreach(VATTripleClass Triple in Triples)
                    {
                        if(Triple.GrossIdx < 0)
                            continue;
                        if(Triple.GrossIdx >= Values.Count)
                            continue;
                        if(Triple.GrossVal == 0)
                            continue;
                        HashSet<int> NewIdx = new HashSet<int>();
                        NewIdx.Add(Triple.GrossIdx);
                        NewIdx.Add(Triple.NetIdx);
                        NewIdx.Add(Triple.VatIdx);
                        if(NewIdx.Count < 3)
                            continue;
                        StringList NewKey = new StringList { Vat.ToString() + Separator.ToString() + Triple.GrossIdx.ToString() };
                        Sums[NewKey] = Triple.GrossVal;
                        UsedIdx[NewKey] = NewIdx;
                        if(Sums.Count > MaxCombinations)
                            return Result;
                    }
                }

                bool HasTriples = false;
                if(Sums != null)
                    if(Sums.Count > 0)
                        HasTriples = true;
                // Zero-tax amounts enter only when rate 0 is configured.
                if(VATs.Contains(0d))
                {
                    if(!HasTriples)
                    {
                        // Without any VAT triple the totals are searched among sums of the amounts
                        List<int> AllIdx = new List<int>();
                        for(int Idx = 0; Idx < Values.Count; Idx++)
                            AllIdx.Add(Idx);
                        // Without triples, subset sums of the amounts that equal a stored value
                        // become the candidates. Sums made of several amounts, or occurring more
                        // than once, are preferred, and Threshold is the last such sum in
                        // enumeration order; other sums are added only when larger. If nothing
                        // qualifies, all existing sums are used.
                        Dictionary<long, List<List<int>>> Candidates = ExtraSum(AllIdx);
                        Dictionary<long, List<List<int>>> Existing = new Dictionary<long, List<List<int>>>();
                        foreach(long Sum in Candidates.Keys)
                            if(InvVal.ContainsKey(Sum))
                                Existing.Add(Sum, Candidates[Sum]);
                        Candidates = new Dictionary<long, List<List<int>>>();
                        long Threshold = 0;
                        foreach(long Sum in Existing.Keys)
                        {
                            bool MultiSummand = false;
                            bool MultiOccurrence = InvVal[Sum].Count > 1;
                            foreach(List<int> Summands in Existing[Sum])
                            {
                                if(Summands.Count < 2)
                                    continue;
                                MultiSummand = true;
                                break;
                            }
                            if(MultiSummand | MultiOccurrence)
                            {
                                Candidates.Add(Sum, Existing[Sum]);
                                Threshold = Sum;
                            }
                        }
                        if(Threshold > 0)
                        {
                            foreach(long Sum in Existing.Keys)
                            {
                                bool MultiSummand = false;
                                bool MultiOccurrence = InvVal[Sum].Count > 1;
                                foreach(List<int> Summands in Existing[Sum])
                                {
                                    if(Summands.Count < 2)
                                        continue;
                                    MultiSummand = true;
                                    break;
                                }
                                if(MultiSummand | MultiOccurrence)
                                    continue;
                                if(Sum > Threshold)
                                    Candidates.Add(Sum, Existing[Sum]);
                            }
                        }
                        if(Candidates.Count == 0)
                            Candidates = Existing;
                        if(Candidates.Count == 0)
                            return Result;
                        // Each position holding a candidate sum becomes a one-part key "0
                        // position".
                        foreach(long Sum in Candidates.Keys)
                        {
                            foreach(int Idx in InvVal[Sum])
                            {
                                StringList NewKey = new StringList { "0 " + Idx.ToString() };
                                Sums[NewKey] = Sum;
                                if(Sums.Count > MaxCombinations)
                                    return Result;
                            }
                        }
                    } else {
                        // Unused amounts may be zero tax summands
                        StringList[] Known = new StringList[Sums.Count];
                        // With triples, every combination is extended by each single unused amount
                        // above the tolerance as a zero-tax summand; the new key's used set holds
                        // only that amount.
                        Sums.Keys.CopyTo(Known, 0);
                        foreach(StringList Key in Known)
                        {
                            List<int> Unused = new List<int>();
                            for(int Idx = 0; Idx < Values.Count; Idx++)
                                if(!UsedIdx[Key].Contains(Idx))
                                    Unused.Add(Idx);
                            foreach(int Idx in Unused)
                            {
                                long Val = Values[Idx].Value;
                                if(Math.Abs(Val) <= Tolerance)
                                    continue;
                                StringList NewKey = new StringList(Key) { "0 " + Idx.ToString() };
                                Sums[NewKey] = Sums[Key] + Val;
                                UsedIdx[NewKey] = new HashSet<int>();
                                UsedIdx[NewKey].Add(Idx);
                                if(Sums.Count > MaxCombinations)
                                    return Result;
                            }
                        }
                    }
                }

                // Validates each combination: its sum must be near a stored amount, its parts must
                // name distinct positions, and no part may be the negation of another. Since -0
                // equals 0, a zero summand also fails.
                foreach(StringList Key in Sums.Keys)
                {
                    if(!InvEps.ContainsKey(Sums[Key]))
                        continue;
                    HashSet<string> SummandIdx = new HashSet<string>();
                    foreach(string Part in Key)
                        SummandIdx.Add(Part.Split(Separator)[1]);
                    if(Key.Count != SummandIdx.Count)
                        continue;
                    bool Consistent = true;
                    HashSet<long> SeenVals = new HashSet<long>();
                    foreach(string Part in SummandIdx)
                    {
                        long Val = Values[Convert.ToInt32(Part)].Value;
                        SeenVals.Add(Val);
                        if(SeenVals.Contains(-Val))
                        {
                            Consistent = false;
                            break;
                        }
                    }
                    if(!Consistent)
                        continue;
                    // For triple-based combinations, at least one summand or one matching total
                    // position must lie in the combination's used set.
                    if(HasTriples)
                    {
                        bool Overlap = false;
                        List<int> Unused = new List<int>();
                        for(int Idx = 0; Idx < Values.Count; Idx++)
                            if(!UsedIdx[Key].Contains(Idx))
                                Unused.Add(Idx);
                        foreach(string Part in SummandIdx)
                        {
                            if(Unused.Contains(int.Parse(Part)))
                                continue;
                            Overlap = true;
                            break;
                        }
                        if(!Overlap)
                        {
                            foreach(int Idx in InvEps[Sums[Key]])
                            {
                                if(Unused.Contains(Idx))
                                    continue;
                                Overlap = true;
                                break;
                            }
                        }
                        if(!Overlap)
                            continue;
                    }
                    modDebug.log_debug3("FiberSum::", "Building summands for sum " + Sums[Key]);
                    if(!Result.ContainsKey(Key))
                        Result[Key] = new ComparableIntSet();
                    // A single part is its own total, the gross of that triple. For several parts,
                    // the totals are all positions near the sum that are not summands.
                    // Combinations left without a total are removed.
                    if(Key.Count == 1)
                    {
                        Result[Key] = new ComparableIntSet();
                        foreach(string Part in SummandIdx)
                        {
                            Result[Key].Add(Convert.ToInt32(Part));
                            modDebug.log_debug3("FiberSum::", "Adding summand summand " + Values[Convert.ToInt32(Part)].Value + " (" + Part + ")");
                        }
                    } else {
                        foreach(int Idx in InvEps[Sums[Key]])
                        {
                            if(SummandIdx.Contains(Idx.ToString()))
                                continue;
                            modDebug.log_debug3("FiberSum::", "Adding summand summand " + Values[Idx].Value + " (" + Idx + ")");
                            Result[Key].Add(Idx);
                        }
                    }
                    if(Result[Key].Count == 0)
                        Result.Remove(Key);
                }
            } catch(Exception ex) { string Tmp = ex.Message; throw; }
            return Result;
        }

        // Dropping totals whose summands are part of another total
        private void RemoveSubSums(SortedDictionary<StringList, ComparableIntSet> Total)
        {
            // Drops every combination whose parts all occur in another one, keeping the larger. A
            // single part inside a two-part combination survives when the other part is a zero-tax
            // "0 ..." part, so {"19 4"} and {"19 4", "0 7"} both stay, while {"19 4"} inside {"19
            // 4", "7 9"} goes. Removals are collected and applied after the scan.
            HashSet<StringList> Remove = new HashSet<StringList>();
            foreach(StringList Outer in Total.Keys)
            {
                if(Remove.Contains(Outer))
                    continue;
                foreach(StringList Inner in Total.Keys)
                {
                    if(Remove.Contains(Inner))
                        continue;
                    if(ReferenceEquals(Outer, Inner))
                        continue;
                    bool OuterInInner = true;
                    foreach(string Part in Outer)
                    {
                        if(Inner.Contains(Part))
                            continue;
                        OuterInInner = false;
                        break;
                    }
                    if(OuterInInner)
                    {
                        bool Drop = true;
                        // SharedPos finds which of the two parts equals the single part; the other
                        // one is tested for the zero-tax prefix.
                        if(Inner.Count == 2)
                            if(Outer.Count == 1)
                            {
                                int SharedPos = 0;
                                if(Inner[0] != Outer[0])
                                    SharedPos = 1;
                                int OtherPos = 1 - SharedPos;
                                if(Inner[OtherPos].StartsWith("0 "))
                                    Drop = false;
                            }
                        if(Drop)
                        {
                            Remove.Add(Outer);
                            break;
                        }
                    }
                    bool InnerInOuter = true;
                    foreach(string Part in Inner)
                    {
                        if(Outer.Contains(Part))
                            continue;
                        InnerInOuter = false;
                        break;
                    }
                    if(InnerInOuter)
                    {
                        bool Drop = true;
                        if(Outer.Count == 2)
                            if(Inner.Count == 1)
                            {
                                int SharedPos = 0;
                                if(Inner[0] != Outer[0])
                                    SharedPos = 1;
                                int OtherPos = 1 - SharedPos;
                                if(Outer[OtherPos].StartsWith("0 "))
                                    Drop = false;
                            }
                        if(Drop)
                            Remove.Add(Inner);
                    }
                }
            }
            foreach(StringList Key in Remove)
                Total.Remove(Key);
        }

        /// <summary>
        /// For each summand of a total, lists the triples that can supply it. A rated summand takes
        /// every triple of that rate with the same gross position whose net differs from its gross.
        /// A zero-tax summand builds one triple with the zero amount as VAT; its net is another
        /// position with the same value, or else the position FillValue returns, which may be the
        /// gross itself.
        /// </summary>
        private Dictionary<double, List<VATTripleClass>> BuildTripleAlternatives(ComparableIntSet TotalIdxList, StringList TotalSummands, Dictionary<double, VATTripleList> VATTriples)
        {
            Dictionary<double, List<VATTripleClass>> Result = new Dictionary<double, List<VATTripleClass>>();
            foreach(string Summand in TotalSummands)
            {
                string[] Parts = Summand.Split(' ');
                double Vat = modBase.tDblVal(Parts[0]);
                int GrossIdx = Convert.ToInt32(Parts[1]);
                // Add throws when two summands carry the same rate.
                Result.Add(Vat, new List<VATTripleClass>());
                if(VATTriples.ContainsKey(Vat))
                {
                    foreach(VATTripleClass Triple in VATTriples[Vat])
                        if(Triple.GrossIdx == GrossIdx)
                            if(Triple.GrossIdx != Triple.NetIdx)
                                Result[Vat].Add(Triple);
                } else {
                    // Unused gathers positions outside the triples chosen so far; with no earlier
                    // triples it stays empty.
                    List<int> Unused = new List<int>();
                    for(int Idx = 0; Idx < Values.Count; Idx++)
                        foreach(double Key in Result.Keys)
                            foreach(VATTripleClass Triple in Result[Key])
                                if(Idx != Triple.NetIdx)
                                    if(Idx != Triple.VatIdx)
                                        if(Idx != Triple.GrossIdx)
                                            Unused.Add(Idx);
                    long GrossVal = Values[GrossIdx].Value;
                    bool Found = false;
                    foreach(int Idx in Unused)
                    {
                        if(Values[Idx].Value != GrossVal)
                            continue;
                        if(Idx == GrossIdx)
                            continue;
                        // InvVal[0] exists because ProcessDocument calls FillValue(0) after each
                        // rebuild.
                        VATTripleClass ZeroTriple = new VATTripleClass(this, Idx, InvVal[0][0], GrossIdx);
                        if(!Result.ContainsKey(0d))
                            Result.Add(0d, new List<VATTripleClass>());
                        Result[0d].Add(ZeroTriple);
                        Found = true;
                        break;
                    }
                    if(!Found)
                        if(TotalSummands.Count > 0)
                        {
                            if(!Result.ContainsKey(0d))
                                Result.Add(0d, new List<VATTripleClass>());
                            int NetIdx = FillValue(GrossVal);
                            VATTripleClass ZeroTriple = new VATTripleClass(this, NetIdx, InvVal[0][0], GrossIdx);
                            Result[0d].Add(ZeroTriple);
                        }
                }
            }
            return Result;
        }

        /// <summary>
        /// Builds all net/VAT/gross triples, combines them into candidate totals, and for each
        /// total position enumerates one triple choice per rate. Each hypothesis passing
        /// CheckHypConstraints is appended and pruned with CheckHyp at once. Returns false when no
        /// total exists or the CPU limit or memory probe fails, and true otherwise.
        /// </summary>
        private bool BuildHyps(PageItem pLine, Hashtable Connectivity, CFreeText CFt)
        {
            modDebug.log_debug3("BuildHyps", "Find corresponding gross-, net- and vatamounts");
            Dictionary<double, VATTripleList> VatTriples = new Dictionary<double, VATTripleList>();
            foreach(double Vat in VATs)
                BuildVatTriples(this, Vat, VatTriples);
            modDebug.log_debug3("BuildHyps", "Build fiber sum");
            // Candidate totals, keyed by combinations of "rate position" parts.
            SortedDictionary<StringList, ComparableIntSet> Totals = FiberSum(VatTriples);
            if(Totals.Count == 0)
                return false;
            // Subsumed combinations are dropped before any hypothesis is built.
            RemoveSubSums(Totals);
            int[] ILog = null;
            int[] ValProb = null;
            Hashtable Trio = new Hashtable();
            // The CPU limit is absolute: current user time plus one day, or plus TimeOutSeconds
            // when timeouts are on.
            double CpuLimit = CurrentProcess.UserProcessorTime.TotalSeconds + 86400d;
            if(UseTimeOut)
                CpuLimit = CurrentProcess.UserProcessorTime.TotalSeconds + TimeOutSeconds;
            modDebug.log_debug3("BuildHyps", "Start building hypothesis");
            Logger.Log("Starting with " + Totals.Count.ToString() + " possible invoice total amounts.");
            foreach(StringList TotalSummands in Totals.Keys)
            {
                try {
                    if(ViolatedRuntimeConstraint(CpuLimit))
                        return false;
                    modDebug.log_debug3("BuildHyps", "Use " + TotalSummands.Count + " TotalSummand");
                    Externals.ClearGC();
                    // Alternatives maps each rate of the combination to the triples that may
                    // supply it.
                    Dictionary<double, List<VATTripleClass>> Alternatives = BuildTripleAlternatives(Totals[TotalSummands], TotalSummands, VatTriples);
                    HashSet<int> TotalIdxs = Totals[TotalSummands];
                    foreach(int SumIdx in TotalIdxs)
                    {
                        if(ViolatedRuntimeConstraint(CpuLimit))
                            return false;
                        // Rates without any triple are removed from Alternatives, which persists
                        // across the total's positions. Combinations is the product of the
                        // remaining list sizes, 2 × 3 = 6 for two rates with 2 and 3 triples.
                        long Combinations = 1;
                        double[] Taxes = Alternatives.Keys.ToArray();
                        foreach(double Tax in Taxes)
                        {
                            List<VATTripleClass> Triples = Alternatives[Tax];
                            if(Triples.Count == 0)
                                Alternatives.Remove(Tax);
                            else
                                Combinations *= Triples.Count;
                        }
                        Logger.Log("BuildHyps - Use TotalSum " + Values[SumIdx].Text + " with " + Combinations.ToString() + " possible build alternatives.");
                        modDebug.log_debug3("BuildHyps", "Use TotalSum " + Values[SumIdx].Text + " with " + Combinations.ToString() + " possible build alternatives.");
                        // The loop uses CurrentPermutation[Pos] as the triple index for the Pos-th
                        // rate and goes on while Decrease returns true.
                        CPermutationIndex Permutation = new CPermutationIndex();
                        Permutation.Init(Alternatives);
                        bool More = true;
                        while(More)
                        {
                            try {
                                DoubleIndexList TaxList = new DoubleIndexList();
                                IntIndexList Gross = new IntIndexList();
                                IntIndexList Netto = new IntIndexList();
                                IntIndexList Vat = new IntIndexList();
                                int TaxCount = Alternatives.Count;
                                for(int Pos = 0; Pos < TaxCount; Pos++)
                                {
                                    double TaxKey = Alternatives.Keys.ElementAt(Pos);
                                    TaxList.Add(TaxKey);
                                    VATTripleClass Triple = Alternatives[TaxKey][Permutation.CurrentPermutation[Pos]];
                                    Gross.Add(Triple.GrossIdx);
                                    Netto.Add(Triple.NetIdx);
                                    Vat.Add(Triple.VatIdx);
                                }
                                // Row i of the hypothesis holds rate i with its gross, net and VAT
                                // positions.
                                HypClass Hyp = new HypClass(SumIdx, TaxList, Gross, Netto, Vat, Values);
                                if(CheckHypConstraints(Hyp, CFt))
                                {
                                    Hyps.Add(Hyp);
                                    Logger.Log("BuildHyps - building " + Hyp.DebugString);
                                    modDebug.log_debug3("BuildHyps", "CheckHyp");
                                    // Pruning right after each addition compares the newcomer with
                                    // every kept hypothesis.
                                    CheckHyp(Hyps, pLine, DocVal, Connectivity, ref ILog, ref ValProb, Trio);
                                }
                                More = Permutation.Decrease();
                            } catch(Exception ex) { string Tmp = ex.Message; throw; }
                        }
                    }
                } catch(Exception ex) { string Tmp = ex.Message; throw; }
            }
            return true;
        }

        /// <summary>
        /// Largest VAT magnitude in the best hypothesis; ProcessDocument's loop keeps running while
        /// this returns 0. No hypotheses give 0, and a highest rate of about zero gives 1. A single
        /// row with zero VAT is checked against the table before 0 is accepted.
        /// </summary>
        private long MaxVat(double MaxPossibleVAT)
        {
            if(Hyps.Count == 0)
                return 0;
            // With the highest configured rate near zero no VAT amount can exist, so 1 ends the
            // search.
            if(MaxPossibleVAT < 0.000001)
                return 1;
            // Only the VAT list of the first hypothesis is inspected.
            IntIndexList Vat = Hyps[0].Vat;
            long Val = 0;
            foreach(int Item in Vat)
                {
                if(Item >= Values.Count)
                    continue;
                if(Item < 0)
                    continue;
                long add = Values[Item].Value;
                if(Math.Abs(add) > Val)
                    Val = Math.Abs(add);
            }
            // A single zero VAT is accepted only after the net is compared with the table.
            if(Val == 0)
                if(Vat.Count == 1)
                {
                    double otherVal;
                    long otherVal_lng;
                    // Values times CommaFactor / 1000000 gives currency units. When the net equals
                    // the table sum within the tolerance, the table's last row is inspected, and a
                    // single price or quantity equal to a configured rate returns 0 so that
                    // another table line is tried.
                    if(Math.Abs((Values[Hyps[0].Netto[0]].Value * CommaFactor) / 1000000.0 - TableSum) < Tolerance * 1.0 / ToleranceFactor)
                    {
                        if(TableOfPositionData.Rows.Count == 0)
                            return 1;
                        IRow LastRow = TableOfPositionData.Rows[TableOfPositionData.Rows.Count - 1];
                        IField Sum = (IField)LastRow.Regions[ContextBase.gFieldMapping.PosSinglePrice];
                        if(Sum == null)
                            return 1;
                        double TestVal;
                        if(!Double.TryParse(Sum.Value.Text, NumberStyles.Any, CultureInfo.InvariantCulture, out TestVal))
                            return 1;
                        if(VATs.Contains(TestVal))
                            return 0;
                        Sum = (IField)LastRow.Regions[ContextBase.gFieldMapping.PosQuantity];
                        if(Sum == null)
                            return 1;
                        if(!Double.TryParse(Sum.Value.Text, NumberStyles.Any, CultureInfo.InvariantCulture, out TestVal))
                            return 1;
                        if(VATs.Contains(TestVal))
                            return 0;
                        return 1;
                    }
                    // Otherwise, if the table sum on the tolerance grid is a stored value, the
                    // last row's net amount is tested as a VAT line. Table sum 119.00 and last row
                    // 19.00 with factor 100 give 11900 - 1900 = 10000, whose 19% is 1900, so 0 is
                    // returned.
                    otherVal = TableSum;
                    otherVal = otherVal * ToleranceFactor;
                    otherVal = Math.Round(otherVal, MidpointRounding.AwayFromZero);
                    otherVal_lng = Convert.ToInt64(otherVal);
                    if(InvVal.ContainsKey(otherVal_lng))
                    {
                        if(TableOfPositionData.Rows.Count == 0)
                            return 1;
                        IRow LastRow = TableOfPositionData.Rows[TableOfPositionData.Rows.Count - 1];
                        IField Sum = (IField)LastRow.Regions[ContextBase.gFieldMapping.PosTotalNetAmount];
                        if(Sum == null)
                            return 1;
                        string T = Sum.Value.Text;
                        if(String.IsNullOrEmpty(T))
                            return 1;
                        double TestVal = 0;
                        if(!Double.TryParse(T, NumberStyles.Any, CultureInfo.InvariantCulture, out TestVal))
                            return 1;
                        TestVal = TestVal * ToleranceFactor;
                        TestVal = Math.Round(TestVal, MidpointRounding.AwayFromZero);
                        double NetVal = otherVal_lng - TestVal;
                        foreach(double Vat0_loopVariable in VATs)
                            {
                            double Vat0 = Vat0_loopVariable;
                            double VatVal = NetVal * Vat0 / 100.0;
                            double TestDist = Math.Abs(VatVal - TestVal);
                            if(TestDist < Tolerance)
                            return 0;
                        }
                        return 1;
                    }
                }
            return Val;
        }

        /// <summary>
        /// Number of position rows on the given sheet.
        /// </summary>
        private int TableRows(int PageNum)
        {
            int Page = PageNum;
            int Rows = 0;
            foreach(IRow Row in TableOfPositionData.Rows)
                    if(Row.SheetIndex == Page)
                    Rows = Rows + 1;
            return Rows;
        }

        #region Admin Interface

        /// <summary>
        /// Builds the free text from the SuperDoc with the classifier prefix and runs the document
        /// search.
        /// </summary>
        public RID DoSearch(RID InputResult, DGraph CfgInp, SuperDoc SuperDoc)
        {
            return ProcessDocument(InputResult, CfgInp, new CFreeText(Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix)));
        }
        #endregion

        /// <summary>
        /// Entry for one document; returns ResultRID, or null when no VAT rate is configured. The
        /// loop below may run several rounds, each moving one table line into the amounts. After
        /// it, the best hypotheses may gain zero-tax rows, a separate zero-tax guess may be put in
        /// front, and the result is written.
        /// </summary>
        protected override RID ProcessDocument(RID ResInp, DGraph CfgInp, CFreeText CFt)
        {
            try
            {
                modDebug.log_debug3("ProcessDocument", "Starting Footer!");
                // Init reads gCfgInp, gRidInp and gFreeText, so it runs after the base call.
                base.ProcessDocument(ResInp, CfgInp, CFt);
                Init();

                Externals.RemoveVerifyCommentLine("Memory for footer search. The search needs");
                // Without a configured rate there is nothing to match, and null is returned
                // instead of a result.
                if(VATs.Count == 0)
                    return null;
                Hashtable Connectivity = new Hashtable();
                Hashtable Trio = new Hashtable();
                int[] ILog = null;
                int[] ValProb = null;
                PageItem DocLine = new PageItem();

                // When the CtxIntFooterValues field is being searched, its recognised items become
                // the amounts, taken from the parent document when the current one is at level 0;
                // otherwise the free text is scanned for real amounts in the known currencies.
                if(BRAROZO.X4D.Context.Internal.SearchField.IsSearched("CtxIntFooterValues"))
                {
                    SuperDoc sd = ContextEnvironment.SuperDoc;
                    if(sd.Level == 0)
                        sd = sd.Parent;

                    var recoItems = FieldFinder.FindSF2Field(sd, -1, "CtxIntFooterValues").ToList();
                    FoundAmounts = new Amounts(CFt);

                    foreach(var recoItem in recoItems)
                    {
                        FoundAmounts.Add(recoItem);
                    }
                }
                else
                    FoundAmounts = new Amounts(CFt, RegBase.Currencies, Amounts.NumberKind.RealAmounts, false);

                // Line numbers are adjusted per page before GetValues keys amounts by page and
                // line.
                for (int i = 0; i < CFt.Pages.Count; i++)
                    FoundAmounts.AdjustLineNumbers(i);

                modDebug.log_debug3("ProcessDocument", "Footer search with " + FoundAmounts.Count + " FoundAmounts");
                if(Math.Abs(Precision) > 2)
                    throw new InvalidOperationException("Invalid precision Value in configuration parameters");

                // Fresh lookups per document; GetValues appends to Values, so the list must exist
                // first.
                Values = new List<IntItem>();
                InvVal = new Dictionary<long, List<int>>();
                DocVal = new HashSet<int>();
                InvEps = new Dictionary<long, List<int>>();
                Connectivity = new Hashtable();
                Trio = new Hashtable();
                ILog = null;
                ValProb = null;
                DocLine = new PageItem();
                GetValues(CFt, DocLine, Tolerance, ToleranceFactor);
                // OutPrec starts at 7 minus the digit count of ToleranceFactor, 4 for factor 100,
                // and falls to the fewest trailing zeros of any non-zero amount; GetValues gives
                // each amount at least four.
                int OutPrec = 7 - ToleranceFactor.ToString().Length;
                for(var i = 0; i < Values.Count; i++)
                {
                    try {
                        string TempVal = Values[i].Value.ToString();
                        if(TempVal == "0")
                            continue;
                        var DiffTest = TempVal.Length - TempVal.TrimEnd(new[] { '0' }).Length;
                        OutPrec = Math.Min(OutPrec, DiffTest);
                    } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 15\r\n" + ex.StackTrace, ex); }
                }
                // Table amounts count too; a zero amount there contributes one trailing zero.
                for(var j = 0; j < DocLines.Count; j++)
                {
                    for(var k = 0; k < DocLines.ElementAt(j).Value.Count; k++)
                    {
                        try {
                            var TempVal2 = DocLines.ElementAt(j).Value[k].Value.ToString();

                            var DiffTest2 = TempVal2.Length - TempVal2.TrimEnd(new[] { '0' }).Length;

                            OutPrec = Math.Min(OutPrec, DiffTest2);
                        } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 16\r\n" + ex.StackTrace, ex); }
                    }
                }
                long TestTol = Tolerance;
                // The lower bound uses the factor's value, not its length: factor 1 forces at
                // least 4, while factor 10 or more leaves OutPrec as computed.
                OutPrec = Convert.ToInt32(Math.Max((long)OutPrec, 6 - Math.Max(2L, ToleranceFactor)));
                CommaFactor = 1;
                try {
                    // Divides every amount by 10^OutPrec; with OutPrec 4, 12350000 becomes 1235.
                    // TestTol converts the tolerance into the same units: Tolerance 5 at factor
                    // 100 gives 5 * 1000000 / 100 / 10000 = 5.
                    for(int i = 0; i < OutPrec; i++)
                        CommaFactor = CommaFactor * 10;
                    for(int i = 0; i < Values.Count; i++)
                        Values[i].Value = Values[i].Value / CommaFactor;
                    for(var j = 0; j < DocLines.Count; j++)
                        for(var k = 0; k < DocLines.ElementAt(j).Value.Count; k++)
                            DocLines.ElementAt(j).Value[k].Value = DocLines.ElementAt(j).Value[k].Value / CommaFactor;
                    TestTol = Tolerance * 1000000 / ToleranceFactor / CommaFactor;
                } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 17\r\n" + ex.StackTrace, ex); }

                IRow prevRow = null;
                IRow Row = null;
                // Walks the table from the second-last row upward, comparing each row with the one
                // below it on the same sheet and side. The walk stops when the row below has a
                // pricing unit other than "100", or "100" with a single price matching no non-zero
                // rate. Each completed step clears prevRow, so it survives only when a break
                // leaves it set; failed field lookups are swallowed.
                for(int i = TableOfPositionData.Rows.Count - 2; i >= 0; i--)
                {
                    prevRow = TableOfPositionData.Rows[i + 1];
                    Row = TableOfPositionData.Rows[i];
                    if(prevRow.SheetIndex == Row.SheetIndex)
                        if(prevRow.SheetSide == Row.SheetSide)
                        {
                            try {
                                string PricingUnit = ((IField)prevRow.Regions[ContextBase.gFieldMapping.PosPricingUnit]).Value.Text;
                                if(PricingUnit != null)
                                    if(PricingUnit.Length > 0)
                                    {
                                        if(PricingUnit != "100")
                                            break;
                                        // Pricing unit 100: go on only while the single price matches a VAT rate
                                        bool foundOne = false;
                                        for(int j = 0; j < VATs.Count; j++)
                                        {
                                            if(VATs[j] == 0)
                                                continue;
                                            double TestVal = 0;
                                            double TestVal2 = 0;
                                            string tmpTestVal = ((IField)prevRow.Regions[ContextBase.gFieldMapping.PosSinglePrice]).Value.Text;
                                            double.TryParse(tmpTestVal, NumberStyles.Any, CultureInfo.InvariantCulture, out TestVal);
                                            string tmpTestVal2 = ((IField)prevRow.Regions[ContextBase.gFieldMapping.PosSinglePrice]).Value.Text;
                                            double.TryParse(tmpTestVal2, NumberStyles.Any, CultureInfo.InvariantCulture, out TestVal2);
                                            foundOne = true;
                                            if (TestVal == VATs[j])
                                                break;
                                            if (TestVal2 == VATs[j])
                                                break;
                                            foundOne = false;
                                        }
                                        if (foundOne == false)
                                            break;
                                    }
                            } catch { };
                        }
                    prevRow = null;
                }
                // Previous counts the rounds after the first; Suspicious bounds how many rounds
                // may move table lines.
                int Previous = -1;
                int Suspicious = SuspiciousRows;
                double Max = 0;
                // Max is the highest configured rate, passed to MaxVat.
                for(int Idx = 0; Idx < VATs.Count; Idx++)
                    if(VATs[Idx] > Max)
                        Max = VATs[Idx];
                // Wall-clock deadline, one day when timeouts are off; a TIMEOUT value in seconds
                // replaces TimeOutSeconds.
                DateTime TimeOut = DateTime.Now.AddDays(1);
                if(UseTimeOut)
                {
                    TimeOut = DateTime.Now.AddSeconds(TimeOutSeconds);
                    var xTimeOut = ((IDGraph)gCfgInp).GetDescendant("TIMEOUT");
                    if(xTimeOut != null)
                        if(((IDNode)xTimeOut).Value != null)
                            TimeOut = DateTime.Now.AddSeconds(Convert.ToInt32(((IDNode)xTimeOut).Value));
                }
                bool DoOnce = true;
                // Table sum on the tolerance grid: 119.00 with factor 100 gives 11900. It is used
                // to put a matching hypothesis first.
                double lGrossFieldTable = TableSum;
                lGrossFieldTable = lGrossFieldTable * ToleranceFactor;
                lGrossFieldTable = Math.Round(lGrossFieldTable, MidpointRounding.AwayFromZero);
                long iGrossFieldTable = Convert.ToInt64(lGrossFieldTable);
                // Hyps survives between documents on the same instance, so it is emptied here.
                if(this.Hyps != null)
                    this.Hyps.Clear();

                // Repeats while the best hypothesis has no VAT amount and rounds remain. From the
                // second round on, the bottom line of the table moves into Values. The loop ends
                // instead when that line lies no lower than the row where the pricing walk
                // stopped, on that row's page, and its value divided by ToleranceFactor is no
                // configured rate. Each round rebuilds the lookups, then builds, prunes and sorts
                // hypotheses.
                while(MaxVat(Max) == 0 & Previous < Suspicious)
                {
                    try {
                        if(Previous >= 0)
                        {
                            try 
                            {
                                if (DocLines.Count == 0)
                                    break;
                                int DocLineIndex = DocLines.Keys.ElementAt(DocLines.Count - 1);
                                List<IntItem> LastLine = DocLines[DocLineIndex];
                                if (LastLine.Count > 0)
                                    if (prevRow != null)
                                        if (!(LastLine[0].Box.Bottom > prevRow.BoundingBox.Bottom))
                                            if (LastLine[0].PageNum == prevRow.SheetIndex)
                                                if (!VATs.Contains((double)LastLine[0].Value / (double)ToleranceFactor)) 
                                                    break;

                                // Inserting at the front in reverse keeps the line's own order;
                                // the sort below fixes the overall order anyway.
                                for (int j = LastLine.Count - 1; j >= 0; j--)
                                    Values.Insert(0, LastLine[j]);
                                DocLines.Remove(DocLineIndex);
                                Hyps.Clear();
                            } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 18\r\n" + ex.StackTrace, ex); }
                        }
                        Previous = Previous + 1;
                        // The bound grows with the table lines left, but falls back to
                        // SuspiciousRows when the page of the first amount holds more than one
                        // table row.
                        Suspicious = Math.Max(DocLines.Count, SuspiciousRows);
                        modDebug.log_debug3("ProcessDocument", "Footer search with " + Values.Count + " Values");
                        Logger.Log("Build footer Hyp with the following values");
                        foreach(IntItem value in Values)
                        {
                            modDebug.log_debug3("ProcessDocument", "Value = " + value.Value.ToString("D20"));
                            Logger.Log(value.Value.ToString("D20") + " at line " + value.LineNum);
                        }
                        // With no amounts left, the round builds nothing and the loop condition is
                        // tested again.
                        if(Values.Count < 1)
                            continue;
                        int Page = Values[0].PageNum;

                        if(TableRows(Page) > 1)
                            Suspicious = SuspiciousRows;
                        try {
                            // Synthetic amounts from the previous round are dropped before
                            // sorting, since their positions would not survive the rebuild.
                            Values.RemoveAll(v => v.PageNum < 0);
                            Values.Sort(new ValuePosCompare());
                            BuildInvValues(TestTol);
                            // Ensures a zero amount exists; InvVal[0][0] serves as the VAT
                            // position of zero-tax rows.
                            FillValue(0);
                        } catch(Exception ex) { throw new ApplicationException(ex.Message + "\r\nFooterException 19\r\n" + ex.StackTrace, ex); }

                        try {
                            // On failure the search is tried once more with amounts from the last
                            // two pages: trailing synthetic amounts are removed, and every amount
                            // more than one page before the last amount's page is dropped.
                            if(BuildHyps(DocLine, Connectivity, CFt) == false)
                            {
                                Hyps.Clear();
                                if(DoOnce == false)
                                {
                                    modDebug.log_debug3("BuildHyps", "Too many values or timeout, function aborted");
                                    break;
                                }
                                modDebug.log_debug3("BuildHyps", "Too many values or timeout, trying last tow pages");
                                int x = Values.Count - 1;
                                while (x > 0)
                                {
                                    if (Values[x].PageNum < 0)
                                        Values.Remove(Values[x]);
                                    else
                                        break;
                                    x--;

                                }
                                if (!(Values.Count > 0))
                                    break;
                                int pageMax = Values[x].PageNum;
                                for (int j = x; j >= 0; j--)
                                    if (pageMax - Values[j].PageNum > 1)
                                        Values.Remove(Values[j]);
                                Values.Sort(new ValuePosCompare());
                                BuildInvValues(TestTol);
                                FillValue(0);
                                if (BuildHyps(DocLine, Connectivity, CFt) == false)
                                {
                                    Hyps.Clear();
                                    modDebug.log_debug3("BuildHyps", "Too many values or timeout, function aborted");
                                    break;
                                }
                            }
                        } catch(Exception ex) { string Tmp = ex.Message; throw; }
                        try {
                            // ILog and ValProb are rebuilt for the current Values before
                            // duplicates are removed and the rest sorted.
                            PrepareLookup(ref ILog, ref ValProb);
                            RemoveDublets(ref Hyps);
                            SortHyps(DocLine, Connectivity, ILog, ValProb, Trio, TimeOut);
                        } catch(Exception ex) { string Tmp = ex.Message; throw; }

                        // Past the wall-clock deadline the loop stops, and the check after it
                        // discards the hypotheses.
                        if(DateTime.Now > TimeOut)
                        {
                            break;
                        }
                    } catch(Exception ex) { string Tmp = ex.Message; throw; }
                }
                try {

                    // After the deadline no hypothesis is written.
                    if(DateTime.Now > TimeOut)
                        this.Hyps.Clear();
                    if (this.Hyps.Count > 0)
                    {
                        // Each hypothesis without a zero-tax row is offered one more. Among subset
                        // sums of document amounts that lie near a document amount, lists of extra
                        // positions are collected that, together with the hypothesis's gross
                        // amounts, complete such a sum. The largest value among those lists
                        // becomes the new row's net and gross, and the total moves by that value.
                        foreach (var hyp in this.Hyps)
                        {
                            bool isNoTax = false;
                            foreach(var tax in hyp.Tax)
                            {
                                if(Math.Abs(tax)>0)
                                    continue;
                                isNoTax = true;
                                break;
                            }
                            if (isNoTax)
                                continue;
                            // Build out of all possibles sum candidates more    
                            // possible tuples for further usage in ValueLookup
                            List<List<int>> SummandByFibers = new List<List<int>>();
                            foreach (var summand in DocValSums.Keys)
                            {
                                if (!InvEps.ContainsKey(summand))
                                    continue;
                                var sumCands = InvEps[summand];
                                bool hit = false;
                                foreach (var sumCand in sumCands)
                                {
                                    if (DocVal.Contains(sumCand) == false)
                                        continue;
                                    hit = true;
                                    break;
                                }
                                if (hit == false)
                                    continue;
                                // brt maps each synthetic gross position to its net and VAT pair.
                                Dictionary<int, List<List<int>>> brt = new Dictionary<int, List<List<int>>>();
                                for (int gross = 0; gross < hyp.Gross.Count; gross++)
                                {
                                    int grossIdx = hyp.Gross[gross];
                                    if (DocVal.Contains(grossIdx))
                                        continue;
                                    if (brt.ContainsKey(grossIdx) == false)
                                        brt.Add(grossIdx, new List<List<int>>());
                                    List<int> nv = new List<int>();
                                    nv.Add(hyp.Netto[gross]);
                                    nv.Add(hyp.Vat[gross]);
                                    brt[grossIdx].Add(nv);
                                }
                                // Each way of forming this sum from document amounts is examined.
                                List<List<int>> sumLists = DocValSums[summand];
                                foreach (var sumList in sumLists)
                                {
                                    // Not summand itself
                                    if (sumList.Count == 1)
                                        continue;
                                    // A subset either contains every gross amount, leaving its
                                    // other members as the extra list, or its first missing gross
                                    // must be synthetic with both its net and VAT in the subset.
                                    // In that case the members outside that pair form an extra
                                    // list, unless they reuse positions of the hypothesis. Only
                                    // the first missing gross is examined.
                                    bool covered = true;
                                    foreach (var hiv in hyp.Gross)
                                    {
                                        // Summand tries to match Fiber value
                                        if (sumList.Contains(hiv))
                                            continue;
                                        if (DocVal.Contains(hiv))
                                        {
                                            covered = false;
                                            break;
                                        }
                                        // Tree will not be build by that fiber
                                        if (brt.ContainsKey(hiv) == false)
                                        {
                                            covered = false;
                                            break;
                                        }
                                        // test if fiber is a candidate to combine
                                        var vals = brt[hiv];
                                        foreach (var cmp in vals)
                                        {
                                            bool hit2 = true;
                                            List<int> cand = new List<int>();
                                            foreach (var idx in cmp)
                                                if (!sumList.Contains(idx))
                                                {
                                                    hit2 = false;
                                                    break;
                                                }
                                            if (!hit2)
                                                continue;
                                            // Add fiber part missing in summand to fiber list
                                            foreach (var idx in sumList)
                                                if (!cmp.Contains(idx))
                                                    cand.Add(idx);
                                            if (cand.Count == 0)
                                                continue;
                                            // Avoid contradictions on base amount
                                            bool newIdxUsed = false;
                                            for (int gross = 0; gross < hyp.Gross.Count; gross++)
                                            {
                                                if (cand.Contains(hyp.Gross[gross]))
                                                    newIdxUsed = true;
                                                if (cand.Contains(hyp.Netto[gross]))
                                                    newIdxUsed = true;
                                                if (cand.Contains(hyp.Vat[gross]))
                                                    newIdxUsed = true;
                                                if (newIdxUsed)
                                                    break;
                                            }
                                            if (newIdxUsed)
                                                continue;
                                            // One candidate list of extra positions.
                                            SummandByFibers.Add(cand);
                                        }
                                        covered = false;
                                        break;
                                    }
                                    if (covered == false)
                                        continue;
                                    List<int> missing = new List<int>();
                                    foreach (var miss in sumList)
                                        if (!hyp.Gross.Contains(miss))
                                            missing.Add(miss);
                                    if (missing.Count == 0)
                                        continue;
                                    SummandByFibers.Add(missing);
                                }
                            }
                            if (SummandByFibers.Count == 0)
                                continue;
                            // Keeps only the lists with the largest total value, then only the
                            // shortest of those.
                            long MaxSummandVal = 0;
                            foreach (var summList in SummandByFibers)
                            {
                                long Val = 0;
                                foreach (var idx in summList)
                                    Val += Values[idx].Value;
                                MaxSummandVal = Math.Max(MaxSummandVal, Val);
                            }
                            for (int i = SummandByFibers.Count - 1; i >= 0; i--)
                            {
                                var summList = SummandByFibers[i];
                                long Val = 0;
                                foreach (var idx in summList)
                                    Val += Values[idx].Value;
                                if (MaxSummandVal > Val)
                                    SummandByFibers.RemoveAt(i);
                            }
                            int SmallestCount = Int32.MaxValue;
                            foreach (var summList in SummandByFibers)
                            {
                                int cnt = summList.Count;
                                SmallestCount = Math.Min(SmallestCount, cnt);
                            }
                            for (int i = SummandByFibers.Count - 1; i >= 0; i--)
                            {
                                var summList = SummandByFibers[i];
                                int cnt = summList.Count;
                                if (cnt > SmallestCount)
                                    SummandByFibers.RemoveAt(i);
                            }
                            // Finds positions holding that value exactly, then within tolerance,
                            // or else creates one. With several positions the last becomes the
                            // gross and the one before it the net.
                            List<int> IdxList = new List<int>();
                            if (InvVal.ContainsKey(MaxSummandVal))
                                IdxList = InvVal[MaxSummandVal];
                            else
                                if (InvEps.ContainsKey(MaxSummandVal))
                                    IdxList = InvEps[MaxSummandVal];
                                else
                                {
                                    FillValue(MaxSummandVal);
                                    IdxList = InvVal[MaxSummandVal];
                                }
                            if (IdxList.Count == 0)
                                continue;
                            // With one position, net and gross are the same amount.
                            int idxIdx;
                            int idxMax;
                            if (IdxList.Count == 1)
                                idxIdx = idxMax = IdxList[0];
                            else
                            {
                                idxIdx = IdxList[IdxList.Count - 2];
                                idxMax = IdxList[IdxList.Count - 1];
                            }
                            // The new total is the old total plus the extra value, located the
                            // same way.
                            long val = MaxSummandVal + Values[hyp.SumIdx].Value;
                            int tSumIdx = -1;
                            if (InvVal.ContainsKey(val))
                                tSumIdx = InvVal[val][0];
                            else
                                if (InvEps.ContainsKey(val))
                                    tSumIdx = InvEps[val][0];
                                else
                                {
                                    FillValue(val);
                                    tSumIdx = InvVal[val][0];
                                }
                            // Construct Candidates based on Netto/Gross pair to new TotalSum 
                            hyp.Netto.Add(idxIdx);
                            // The hypothesis is extended in place by a rate-0 row with the zero
                            // amount as VAT, and its total moves to the new position.
                            hyp.Gross.Add(idxMax);
                            hyp.Tax.Add(0);
                            hyp.Vat.Add(InvVal[0][0]);
                            hyp.SumIdx = tSumIdx;
                            var Tmp = hyp.DebugString;
                        }
                        // Wenn wir nur ein Zero-MwSt haben und ansonsten eine gute Auswahl,
                        // ist es meistens eine Extra Gebühr.
                        // Wir suchen nach 5 Werten vor der Fussterm die als Netto-Wert in Frage kommen.
                        bool TestZero = false;
                        // When the best hypothesis is a single zero-tax row, nearby amounts are
                        // searched for a sum that is itself a stored amount. The window holds up
                        // to 10 positions starting 5 before the total, so total 20 gives positions
                        // 15 to 24.
                        if (Hyps[0].Vat.Count == 1)
                            if (Hyps[0].Tax[0] == 0)
                                TestZero = true;
                        if(TestZero == true)
                        {
                            List<int> SearchValues = new List<int>();
                            int gzero = Math.Min(Values.Count, Hyps[0].SumIdx);
                            gzero = Math.Max(gzero - 5, 0);
                            int maxID = Math.Min(Values.Count, gzero + 10);
                            for (int j = gzero; j < maxID; j++)
                                SearchValues.Add(j);
                            var lstX = ExtraSum(SearchValues);

                            // Only subset sums that exist exactly are kept.
                            var lstY = lstX.Keys.ToList<long>();
                            foreach (var lKey in lstY)
                                if (InvVal.ContainsKey(lKey) == false)
                                    lstX.Remove(lKey);

                            // Without such sums, each hypothesis's own total serves as a
                            // one-member sum.
                            if (lstX.Count == 0)
                            {
                                foreach (var Frame in Hyps)
                                {
                                    long currentVal = 0;
                                    if (Values.Count <= Frame.SumIdx)
                                        continue;
                                    currentVal = Values[Frame.SumIdx].Value;
                                    if (!lstX.ContainsKey(currentVal))
                                        lstX.Add(currentVal, new List<List<int>>());
                                    lstX[currentVal].Add(new List<int>());
                                    lstX[currentVal][0].Add(Frame.SumIdx);
                                }
                            }
                            // When still nothing is found, ResultRID is returned without any
                            // hypothesis written.
                            if (lstX.Count == 0)
                                return ResultRID;

                            // minVal ends at the last key, in map order, that is not below the
                            // running value and has a sum of at least two members.
                            long minVal = lstX.Keys.ElementAt(0);
                            bool multiHit = false;
                            foreach (var key in lstX.Keys) {

                                if (key < minVal)
                                    continue;
                                var lst = lstX[key];
                                foreach (var values in lst)
                                {
                                    if(values.Count <= 1)
                                        continue;
                                    minVal = key;
                                    multiHit = true;
                                }
                            }

                            // A sum of several amounts leads to a new single zero-tax hypothesis
                            // placed first.
                            if (multiHit)
                            {
                                DoubleIndexList coef = new DoubleIndexList();
                                IntIndexList netto = new IntIndexList();
                                IntIndexList gross = new IntIndexList();
                                IntIndexList vat = new IntIndexList();
                                IntIndexList singleton = new IntIndexList();
                                // The new hypothesis uses the last position holding minVal as
                                // total and gross, the one before it (or the same one) as net, and
                                // the zero amount as VAT.
                                var arr = InvVal[minVal];
                                var lastPos = arr.Count - 1;
                                var idxLast = arr[lastPos];
                                coef.Add(0);
                                lastPos = Math.Max(0, lastPos - 1);
                                var idxSumLast = arr[lastPos];
                                netto.Add(idxLast);
                                gross.Add(idxSumLast);
                                var zeroIdx = InvVal[0][0];
                                vat.Add(zeroIdx);

                                HypClass xHyp = new HypClass(idxLast, coef, netto, gross, vat, Values);
                                Hyps.Insert(0, xHyp);
                            }
                            else
                            { 
                                // Move the hypothesis whose total matches the line item sum to the front
                                int rowmaxId = -1;
                                // Otherwise a hypothesis whose total value equals the table sum is
                                // inserted at the front as well; it also stays at its old place.
                                for (int rowmax = 0; rowmax < Hyps.Count; rowmax++)
                                {
                                    HypClass hyp2 = Hyps[rowmax];
                                    if (Values[hyp2.SumIdx].Value != iGrossFieldTable)
                                        continue;
                                    rowmaxId = rowmax;
                                    break;
                                }
                                if (rowmaxId >= 0)
                                    Hyps.Insert(0, Hyps[rowmaxId]);
                            }
                        }
                    }
                    Logger.Log("using line item sum " + iGrossFieldTable);
                    // Writing runs under en-US so that formatted amounts use '.'.
                    WriteResultWithCulture(ResultRID, DocLine, Hyps);
                } catch(Exception ex) { string Tmp = ex.Message; throw; }
                return ResultRID;
            } catch(Exception ex) { string Tmp = ex.Message; throw; }
        }

        /// <summary>
        /// This returns every subset sum of the given indices, with the contributing index lists.
        /// The indices are first narrowed to those within 10 of the first position where the list
        /// stops counting up by one from its first entry. More than 32 indices return an empty map. Subsets holding a zero or
        /// a value and its negation are skipped. For example, 3 indices give 2^3 - 1 = 7 subsets.
        /// </summary>
        private Dictionary<long, List<List<int>>> ExtraSum(List<int> UnusedIndexes)
        {
            // start is the first index, and i becomes the value at which the run start, start + 1,
            // … breaks, or the last value of an unbroken run. For [3, 4, 5, 9], i is 6 and every
            // index within 10 of it is kept.
            int start = UnusedIndexes.Count > 0 ? UnusedIndexes[0] : 0;
            int i = -1;
            for (int k = 0; k < UnusedIndexes.Count; k++)
                if (UnusedIndexes[k] != start + k)
                {
                    i = start + k;
                    break;
                }
            int lst = 0;
            if (i < 0)
                i = start + UnusedIndexes.Count - 1;
            List<int> NewList = new List<int>();
            for (int j = 0; j < UnusedIndexes.Count; j++)
            {
                int val = Math.Abs(UnusedIndexes[j] - i);
                if (val > 10)
                    continue;
                lst++;
                NewList.Add(UnusedIndexes[j]);
            }
            UnusedIndexes = NewList;
            lst = UnusedIndexes.Count;
            // This limit keeps the 2^n enumeration bounded; the time doubles with each further
            // index.
            if (lst > 32)
            {
                Logger.Log("Too many values to calculate extra charges, extra charges are skipped!");
                return new Dictionary<long, List<List<int>>>();
            }
            Dictionary<long, List<List<int>>> ExtraElements = new Dictionary<long, List<List<int>>>();

            // Mask j selects UnusedIndexes[bit] for each set bit: for [4, 7], masks 1, 2 and 3
            // give {4}, {7} and {4, 7}.
            uint m = (uint)Math.Pow(2, lst);
            for (uint j = 1; j < m; j++)
                try {
                    List<int> Extra = new List<int>();
                    long ExtraSum = 0;

                    uint CurVal = 1;
                    for (int bit = 0; bit < lst; bit++)
                    {
                        uint Test12 = CurVal & j;
                        if (Test12 == 0)
                        {
                            CurVal = CurVal << 1;
                            continue;
                        }

                        long Value = Values[UnusedIndexes[bit]].Value;
                        ExtraSum += Value;
                        Extra.Add(UnusedIndexes[bit]);
                        CurVal = CurVal << 1;
                    }
                    // Exclude contradictive stuff
                    var added = new HashSet<long>();
                    
                    bool AddExtra = false; 
                    bool DropValue = false;
                    foreach (var idx in Extra)
                    {
                        long val = Values[idx].Value;
                        AddExtra = added.Contains(-val);
                        DropValue = val == 0;
                        if (AddExtra)
                            break;
                        if (DropValue)
                            break;
                        added.Add(val);
                    }
                    if (AddExtra)
                        continue;
                    if (DropValue)
                        continue;
                    // Lists with equal sums share one key, in mask order.
                    if (!ExtraElements.ContainsKey(ExtraSum))
                        ExtraElements.Add(ExtraSum, new List<List<int>>());
                    ExtraElements[ExtraSum].Add(Extra);
                } catch (Exception ex) { string Tmpte = ex.Message; throw; }
            return ExtraElements;
        }

        /// <summary>
        /// Writes one hypothesis: TOTAL, then NETTOn and MWSTn for each configured rate present,
        /// with n the row's index plus one, then a split of the net total into WARENWERT,
        /// NEBENKOSTEN fields and RABATT. With null Regions it only creates the columns.
        /// </summary>
        private void CreateResult(IRegions Regions, HypClass Hyp, IColumns Columns)
        {
            modDebug.log_debug3("Footer::CreateResult", "Start writing Hyp " + Hyp.Id);
            modDebug.log_debug3("Footer::CreateREsult", "Hyp Values:" + Hyp.DebugString);
            // Idx collects the candidate positions for the charge sums below.
            HashSet<int> Idx = new HashSet<int>();

            // Footer-Overall Sum
            WriteIdxField(Regions, "TOTAL", Hyp.SumIdx, Columns);

            // For MW-St values
            int n;
            // Rates are taken in descending order, and for each the first row with that rate is
            // written.
            long tmpNettoOverall = 0;
            foreach(var xVat in this.VATs)
                {
                n = -1;
                for(int i = 0; i < Hyp.Tax.Count; i++)
                    {
                    if(Hyp.Tax[i] != xVat)
                        continue;
                    n = i;
                    break;
                }
                if(n < 0)
                    continue;
                double Vat = xVat;
                // The row's net and VAT positions are written under the row-numbered names.
                HypLine HypLine = Hyp[n];
                WriteIdxField(Regions, "NETTO" + (n + 1), HypLine.Netto, Columns);
                WriteIdxField(Regions, "MWST" + (n + 1), HypLine.Vat, Columns);

                // tmpNettoOverall sums the nets of the written rows.
                tmpNettoOverall = tmpNettoOverall + Values[HypLine.Netto].Value;
            }
            // For WarenWert, NebenKosten, Rabatt
            bool OcrCase = false;
            // OcrCase is set when the first gross or first net is a document amount above the
            // table.
            bool OcrCaseTable = false;
            bool OcrCaseTableAbove = false;
            CheckPositionToTable(Hyp.Gross[0], out bool OfOcr, out bool Abt, out bool Dbl);
            if(OfOcr)
                OcrCaseTableAbove = Abt;
            CheckPositionToTable(Hyp.Netto[0], out OfOcr, out Abt, out Dbl);
            if(OfOcr)
                OcrCaseTable = Abt;
            OcrCase = OcrCaseTable | OcrCaseTableAbove;

            modDebug.log_debug3("Footer::CreateResult", "Calculating ValueOfGoods from TableSum");
            double tmp = TableSum;
            // Table sum in the units of Values: 100.00 with CommaFactor 10000 gives 10000.
            long LongTotal_Hyp = Convert.ToInt64(tmp * 1000000 / CommaFactor);
            // Difference between the hypothesis's nets and the table sum; its sign and size choose
            // the branch below.
            long NebenKosten = tmpNettoOverall - LongTotal_Hyp;
            // Nets equal to the table sum: WARENWERT is the table sum's position (exact, near or
            // new) and NEBENKOSTEN the zero amount.
            if (NebenKosten == 0)
            {
                int Idx100;
                if (InvVal.ContainsKey(LongTotal_Hyp))
                    Idx100 = InvVal[LongTotal_Hyp][0];
                else
                    if (InvEps.ContainsKey(LongTotal_Hyp))
                        Idx100 = InvEps[LongTotal_Hyp][0];
                    else
                        Idx100 = FillValue(LongTotal_Hyp);
                WriteIdxField(Regions, "WARENWERT", Idx100, Columns);
                WriteIdxField(Regions, "NEBENKOSTEN", InvVal[0][0], Columns);
            }
            else
            if ((NebenKosten == 0) | (LongTotal_Hyp == 0)) {

                // Reached only when the table sum is 0, since the equal case was taken above.
                // Unused document positions within 10 of the hypothesis's own document positions
                // are combined in every subset.
                modDebug.log_debug3("Footer::CreateResult","Collecting ExtraCharges");

                try
                {
                    var testAgainst = Values[Hyp.SumIdx];
                    if (testAgainst.Box.IsEmpty)
                        testAgainst = Values[Hyp.Gross[0]];
                    if (testAgainst.Box.IsEmpty)
                        testAgainst = Values[Hyp.Netto[0]];
                    HashSet<int> knownList = new HashSet<int>();
                    if (DocVal.Contains(Hyp.SumIdx))
                        knownList.Add(Hyp.SumIdx);
                    foreach (var net in Hyp.Netto)
                        if (DocVal.Contains(net))
                            knownList.Add(net);
                    foreach (var bru in Hyp.Gross)
                        if (DocVal.Contains(bru))
                            knownList.Add(bru);
                    foreach (var tax in Hyp.Vat)
                        if (DocVal.Contains(tax))
                            knownList.Add(tax);
                    // With no document position in the hypothesis, Min throws; the catch logs it
                    // and returns with only TOTAL and the rate rows written.
                    int MinIdx = knownList.Min();
                    int MaxIdx = knownList.Max();
                    // We will pack the amounts not used yet
                    // between the extremes
                    Idx = new HashSet<int>();
                    foreach (var i in DocVal)
                    {
                        if (knownList.Contains(i))
                            continue;
                        if (i < MinIdx - 10)
                            continue;
                        if (i > MaxIdx + 10)
                            continue;
                        Idx.Add(i);
                    }
                }
                catch (Exception ex)
                {
                    modDebug.log_debug3("Footer::CreateResult", "Error Collecting ExtraCharges: " + ex.Message);
                    return;
                }

                var lst = ExtraSum(Idx.ToList<int>());
                // A subset equal to the net total is split. The one with the most members, the
                // first among equals, gives WARENWERT its largest amount; other positive members
                // take NEBENKOSTEN1 to 3, and the rest sum into NEBENKOSTEN4. For members 100, 10
                // and -5 with total 105: WARENWERT 100, NEBENKOSTEN1 and NEBENKOSTEN 10, RABATT
                // -5.
                if (lst.ContainsKey(tmpNettoOverall))
                {
                    var NebenCands = lst[tmpNettoOverall];
                    // Use the largest combination, its largest amount is the value of goods
                    int MaxCount = 0;
                    int MaxCand = -1;
                    for (int j = 0; j < NebenCands.Count; j++)
                    {
                        if (MaxCount >= NebenCands[j].Count)
                            continue;
                        MaxCount = NebenCands[j].Count;
                        MaxCand = j;
                    }
                    var Ext = NebenCands[MaxCand];
                    int GoodsIdx = Ext[0];
                    long GoodsVal = Values[GoodsIdx].Value;
                    for (int j = 1; j < Ext.Count; j++)
                        if (Values[Ext[j]].Value > GoodsVal)
                        {
                            GoodsVal = Values[Ext[j]].Value;
                            GoodsIdx = Ext[j];
                        }
                    WriteIdxField(Regions, "WARENWERT", GoodsIdx, Columns);
                    // When the other members sum to zero, nothing more is written.
                    long Rest = tmpNettoOverall - GoodsVal;
                    if (Rest == 0)
                        return;
                    int ExtraNo = 1;
                    long nebenkosten = 0;
                    long PosTot = 0;
                    long NegTot = 0;
                    foreach (var extravalue in Ext)
                    {
                        if (extravalue == GoodsIdx)
                            continue;
                        long fiVal = Values[extravalue].Value;
                        if (fiVal > 0)
                            PosTot += fiVal;
                        else
                            NegTot += fiVal;
                        // Only positive members take a NEBENKOSTEN number, but every other member
                        // advances ExtraNo.
                        if (fiVal > 0)
                        {
                            if (ExtraNo < 4)
                                WriteIdxField(Regions, "NEBENKOSTEN" + ExtraNo.ToString(), extravalue, Columns);
                            else
                                nebenkosten += fiVal;
                        }
                        ExtraNo++;
                    }
                    // Sums that are not near a stored amount get a synthetic one before being
                    // written.
                    if (!InvEps.ContainsKey(PosTot))
                        FillValue(PosTot);
                    if (InvVal.ContainsKey(PosTot))
                        WriteIdxField(Regions, "NEBENKOSTEN", InvVal[PosTot][0], Columns);
                    else
                        WriteIdxField(Regions, "NEBENKOSTEN", InvEps[PosTot][0], Columns);
                    // Negative members sum into RABATT, written with its sign here.
                    if (NegTot < 0)
                    {
                        if (!InvEps.ContainsKey(NegTot))
                            FillValue(NegTot);
                        WriteIdxField(Regions, "RABATT", InvVal.ContainsKey(NegTot) ? InvVal[NegTot][0] : InvEps[NegTot][0], Columns);
                    }
                    if (nebenkosten == 0)
                        return;
                    if (!InvVal.ContainsKey(nebenkosten))
                        FillValue(nebenkosten);
                    WriteIdxField(Regions, "NEBENKOSTEN4", InvVal[nebenkosten][0], Columns);
                }
                else
                {
                    // Without a matching subset, WARENWERT is the net total.
                    if (!InvEps.ContainsKey(tmpNettoOverall))
                        FillValue(tmpNettoOverall);
                    var GoodsIdxs = InvEps[tmpNettoOverall];
                    WriteIdxField(Regions, "WARENWERT", GoodsIdxs[0], Columns);
                }
            }
            else
            {
                // Table sum present and different from the nets: the difference is sought among
                // unused document amounts. Amounts outside the hypothesis qualify, except those
                // above the table when OcrCase is off and those below it when OcrCase is on.
                modDebug.log_debug3("Footer::CreateResult", "Collecting ExtraCharges");

                try
                {
                    var testAgainst = Values[Hyp.SumIdx];
                    if (testAgainst.Box.IsEmpty)
                        testAgainst = Values[Hyp.Gross[0]];
                    if (testAgainst.Box.IsEmpty)
                        testAgainst = Values[Hyp.Netto[0]];
                    HashSet<int> knownList = new HashSet<int>();
                    knownList.Add(Hyp.SumIdx);
                    foreach (var net in Hyp.Netto)
                        knownList.Add(net);
                    foreach (var bru in Hyp.Gross)
                        knownList.Add(bru);
                    foreach (var tax in Hyp.Vat)
                        knownList.Add(tax);
                    Idx = new HashSet<int>();
                    foreach (var i in DocVal)
                    {
                        // Drop known inner charges
                        if (knownList.Contains(i))
                            continue;
                        CheckPositionToTable(i, out OfOcr, out Abt, out Dbl);
                        // Drop table charges
                        if (OfOcr)
                        {
                            if (Abt & !OcrCase)
                                continue;
                            if (Dbl & OcrCase)
                                continue;
                        }
                        Idx.Add(i);
                    }
                }
                catch (Exception ex)
                {
                    modDebug.log_debug3("Footer::CreateResult", "Error Collecting ExtraCharges: " + ex.Message);
                    return;
                }

                modDebug.log_debug3("Footer::CreateResult", "Collecting unused ExtraCharges");
                var lst = ExtraSum(Idx.ToList<int>());
                // The first subset summing exactly to the difference is used. The positives give
                // NEBENKOSTEN as their sum and NEBENKOSTEN1 and 2 as the first two, and members
                // from the fourth on are summed into NEBENKOSTEN4 when that sum is positive.
                // WARENWERT is the table sum, and RABATT the magnitude of the negatives.
                if (lst.ContainsKey(NebenKosten))
                {
                    var NebenCands = lst[NebenKosten];
                    long PosTot = 0;
                    long NegTot = 0;
                    List<int> PosExtra = new List<int>();
                    // Only the first subset is used.
                    var Ext = NebenCands[0];
                    foreach (var extravalue in Ext)
                    {

                        var fiVal = Values[extravalue].Value;
                        if (fiVal == 0)
                            continue;
                        if (fiVal > 0)
                        {
                            PosTot += fiVal;
                            PosExtra.Add(extravalue);
                        }
                        else
                            NegTot += fiVal;
                    }
                    if (PosTot > 0)
                    {
                        if (!InvVal.ContainsKey(PosTot))
                            FillValue(PosTot);
                        WriteIdxField(Regions, "NEBENKOSTEN", InvVal[PosTot][0], Columns);
                        List<int> LstExtraTest = new List<int>();
                        for (int j = 0; j < Ext.Count; j++)
                            if (Values[Ext[j]].Value > 0)
                                LstExtraTest.Add(Ext[j]);
                        // At most the first two positive members are written one by one.
                        for (int j = 0; j < Math.Min(2, LstExtraTest.Count); j++)
                            WriteIdxField(Regions, "NEBENKOSTEN" + (j + 1), LstExtraTest[j], Columns);
                        long TestNettoPos = 0;
                        for (int j = 3; j < Ext.Count; j++)
                            TestNettoPos += Values[Ext[j]].Value;
                        if (TestNettoPos > 0)
                        {
                            if (!InvEps.ContainsKey(TestNettoPos))
                                FillValue(TestNettoPos);
                            var Idx4 = InvEps[TestNettoPos][0];
                            WriteIdxField(Regions, "NEBENKOSTEN4", Idx4, Columns);
                        }
                    }
                    if (LongTotal_Hyp > 0)
                    {
                        if (!InvVal.ContainsKey(LongTotal_Hyp))
                            FillValue(LongTotal_Hyp);
                        WriteIdxField(Regions, "WARENWERT", InvVal[LongTotal_Hyp][0], Columns);
                    }
                    if (NegTot != 0)
                    {
                        if (!InvVal.ContainsKey(NegTot))
                            FillValue(NegTot);
                        WriteIdxFieldWithAbsValue(Regions, "RABATT", InvVal[NegTot][0], Columns);
                    }
                }
                else if (InvVal.ContainsKey(LongTotal_Hyp))
                {
                    // Without such a subset but with the table sum stored, the difference itself
                    // is written: positive as NEBENKOSTEN and NEBENKOSTEN1, otherwise as RABATT.
                    WriteIdxField(Regions, "WARENWERT", InvVal[LongTotal_Hyp][0], Columns);
                    if (!InvVal.ContainsKey(NebenKosten))
                        FillValue(NebenKosten);
                    var Idx4 = InvVal[NebenKosten][0];
                    if (NebenKosten > 0)
                    {
                        WriteIdxField(Regions, "NEBENKOSTEN", Idx4, Columns);
                        WriteIdxField(Regions, "NEBENKOSTEN1", Idx4, Columns);
                    }
                    else
                        WriteIdxField(Regions, "RABATT", Idx4, Columns);
                }
                else
                {
                    // Otherwise WARENWERT falls back to the net total.
                    if (!InvVal.ContainsKey(tmpNettoOverall))
                        this.FillValue(tmpNettoOverall);
                    WriteIdxField(Regions, "WARENWERT", InvVal[tmpNettoOverall][0], Columns);
                }
            }
        }

        /// <summary>
        /// Triples are equal when all three positions match; VATTripleList.Add uses this to skip
        /// duplicates.
        /// </summary>
        private class TripleEquality : IEqualityComparer<VATTripleClass>
        {
            public bool Equals(VATTripleClass Item1, VATTripleClass Item2)
            {
                if (Item1.NetIdx != Item2.NetIdx)
                    return false;
                if (Item1.VatIdx != Item2.VatIdx)
                    return false;
                return Item1.GrossIdx == Item2.GrossIdx;
            }

            public int GetHashCode(VATTripleClass Item)
            {
                return Item.GetHashCode();
            }
        }

        /// <summary>
        /// One net/VAT/gross choice stored as positions. The value properties read Footer.Values at
        /// access time, so they follow the current scaling and need Values to keep its order.
        /// </summary>
        internal class VATTripleClass
        {
            private int _NetIdx;
            private int _VatIdx;
            private int _GrossIdx;
            private Footer _Footer;

            public VATTripleClass(Footer Footer, int NetIdx, int VatIdx, int GrossIdx)
            {
                this._Footer = Footer;
                _NetIdx = NetIdx;
                _VatIdx = VatIdx;
                _GrossIdx = GrossIdx;
            }

            public int NetIdx
            {
                get { return _NetIdx; }
            }

            public int VatIdx
            {
                get { return _VatIdx; }
            }

            public int GrossIdx
            {
                get { return _GrossIdx; }
            }

            public long NetVal
            {
                get { return this._Footer.Values[_NetIdx].Value; }
            }

            public long VatVal
            {
                get { return this._Footer.Values[_VatIdx].Value; }
            }

            public long GrossVal
            {
                get { return this._Footer.Values[_GrossIdx].Value; }
            }
        }

        /// <summary>
        /// Triple list bound to one Footer, so that Add can create missing amounts and check
        /// positions against the table.
        /// </summary>
        private class VATTripleList : List<VATTripleClass>
        {
            private Footer _Footer;

            public VATTripleList(Footer Footer)
            {
                this._Footer = Footer;
            }

            /// <summary>
            /// Adds every triple of positions that hold exactly these three values, creating
            /// synthetic amounts for values not stored yet. Net at 2 positions, VAT at 1 and gross
            /// at 3 yield up to 6 triples.
            /// </summary>
            public void Add(long NetCand, long VatCand, long GrossCand)
            {
                if (!this._Footer.InvVal.ContainsKey(NetCand))
                    this._Footer.FillValue(NetCand);
                if (!this._Footer.InvVal.ContainsKey(VatCand))
                    this._Footer.FillValue(VatCand);
                if (!this._Footer.InvVal.ContainsKey(GrossCand))
                    this._Footer.FillValue(GrossCand);
                // The lookups are exact because every value was made present above.
                List<int> NetIdxs = this._Footer.InvVal[NetCand];
                List<int> VatIdxs = this._Footer.InvVal[VatCand];
                List<int> GrossIdxs = this._Footer.InvVal[GrossCand];
                TripleEquality Comparer = new TripleEquality();
                foreach (int NetIdx in NetIdxs)
                {
                    bool NetInDoc, NetAbove, NetBelow;
                    this._Footer.CheckPositionToTable(NetIdx, out NetInDoc, out NetAbove, out NetBelow);
                    foreach (int VatIdx in VatIdxs)
                    {
                        bool VatInDoc, VatAbove, VatBelow;
                        this._Footer.CheckPositionToTable(VatIdx, out VatInDoc, out VatAbove, out VatBelow);
                        // Amounts on different sides of the table do not belong together
                        if (VatInDoc & NetInDoc)
                        {
                            // Document amounts on opposite sides of the table are never combined.
                            if (VatAbove & NetBelow)
                                continue;
                            if (VatBelow & NetAbove)
                                continue;
                        }
                        foreach (int GrossIdx in GrossIdxs)
                        {
                            bool GrossInDoc, GrossAbove, GrossBelow;
                            this._Footer.CheckPositionToTable(GrossIdx, out GrossInDoc, out GrossAbove, out GrossBelow);
                            if (VatInDoc & GrossInDoc)
                            {
                                if (VatAbove & GrossBelow)
                                    continue;
                                if (VatBelow & GrossAbove)
                                    continue;
                            }
                            if (NetInDoc & GrossInDoc)
                            {
                                if (NetAbove & GrossBelow)
                                    continue;
                                if (NetBelow & GrossAbove)
                                    continue;
                            }
                            // Triples already listed with the same three positions are skipped
                            // through TripleEquality.
                            VATTripleClass Triple = new VATTripleClass(this._Footer, NetIdx, VatIdx, GrossIdx);
                            if (this.Contains(Triple, Comparer))
                                continue;
                            modDebug.log_debug3("VATTripleList.Add", "Candidate found:: Gross: " + GrossCand + " Net: " + NetCand + " VAT: " + VatCand);
                            base.Add(Triple);
                        }
                    }
                }
            }
        }
    }
}
