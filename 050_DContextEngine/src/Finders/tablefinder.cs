/*
 * Finds and maintains a table in a document's recognized text and holds the configuration and rows
 * that every search step reads and writes. A constructor resolves the document result and free
 * text, then InitFromConstructor loads the target table, working result, table parameters,
 * line-count bounds, search fields and custom rules, keyed by table name and the current search
 * configuration. DoSearch, DoSearchGoodLines and DoSearchUsingCurrentLineAsReference call
 * GenerateTable and then record field weight or copy rows. RemoveOverlappingLinesFromTable,
 * RemoveInvalidLinesFromTable and SortRows prune and order Workingtable, and CheckRule turns a row
 * into typed values for ArithmeticChecks. The static line bounds, RID and SuperDoc id are shared
 * by all instances, and each initialization overwrites them.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Zendelor.DCore.Interop;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic;
using BRAROZO.X4D.CAT;
using DContextEngine.DesignerSupport;
using BRAROZO.X4D.CAT.FreeText;

namespace DContextEngine.Finders
{
    public partial class TableFinder : ITableFinder
    {
        /// <summary>
        /// Free-text wrapper given at initialization; RecoResult holds the pages converted from its
        /// FreeText, and both feed header lookup and reference-line searches.
        /// </summary>
        internal CFreeText RecoText;
        internal Zendelor.DRecoResult.Interop.Pages RecoResult;
        internal string __TableName;
        internal Zendelor.DRID.Interop.ITable Targettable;
        /// <summary>
        /// Match quality and segment merge width are kept so that changing the search configuration
        /// can rerun InitFromConstructor with the same values.
        /// </summary>
        private double gMatchRefLineQuality;

        private int gSegmentMergeWidth;

        internal CArithmeticChecks ArithmeticChecks;

        /// <summary>
        /// Shared by all instances; FieldWeightLimitExceeded adds it to the document's current
        /// field weight to decide whether a search may run.
        /// </summary>
        internal static int pFieldWeight;

        internal static int FieldWeight
        {
            get
            {
                return pFieldWeight;
            }
            set
            {
                pFieldWeight = value;
            }
        }

        private int RequiredCount;
        private List<string> TableSearchFields;
        internal Zendelor.DRID.Interop.ITable Workingtable;
        internal Zendelor.DRID.Interop.RID Target;
        internal Zendelor.DRID.Interop.RID gTmpTableResult;
        internal ContextParameters cpTable;
        protected List<List<int>> SearchOrder;

        /// <summary>
        /// Per-field flags exposed by indexer; the search-field definitions in cpTable carry their
        /// own Required flags, which the row filters read.
        /// </summary>
        private BoolIndexer _Required = new BoolIndexer();
        public BoolIndexer Required
        {
            get { return _Required; }
        }

        private BoolIndexer _FuzzyGeometrics = new BoolIndexer();
        public BoolIndexer FuzzyGeometrics
        {
            get { return _FuzzyGeometrics; }
        }

        private bool _ForceCompleteCheck = false;
        public bool ForceCompleteCheck
        {
            get { return _ForceCompleteCheck; }
            set { _ForceCompleteCheck = value; }
        }

        private bool _ReplaceDefault = false;
        public bool ReplaceDefault
        {
            get { return _ReplaceDefault; }
            set { _ReplaceDefault = value; }
        }

        private HashSet<String> _AboveRegions = new HashSet<String>();
        public HashSet<String> AboveRegions
        {
            get { return _AboveRegions; }
        }

        private HashSet<String> _BelowRegions = new HashSet<String>();
        public HashSet<String> BelowRegions
        {
            get { return _BelowRegions; }
        }

        /// <summary>
        /// The getter writes every ForceRegionType entry as "key:type;", so entries A→Amount and
        /// B→Date give "A:Amount;B:Date;". The setter takes one "key:type" pair, ignores input that
        /// does not split into exactly two parts, never overwrites an existing key, and throws from
        /// Enum.Parse on an unknown type name.
        /// </summary>
        internal static string ForceType
        {
            get
            {
                string EnumUndFieldname = "";
                foreach (string L1 in ForceRegionType.Keys)
                {
                    string enumobj = ForceRegionType[L1].ToString();
                    EnumUndFieldname = EnumUndFieldname + L1 + ":" + enumobj + ";";
                }
                return EnumUndFieldname;
            }
            set
            {
                string[] z = value.Split(Convert.ToChar(":"));
                if (z.Count() != 2) return;
                CRegionType ft = (CRegionType)Enum.Parse(typeof(CRegionType), z[1]);
                if (!ForceRegionType.ContainsKey(z[0])) ForceRegionType.Add(z[0], ft);
            }
        }

        public string TableName
        {
            get
            {
                return __TableName;
            }
        }

        internal string _SearchConfig = "";

        public static Zendelor.DRID.Interop.RID StaticRID
        {
            get
            {
                return _StaticRID;
            }
        }

        internal static bool LicensedInternaly { get; set; }


        protected SuperDoc _SuperDoc = null;
        private bool InitCombinations = true;

        /// <summary>
        /// Negative values are ignored here, but InitFromConstructor writes pTableFrom and pTableTo
        /// directly and skips this check.
        /// </summary>
        internal static int TableFrom
        {
            get
            {
                return pTableFrom;
            }
            set
            {
                if (value < 0) return;
                pTableFrom = value;
            }
        }

        internal static int TableTo
        {
            get
            {
                return pTableTo;
            }
            set
            {
                if (value < 0) return;
                pTableTo = value;
            }
        }

        /// <summary>
        /// Scales a base of 40 pixels at 300 dpi to the first page's horizontal resolution: 200 dpi
        /// gives (40/300)*200 = 26.67, truncated to 26, and 600 dpi gives 80. With no pages or a
        /// resolution of zero or below, 40 is returned.
        /// </summary>
        protected int SegmentMergeWidth(CFreeText Cft)
        {
            try
            {
                int CSegmentMergeWidth = 40;
                if (Cft.Pages.Count > 0)
                {
                    double resx = Cft.Pages[0].ResolutionX;
                    if (resx > 0) CSegmentMergeWidth = (int)((CSegmentMergeWidth / 300.0) * resx);
                }
                return CSegmentMergeWidth;
            }
            catch (Exception ex)
            {
                string st = ex.StackTrace;
                throw;
            }
        }

        internal static string StaticSuperDocId
        {
            get
            {
                return _StaticSuperDocId;
            }
        }

        /// <summary>
        /// When Result is null it is taken from the document held in the SuperDoc's ClassData. The
        /// constructor then builds free text with the classifier prefix, initializes
        /// ContextEnvironment and delegates with search mode 0 and match quality 0.6.
        /// </summary>
        internal TableFinder(string TableName, SuperDoc SuperDoc, Zendelor.DRID.Interop.RID Result)
        {
            _SuperDoc = SuperDoc;
            double QualEps;
            QualEps = 0.6;
            BRAROZO.X4D.CAT.FreeText.FreeText FT;
            CFreeText CFT;
            // Each nested condition guards the cast that follows it, so a null SuperDoc or
            // ClassData leaves Result null and reaches the exception below.
            if (Result == null)
                if (SuperDoc != null)
                    if (((Zendelor.DCore.Interop._SuperDoc)SuperDoc).ClassData != null)
                        if (Result == null)
                        {
                            Zendelor.DCore.Interop.Document D = (Zendelor.DCore.Interop.Document)((Zendelor.DCore.Interop._SuperDoc)SuperDoc).ClassData;
                            Result = ((Zendelor.DCore.Interop._Document)D).Result;
                        }
            if (Result == null) throw new Exception("SuperDoc contains no document result!");
            FT = Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix);
            CFT = new CFreeText(FT);
            ContextEnvironment.Init(Result, SuperDoc);
            InitFromConstructor(SuperDoc, TableName, Result, 0, CFT, QualEps, SegmentMergeWidth(CFT));
        }

        /// <summary>
        /// Passes every value straight to InitFromConstructor; TargetRid must be non-null, because
        /// initialization reads its Regions and stores it as the shared static RID.
        /// </summary>
        internal TableFinder(SuperDoc SuperDoc, string TableName, Zendelor.DRID.Interop.RID TargetRid, int TableSearchMode, CFreeText Cft, double MatchQuality, int SegmentMergeWidth)
        {
            InitFromConstructor(SuperDoc, TableName, TargetRid, TableSearchMode, Cft, MatchQuality, SegmentMergeWidth);
        }

        /// <summary>
        /// Leaves every field unset, so Targettable, Workingtable and cpTable stay null until
        /// InitFromConstructor runs.
        /// </summary>
        internal TableFinder()
        {
        }

        /// <summary>
        /// Steps run in a fixed order: the target table and free text are stored before
        /// CreateWorkingResult, and ArithmeticChecks is created before the rule loop that feeds it
        /// rules. Search mode 4 stops after the search fields are loaded.
        /// </summary>
        protected void InitFromConstructor(SuperDoc SuperDoc, string TableName, Zendelor.DRID.Interop.RID TargetRid, int TableSearchMode, CFreeText Cft, double MatchQuality, int SegmentMergeWidth)
        {
            _SuperDoc = SuperDoc;
            __TableName = TableName;
            Logger.Reset(SuperDoc);
            Target = TargetRid;
            // These statics are overwritten on every initialization, so StaticRID and
            // StaticSuperDocId always reflect the instance initialized last.
            _StaticSuperDocId = ((Zendelor.DCore.Interop._SuperDoc)SuperDoc).Id;
            _StaticRID = TargetRid;

            bool ExtendedVersion = false;
            // Extended mode needs both an interface version above 10 and support for multi-page
            // drill-down; either one alone leaves it false.
            if ((short)Externals.ExtendedProperty("InterfaceVersion") > 10)
            {
                if (Externals.SupportsFeature(Zendelor.DCore.Interop.ECoreFeature.eCF_MultiPageDrillDown))
                {
                    ExtendedVersion = true;
                }
            }


            CFTH.Init(ExtendedVersion);
            Targettable = (Zendelor.DRID.Interop.ITable)Target.Regions.get_Item(TableName);

            RecoText = Cft;
            RecoResult = ConvertTo.Pages(Cft.FreeText);
            gMatchRefLineQuality = MatchQuality;
            gSegmentMergeWidth = SegmentMergeWidth;
            CreateWorkingResult();

            ArithmeticChecks = new CArithmeticChecks(this, _SearchConfig);

            cpTable = FillTableParameters(TableSearchMode);


            
            // The config path is the table name, or table name plus "." plus the search
            // configuration, so table "Lines" with configuration "A" reads
            // "Lines.A/StartWithLineCount".
            string cfgpath = TableName;
            if (!String.IsNullOrEmpty(_SearchConfig)) cfgpath += "." + _SearchConfig;
            Zendelor.LibDGraph2.Interop.DNode twln = Externals.CIDContextConfig(cfgpath + "/StartWithLineCount");
            Zendelor.LibDGraph2.Interop.DNode twhn = Externals.CIDContextConfig(cfgpath + "/EndWithLineCount");

            // Missing nodes fall back to 1 and 3. An empty value leaves the previous static value
            // in place, and a non-numeric value makes Convert.ToInt32 throw.
            string twls = "1", twhs = "3";
            if (twln != null) twls = twln.Value.ToString();
            if (twhn != null) twhs = twhn.Value.ToString();
            if (twls == null) twls = "";
            if (twhs == null) twhs = "";

            if (twls.Length > 0) pTableFrom = Convert.ToInt32(twls);
            if (twhs.Length > 0) pTableTo = Convert.ToInt32(twhs);
            // Swaps the bounds so From never exceeds To; configured values 5 and 2 become From 2
            // and To 5.
            if (pTableFrom > pTableTo)
            {
                int t = pTableFrom;
                pTableFrom = pTableTo;
                pTableTo = t;
            }

            Zendelor.LibDGraph2.Interop.DNode FNode;
            // Rebuilt on every initialization from the Type of each child node; children without a
            // Type are skipped.
            FNode = Externals.CIDContextConfig(cfgpath + "/TableSearchFields");
            TableSearchFields = new List<string>();
            if (FNode != null)
            {
                for (int i = 0; i < FNode.Children.Count; i++)
                {
                    Zendelor.LibDGraph2.Interop.DNode N = FNode.Children[i] as Zendelor.LibDGraph2.Interop.DNode;
                    if (N.Type != null) TableSearchFields.Add(N.Type);
                }
            }

            if (TableSearchMode == 4) return; // Do not load rules if called to fill ref table.

            Zendelor.LibDGraph2.Interop.DNode RuleNode;
            // A rule applies when the first dot-separated part of its Type equals the table name.
            // With exactly three parts the middle part must also equal the search configuration,
            // so "Lines.A.Check" applies only under configuration "A", while "Lines.Check" applies
            // under any. Children that have a Value are skipped.
            RuleNode = Externals.CIDContextConfig("Rules");
            if (RuleNode != null) {
                Logger.Log("TableFinder: Preparing rules");
                int RuleCount = 0;
                foreach (Zendelor.LibDGraph2.Interop.DNode CurrentRuleNode in RuleNode.Children)
                {
                    if (CurrentRuleNode.Value != null) continue;
                    // Check if rule node has right config name
                    var slst = CurrentRuleNode.Type.Split('.');
                    if (slst[0].Trim() != TableName.Trim()) continue;
                    if (slst.Length == 3) if (slst[1].Trim() != _SearchConfig) continue;

                    // Rules without a CSScript descendant are skipped; the script text and its
                    // GeneratorCode attribute are passed to PrepareRule, and only prepared rules
                    // are counted.
                    Zendelor.LibDGraph2.Interop.DNode CSharpNode = CurrentRuleNode.GetDescendant("CSScript");
                    if (CSharpNode == null) continue;
                    string CSharpCodeType = CSharpNode.get_Attribute("GeneratorCode");
                    ArithmeticChecks.PrepareRule(CSharpNode.Value.ToString(), CSharpCodeType);
                    RuleCount++;
                }
                Logger.Log("TableFinder: " + RuleCount.ToString() + " rules prepared.");
            }
        }

        /// <summary>
        /// Reads Targettable.Rows, so it needs an initialized table; check HasTable first when that
        /// is uncertain.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                return Targettable.Rows.Count == 0;
            }
        }

        public bool HasTable
        {
            get
            {
                return (Targettable != null);
            }
        }

        /// <summary>
        /// Returns false when field weights are not in use or when document weight plus
        /// pFieldWeight stays within the maximum: with a maximum of 100, a current weight of 95 and
        /// a table weight of 10, the total of 105 exceeds it. On excess it appends one row to
        /// Workingtable with every region's text set to "#L#" and returns true.
        /// </summary>
        private bool FieldWeightLimitExceeded()
        {
            if (!FieldWeights.AreUsed) return false;
            if (((Zendelor.DCore.Interop._SuperDoc)_SuperDoc).GetFieldWeights() + pFieldWeight <= FieldWeights.Max) return false;
            modDebug.log_debug("TableFinder", "Can't execute table search. Remaining field weight is " + (FieldWeights.Max - ((Zendelor.DCore.Interop._SuperDoc)_SuperDoc).GetFieldWeights()) + ", needed: " + pFieldWeight);
            Zendelor.DRID.Interop.IRow r = Workingtable.Rows.Create(-1);
            foreach (Zendelor.DRID.Interop.IField v in r.Regions) v.Value.Text = "#L#";
            return true;
        }

        /// <summary>
        /// For each search field it queries trained CustomSearch rows only while training is active
        /// and a training id exists, and reads geometry from the first matching row. Fields without
        /// a match have their geometry cleared and IsTrained set to false.
        /// </summary>
        private void GetTrainedGeometric()
        {
            try
            {
                object[] L;
                int[] ID = null;
                int CurrentOwnerID;
                CurrentOwnerID = Externals.ClientId;

                for (int i = 0; i <= cpTable.SearchFields.Count - 1; i++)
                {
                    string Field;
                    bool FoundRow = false;
                    Field = cpTable.SearchFields[i].Name;
                    if (Training.IsActive)
                    {
                        string TrainingCredID = Training.GetTrainingId(Training.DocSuperDoc, Target);
                        if (!string.IsNullOrEmpty(TrainingCredID))
                        {
                            // Each filter is a column, operator, value triple: client id, training
                            // credential id, field name and mode -1 must all match.
                            L = new object[] { new object[]{
                                "CLIENT_ID",
                                "=",
                                CurrentOwnerID
                            },  new object[]{
                                "CRED_ID",
                                "=",
                                TrainingCredID
                            },  new object[]{
                                "FIELD",
                                "=",
                                Field
                            },  new object[]{
                                "MODE",
                                "=",
                                -1
                            } };
                            ID = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", L));
                            if (ID != null) FoundRow = true;
                        }
                    }
                    if (FoundRow)
                    {
                        int oreg_x = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "T_LEFT");
                        int oreg_w = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "T_RIGHT");
                        int oreg_y = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "T_TOP");
                        int oreg_h = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "T_BOTTOM");

                        // Stored values are edges, so width and height are differences: T_LEFT 100
                        // and T_RIGHT 250 give x 100 and width 150.
                        cpTable.SearchFields[i].GeoAbsolute = new System.Drawing.Rectangle(oreg_x, oreg_y, oreg_w - oreg_x, oreg_h - oreg_y);


                        int ireg_x = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "S_LEFT");
                        int ireg_w = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "S_RIGHT");
                        int ireg_y = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "S_TOP");
                        int ireg_h = (int)Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "S_BOTTOM");

                        cpTable.SearchFields[i].GeoRelative = new System.Drawing.Rectangle(ireg_x, ireg_y, ireg_w - ireg_x, ireg_h - ireg_y);

                        // REL_FIELD names the field that the relative (S_) rectangle is measured
                        // from.
                        cpTable.SearchFields[i].GeoBase = Externals.WomDB.GetUserParameter("CustomSearch", ID[0], "REL_FIELD").ToString();
                        cpTable.SearchFields[i].IsTrained = true;
                    }
                    else {
                        cpTable.SearchFields[i].GeoAbsolute = System.Drawing.Rectangle.Empty;
                        cpTable.SearchFields[i].GeoRelative = System.Drawing.Rectangle.Empty;
                        cpTable.SearchFields[i].GeoBase = "";
                        cpTable.SearchFields[i].IsTrained = false;
                    }
                }
            }
            catch (Exception ex)
            {
                string st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Clears the target table, not Workingtable.
        /// </summary>
        public void ClearRows()
        {
            Targettable.Rows.Clear();
        }

        /// <summary>
        /// For every row of the target table it empties the named column's text, bounding box and
        /// alternatives, leaving the other columns untouched.
        /// </summary>
        public void ClearColumn(string ColName)
        {
            foreach (Zendelor.DRID.Interop.IRow r in Targettable.Rows)
            {
                Zendelor.DRID.Interop.IField f = (Zendelor.DRID.Interop.IField)r.Regions.get_Item(ColName);
                f.Value.Text = "";
                f.Value.BoundingBox.Clear();
                f.Alternatives.Clear();
            }
        }

        /// <summary>
        /// Acts only in modes 0, 3 and 4. The first pass drops rows with no usable search field;
        /// the second drops the lesser of two vertically overlapping rows on the same sheet.
        /// </summary>
        public virtual void RemoveOverlappingLinesFromTable(int Mode, string FilledRegion = "")
        {
            try
            {
                if (Mode != 0 & Mode != 3 & Mode != 4) return;
                if (Workingtable.Rows.Count == 0) return;
                Zendelor.DRID.Interop.IRow CurrentRow;

                int BottomCoord;
                int TopCoord;
                int i;
                int Rows;
                int RowCountWithText;
                int PrevRowCountWithText;
                int CurrentSheetIndex;


                Rows = Workingtable.Rows.Count;
                TopCoord = 0;
                BottomCoord = int.MaxValue;
                CurrentSheetIndex = -1;
                // Walks upward, comparing each row with the last kept row below it. Top and bottom
                // reset at every sheet change, so the threshold there is int.MaxValue/10 and the
                // lowest row of each sheet is kept.
                for (i = Rows - 1; i >= 0; i--)
                {
                    CurrentRow = Workingtable.Rows[i];
                    if (CurrentRow.SheetIndex != CurrentSheetIndex)
                    {
                        CurrentSheetIndex = CurrentRow.SheetIndex;
                        TopCoord = 0;
                        BottomCoord = int.MaxValue;
                    }
                    RowCountWithText = 0;
                    for (int K = 0; K < cpTable.SearchFields.Count; K++)
                    {
                        string columnname = cpTable.SearchFields[K].Name;
                        string fci = ((Zendelor.DRID.Interop.IField)CurrentRow.Regions.get_Item(columnname)).get_Attribute("FCI");
                        // A search field counts as holding text when its FCI attribute is anything
                        // other than "-1".
                        if (fci != "-1") RowCountWithText += 1;
                    }

                    if ((RowCountWithText == 0))
                    {
                        // A row with no counted field is removed when its bottom passes a tenth of
                        // the way into the next kept row below: with that row at top 1000 and
                        // bottom 1050 the limit is 1005, so bottom 1020 is removed and bottom 990
                        // stays. After a removal the coordinates stay unchanged, so the next row
                        // up is compared with the same kept row.
                        if (CurrentRow.BoundingBox.Bottom > TopCoord + ((BottomCoord - TopCoord) / 10))
                        {
                            // Row is invalid and will be removed
                            modDebug.log_debug("RemoveOverlappingLinesFromTable", "Removing overlapping line " + i + ", score " + RowCountWithText + " from table");
                            Workingtable.Rows.Remove(i);
                            continue;
                        }
                    }
                    BottomCoord = CurrentRow.BoundingBox.Bottom;
                    TopCoord = CurrentRow.BoundingBox.Top;
                }

                if (Workingtable.Rows.Count < 1) return;
                Zendelor.DRID.Interop.IRow PreviousRow;
                PreviousRow = Workingtable.Rows[Workingtable.Rows.Count - 1];
                PrevRowCountWithText = 0;
                // This pass counts every region with a non-empty box and FCI other than "-1", not
                // just the search fields.
                foreach (Zendelor.DRID.Interop.IRegion R in PreviousRow.Regions)
                {
                    if (!(R.BoundingBox.IsEmpty))
                    {
                        if (R.get_Attribute("FCI") != "-1") PrevRowCountWithText += 1;
                    }
                }
                for (i = Workingtable.Rows.Count - 2; i >= 0; i--)
                {
                    CurrentRow = Workingtable.Rows[i];

                    // Overlap is the band from the larger top to the smaller bottom; a bottom
                    // above the top means the rows do not overlap and the walk simply moves on.
                    TopCoord = Convert.ToInt32(Math.Max(CurrentRow.BoundingBox.Top, PreviousRow.BoundingBox.Top));
                    BottomCoord = Convert.ToInt32(Math.Min(CurrentRow.BoundingBox.Bottom, PreviousRow.BoundingBox.Bottom));
                    RowCountWithText = 0;
                    foreach (Zendelor.DRID.Interop.IRegion R in CurrentRow.Regions)
                    {
                        if (!(R.BoundingBox.IsEmpty))
                        {
                            if (R.get_Attribute("FCI") != "-1") RowCountWithText += 1;
                        }
                    }
                    if (BottomCoord < TopCoord)
                    {
                        PreviousRow = CurrentRow;
                        PrevRowCountWithText = RowCountWithText;
                    }
                    else
                    {
                        // Height minus overlap height: a value of 1 or less means the row lies
                        // almost wholly inside the other. A row from 100 to 120 beside one from 95
                        // to 130 overlaps over 100 to 120, giving 0.
                        int OverlapLines = CurrentRow.BoundingBox.Height() - (BottomCoord - TopCoord);
                        int PrevOverlapLines = PreviousRow.BoundingBox.Height() - (BottomCoord - TopCoord);

                        if (CurrentRow.SheetIndex == PreviousRow.SheetIndex)
                        {
                            // The current row goes when it is contained and holds no more text.
                            // Otherwise the row below goes when it is contained and holds no more
                            // text, and the current row becomes the new comparison row.
                            if (OverlapLines <= 1 & RowCountWithText <= PrevRowCountWithText)
                            {
                                // Current row is equal or smaller AND has less equal text than the previous row
                                // Remove current row
                                Workingtable.Rows.Remove(i);
                            }
                            else
                            {
                                if (PrevOverlapLines <= 1 & PrevRowCountWithText <= RowCountWithText)
                                {
                                    // The previous row was equal or smaller in height and has less text than the current row
                                    Workingtable.Rows.Remove(i + 1);
                                }

                                PreviousRow = CurrentRow;
                                PrevRowCountWithText = RowCountWithText;
                            }
                        }
                        else
                        {
                            // Rows on different sheets never remove each other, even when their
                            // coordinates overlap.
                            PreviousRow = CurrentRow;
                            PrevRowCountWithText = RowCountWithText;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                string st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Acts only in modes 0, 3 and 4, and does nothing when no search field is required,
        /// because the score threshold is required fields minus one.
        /// </summary>
        public virtual void RemoveInvalidLinesFromTable(int Mode)
        {
            try
            {
                if (Mode != 0 & Mode != 3 & Mode != 4) return;
                if (Workingtable.Rows.Count == 0) return;
                Zendelor.DRID.Interop.IRow CurrentRow;
                int i;
                double Score;
                string CurrentText;

                int IgnoredCount = 0;
                int RequiredCount = 0;
                for (int K = 0; K < cpTable.SearchFields.Count; K++)
                {
                    RegionDefinition ri = cpTable.SearchFields[K];
                    if (ri.Required) RequiredCount++; else IgnoredCount++;
                }
                int MaxScore = RequiredCount - 1;
                if (MaxScore < 0) return;
                bool commited = false;

                // Repeats full passes while a pass removed a boundary row, because each such
                // removal breaks out of the loop and changes which rows sit at table or sheet
                // edges.
                do
                {
                    commited = false;
                    for (i = Workingtable.Rows.Count - 1; i >= 0; i--)
                    {
                        CurrentRow = Workingtable.Rows[i];
                        Score = 0;
                        for (int j = 0; j < cpTable.SearchFields.Count; j++)
                        {
                            RegionDefinition ri = cpTable.SearchFields[j];
                            Zendelor.DRID.Interop.IField cRegion = (Zendelor.DRID.Interop.IField)CurrentRow.Regions.get_Item(ri.Name);
                            CurrentText = cRegion.Value.Text;

                            // A non-empty field with FCI other than "-1" scores its share of
                            // characters that are not the reject character, and optional fields
                            // score half. With three required fields the threshold is 2: two clean
                            // required fields plus one with a quarter of its characters rejected
                            // score 2.75 and are kept.
                            if (CurrentText.Length == 0)
                            { }
                            else if (cRegion.get_Attribute("FCI") != "-1")
                            {
                                if (ri.Required) Score += (double)cRegion.Value.Text.Replace(RegBase.gRejectChar, "").Length / (double)cRegion.Value.Text.Length;
                                else Score += 0.5 * ((double)cRegion.Value.Text.Replace(RegBase.gRejectChar, "").Length / (double)cRegion.Value.Text.Length);
                            }
                        }
                        // Rows below the threshold are removed in every accepted mode; removing
                        // row 0 forces another pass.
                        if (Score < MaxScore)
                        {
                            modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + i + ", Score=" + Score + ": " + this.PrintRowContent(CurrentRow));
                            Workingtable.Rows.Remove(i);
                            if (i == 0) commited = true;
                        }
                        else
                        {
                            // Only mode 0 also removes rows that score exactly the threshold when
                            // they sit at the table's first or last position or next to a sheet
                            // change.
                            if (Mode > 0) continue;
                            if (Score == MaxScore) // Line might be overlapping
                            {
                                if (i == Workingtable.Rows.Count - 1)
                                {
                                    // Last row and overlapping
                                    modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + i + ", Score=" + Score + ": " + this.PrintRowContent(CurrentRow));
                                    Workingtable.Rows.Remove(i);
                                    commited = true;
                                    break;
                                }
                                else if (i == 0)
                                {
                                    // First row and overlapping
                                    modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + i + ", Score=" + Score + ": " + this.PrintRowContent(CurrentRow));
                                    Workingtable.Rows.Remove(i);
                                    commited = true;
                                    break;
                                }
                                else if (i > 0) if (Workingtable.Rows[i].SheetIndex != Workingtable.Rows[i - 1].SheetIndex) // Last/first row of sheet i-1 and overlapping
                                        {
                                            modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + i + ", Score=" + Score + ": " + this.PrintRowContent(CurrentRow));
                                            Workingtable.Rows.Remove(i);
                                            commited = true;
                                            break;
                                        }
                                if (i < Workingtable.Rows.Count - 1) if (Workingtable.Rows[i].SheetIndex != Workingtable.Rows[i + 1].SheetIndex) // Last/first row of sheet i-1 and overlapping
                                        {
                                            modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + i + ", Score=" + Score + ": " + this.PrintRowContent(CurrentRow));
                                            Workingtable.Rows.Remove(i);
                                            commited = true;
                                            break;
                                        }
                            }
                        }
                    }
                    if (Workingtable.Rows.Count == 0) return;
                } while ((commited));
            }
            catch (Exception ex)
            {
                string st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Changing the configuration reruns full initialization in search mode 0; setting the
        /// current value again does nothing.
        /// </summary>
        public virtual string SearchConfiguration
        {
            get
            {
                return _SearchConfig;
            }
            set
            {
                if (_SearchConfig == value) return;
                _SearchConfig = value;
                InitFromConstructor(_SuperDoc, __TableName, Target, 0, RecoText, gMatchRefLineQuality, gSegmentMergeWidth);
            }
        }

        /// <summary>
        /// Unlike the property setter, this overload reinitializes even when the configuration name
        /// is unchanged.
        /// </summary>
        public virtual void DoSearch(string ConfigName)
        {
            _SearchConfig = ConfigName;
            InitFromConstructor(_SuperDoc, __TableName, Target, 0, RecoText, gMatchRefLineQuality, gSegmentMergeWidth);
            DoSearch();
        }
        /// <summary>
        /// GenerateTable's result is cast to int, and a non-negative value counts as success and
        /// adds field weight. Exceptions are logged and not rethrown, so callers see no failure.
        /// </summary>
        public virtual void DoSearch()
        {
            try
            {
                int Result;
                Result = (int)GenerateTable(0, TableBreakPoints.None);
                bool Success = Result >= 0;
                if (Success) AddFieldWeight();
            }
            catch (Exception ex)
            {
                modDebug.log_error("TableFinder", "Error " + ex.ToString() + "\r\n" + ex.StackTrace);
            }
        }

        public virtual void DoSearchGoodLines(string ConfigName)
        {
            SearchConfiguration = ConfigName;
            DoSearchGoodLines();
        }

        /// <summary>
        /// Runs one good-lines search per sheet of the target result and merges each sheet's rows
        /// into the working result; field weight is added once if any rows were found.
        /// </summary>
        public virtual void DoSearchGoodLines()
        {
            for (int i = 0; i < Target.Sheets.Count; i++)
            {
                ItemTable itemt = (ItemTable)GenerateTable(0, TableBreakPoints.LinesGood, i);

                AddFoundRowsToWorkingResult(i, itemt);
            }
            if (Workingtable.Rows.Count > 0) AddFieldWeight();
        }

        #region Custom rules

        /// <summary>
        /// Fills arrays in search-field order. An empty field, or one holding only the reject
        /// character, makes the method return false when the field is required; otherwise it gets a
        /// default by type: quantity 1.0, amount or percent 0.0, date DateTime.MinValue, text types
        /// "". Other types stay null.
        /// </summary>
        private bool GetRuleParametersFromRow(Zendelor.DRID.Interop.IRow CurrentRow, out object[] fields, out System.Drawing.Rectangle[] Boxes)
        {
            fields = new object[cpTable.SearchFields.Count];
            Boxes = new System.Drawing.Rectangle[cpTable.SearchFields.Count];
            for (int i = 0; i < cpTable.SearchFields.Count; i++)
            {
                Boxes[i] = new System.Drawing.Rectangle();
                RegionDefinition tmpInfo = cpTable.SearchFields[i];
                Zendelor.DRID.Interop.IField RidField = (Zendelor.DRID.Interop.IField)CurrentRow.Regions.get_Item(tmpInfo.Name);
                Boxes[i] = (System.Drawing.Rectangle)ConvertTo.Rectangle(RidField.BoundingBox);

                if (String.IsNullOrEmpty(RidField.Value.Text) | RidField.Value.Text == RegBase.gRejectChar)
                {
                    if (tmpInfo.Required)
                        return false; // required field is empty, check not possible!

                    switch (tmpInfo.RegionType)
                    {
                        case CRegionType.Quantity:
                            fields[i] = 1.0;
                            break;
                        case CRegionType.Amount:
                        case CRegionType.Percentrate:
                            fields[i] = 0.0;
                            break;
                        case CRegionType.Date:
                            System.DateTime vd = DateTime.MinValue;
                            fields[i] = vd;
                            break;
                        case CRegionType.Formatted:
                        case CRegionType.DBLookup:
                        case CRegionType.SF2:
                            fields[i] = "";
                            break;
                    }
                    continue;
                }

                // Numbers are parsed with invariant culture, so "12.50" becomes 12.5; dates use
                // Convert.ToDateTime with the current culture, and a failed parse throws to the
                // caller.
                switch (tmpInfo.RegionType)
                {
                    case CRegionType.Quantity:
                        double QuantityNumber;
                        QuantityNumber = Convert.ToDouble(RidField.Value.Text, System.Globalization.CultureInfo.InvariantCulture);
                        fields[i] = QuantityNumber;
                        break;
                    case CRegionType.Amount:
                    case CRegionType.Percentrate:
                        fields[i] = (Convert.ToDouble(RidField.Value.Text, System.Globalization.CultureInfo.InvariantCulture));
                        break;
                    case CRegionType.Date:
                        System.DateTime vd = Convert.ToDateTime(RidField.Value.Text);
                        fields[i] = vd;
                        break;
                    case CRegionType.Formatted:
                    case CRegionType.DBLookup:
                    case CRegionType.SF2:
                        fields[i] = RidField.Value.Text;
                        break;
                }
            }
            return true;
        }

        // Wrapper for custom script checks. Returns false if the rule parameters can't be read from the row.
        public bool CheckRule(string RuleName, Zendelor.DRID.Interop.IRow CurrentRow)
        {
            object[] fields;
            System.Drawing.Rectangle[] Boxes;
            try
            {
                // An empty required field also gives false, so false covers both an impossible
                // check and a failed rule.
                if (!GetRuleParametersFromRow(CurrentRow, out fields, out Boxes)) return false;
            }
            catch (Exception e)
            {
                Logger.Log("CheckRule error: "+e.Message);
                return false;
            }
            return ArithmeticChecks.CustomCheck(fields, Boxes, RuleName, true);
        }

        // Wrapper for custom script checks. Returns the error message or null if no error. 
        public string CheckRule(Zendelor.DRID.Interop.IRow CurrentRow)
        {
            object[] fields;
            System.Drawing.Rectangle[] Boxes;
            string result;
            try
            {
                // An empty required field returns null here, the same value as a passed check;
                // parse failures return the error text instead.
                if (!GetRuleParametersFromRow(CurrentRow, out fields, out Boxes)) return null;
            }
            catch (Exception e)
            {
                return "CheckRule error: "+e.Message;
            }
            result = null;
            ArithmeticChecks.CustomChecks(fields, Boxes, ref result, true);
            // Leading dots are stripped from the message, so "..Sum mismatch" becomes "Sum
            // mismatch"; an empty result becomes null.
            if (String.IsNullOrEmpty(result)) return null; else {while (result.StartsWith(".")) result = result.Substring(1); return result;}
        }

/// <summary>
/// Uses the row of the field currently open in verification as a reference and returns false unless
/// that field has a row index of 0 or more and a parent table. Each search field with a non-empty
/// box and text becomes one candidate; the rest get candidate index -1.
/// </summary>
internal bool DoSearchUsingCurrentLineAsReference()
{
          Zendelor.DRID.Interop.IField CF = Externals.VerifyCore.CurrentVerifyField;
          if (CF == null) return false;
          if (CF.RowIndex < 0) return false;
          if (CF.Parent == null) return false;
          Zendelor.DRID.Interop.ITable TheTable = (Zendelor.DRID.Interop.ITable)CF.Parent;
          Zendelor.DRID.Interop.IRow CurrentRow = TheTable.Rows[CF.RowIndex];
          TableItems TI = new TableItems(this.RecoText);

          HashSet<int> pages= new HashSet<int>();
          foreach (RegionDefinition R0 in this.cpTable.SearchFields)
          {
              if (!(CurrentRow.Regions.get_ItemExists(R0.Name))) continue;
              Zendelor.DRID.Interop.IField f = (Zendelor.DRID.Interop.IField)CurrentRow.Regions.get_Item(R0.Name);

              if (f.BoundingBox.IsEmpty)
              {
                  TI.FieldCandIndex[R0.Index] = -1;
                  continue;
              }

              if (String.IsNullOrEmpty(f.Value.Text))
              {
                  TI.FieldCandIndex[R0.Index] = -1;
                  continue;
              }
              
              System.Drawing.Rectangle R = new System.Drawing.Rectangle(f.BoundingBox.Left, f.BoundingBox.Top, f.BoundingBox.Width(), f.BoundingBox.Height());
              // The field's text serves as every text variant of the candidate, and its sheet
              // index becomes the candidate's page, which is collected for line-number adjustment.
              IRecoItem v = new RecoItemClass(f.Value.Text, f.Value.Text, f.Value.Text, f.SheetIndex, -1, -1, true, true, R, -1, -1);
              v.Users.Add(R0.Name);
              TI.Add(v);
              TI.FieldCandIndex[R0.Index] = TI.Count - 1;
              pages.Add(v.Page);
          }

          foreach (int ii in pages)
              TI.AdjustLineNumbersWithFreetext(ii);

// Reset Required flag from non-found columns of current row, because Required columns, which were not found, will cause errors later:
          List<bool> Required = new List<bool>();
          // The Required flags are copied before any are cleared and are written back after
          // AddRowsToTarget, so the search does not change the table's configuration.
          for (int i_ = 0; i_ < this.cpTable.SearchFields.Count; i_++)
          {
              Required.Add(this.cpTable.SearchFields[i_].Required);
              if (cpTable.SearchFields[i_].Required)
              {
                  if (TI.FieldCand[i_] == null) cpTable.SearchFields[i_].Required = false;
              }
          }


          TI.TableLine = true;
          GenerateTable(0, TableBreakPoints.None, 0, TI);
          AddRowsToTarget(0, true);

          for (int i_ = 0; i_ < this.cpTable.SearchFields.Count; i_++)
              this.cpTable.SearchFields[i_].Required = Required[i_];
 
          return true;
}

        #endregion Custom rules

        /// <summary>
        /// Sort key is sheet index times 1,000,000 plus bottom, with equal keys bumped by one:
        /// sheet 1 with bottom 500 gives 1000500 and a second such row gives 1000501. Sheets stay
        /// in order only while bottoms stay below 1,000,000.
        /// </summary>
        public virtual void SortRows()
        {
            SortedDictionary<long, int> rowsorting = new SortedDictionary<long, int>();
            for (int i = 0; i < Workingtable.Rows.Count; i++)
            {
                Zendelor.DRID.Interop.IRow R = Workingtable.Rows[i];
                long sheetindex = R.SheetIndex;
                long bottom = R.BoundingBox.Bottom;
                long key = (sheetindex * 1000000) + bottom;
                while (rowsorting.ContainsKey(key)) key++;
                rowsorting.Add(key, i);
            }
            int Sortsollrow;
            int Sortistrow;
            Sortsollrow = 0;
            // Moves the first row found out of place into its target slot and restarts the whole
            // sort, so each call fixes one row and recursion continues until every row is in key
            // order.
            foreach (long rowindex in rowsorting.Keys)
            {
                Sortistrow = rowsorting[rowindex];
                if (Sortsollrow == Sortistrow)
                {
                    Sortsollrow += 1;
                    continue;
                }
                else
                {
                    Workingtable.Rows.Move(Sortistrow, Sortsollrow);
                    SortRows();
                    return;
                }
            }
        }

        /// <summary>
        /// Returns one header-position dictionary per page of RecoText, so a page's list index
        /// equals its page index.
        /// </summary>
        private List<Dictionary<string, System.Drawing.Rectangle>> GetHeaderPositions(Zendelor.DCore.Interop.SuperDoc DocSD)
        {
            List<Dictionary<string, System.Drawing.Rectangle>> CHP = new List<Dictionary<string, System.Drawing.Rectangle>>();
            for (int i = 0; i < RecoText.Pages.Count; i++) CHP.Add(FindHeaderPositions(DocSD, i));
            return CHP;
        }
    }
}
