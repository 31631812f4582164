using System.Collections.Generic;
using System.Drawing;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using DContextEngine.Finders;

namespace DContextEngine.DesignerSupport
{
    public class TableFinder : DContextEngine.Finders.TableFinder
    {
        private List<string> _ColumnNames = null;
        private Dictionary<string, RegionDefinition> _Searches = null;

        public TableFinder(string TableName, SuperDoc DocSuperDoc, RID Result) : base(TableName, DocSuperDoc, Result)
        {
        }

        /// <summary>
        /// This overload builds its own state through InitFromConstructor instead of chaining to
        /// the base constructor, so _SearchConfig and _SuperDoc must be set first.
        /// </summary>
        public TableFinder(string TableName, string SearchConfig, SuperDoc DocSuperDoc, RID Result)
        {
            _SearchConfig = SearchConfig;
            _SuperDoc = DocSuperDoc;
            // A fixed cutoff passed to InitFromConstructor; this overload offers no way to change
            // it.
            double SegCutoff = 0.6;

            // When no result is supplied, it is taken from the document's class data; an explicit
            // Result always wins.
            if (Result == null && DocSuperDoc != null && DocSuperDoc.ClassData != null)
            {
                if (Result == null)
                {
                    // A direct cast, so class data of any other type throws InvalidCastException
                    // instead of falling through to the exception below.
                    Document DocResult = (Document) DocSuperDoc.ClassData;
                    Result = DocResult.Result;
                }
            }

            if (Result == null)
                throw new System.Exception("SuperDoc contains no document result!");

            BRAROZO.X4D.CAT.FreeText.FreeText FT = Externals.FreeText.FromSD(DocSuperDoc, ContextGlobals.gClassifierPrefix);
            var Freetext = new CFreeText(FT);

            InitFromConstructor(DocSuperDoc, TableName, Result, 0, Freetext, SegCutoff, SegmentMergeWidth(Freetext));
        }

        /// <summary>List of Field names in a Table Configuration.</summary>
        public List<string> ColumnNames
        {
            get
            {
                if (_ColumnNames != null)
                    return _ColumnNames;

                // Built once on first access and cached, so later changes to cpTable.SearchFields
                // are not reflected here.
                _ColumnNames = new List<string>();
                foreach (RegionDefinition CurrentRegion in cpTable.SearchFields)
                    _ColumnNames.Add(CurrentRegion.Name);

                return _ColumnNames;
            }
        }

        /// <summary>Dictonary of Field names and its associated Table Configuration.</summary>
        public Dictionary<string, RegionDefinition> Searches
        {
            get
            {
                if (_Searches != null)
                    return _Searches;

                // Cached the same way as ColumnNames: filled once from cpTable.SearchFields on
                // first access.
                _Searches = new Dictionary<string, RegionDefinition>();
                // Dictionary.Add throws ArgumentException if two search fields share a name, so
                // field names must be unique within the table configuration.
                foreach (RegionDefinition CurrentRegion in cpTable.SearchFields)
                    _Searches.Add(CurrentRegion.Name, CurrentRegion);

                return _Searches;
            }
        }

        /// <summary>Returns the candidate data scanned from the current document.</summary>
        public Dictionary<int, Dictionary<string, RecoItems>> ColumnCandidates
        {
            get
            {
                // Not cached; every access runs GetColumnCandidates again.
                return GetColumnCandidates();
            }
        }

        /// <summary>Locates the column header positions for the current document.</summary>
        public Dictionary<string, Rectangle> FindHeaderPositions(int PageNum)
        {
            return FindHeaderPositions(_SuperDoc, PageNum);
        }

        /// <summary>Locates the column header positions for a supplied document.</summary>
        public Dictionary<string, Rectangle> FindHeaderPositions(SuperDoc DocSD, int PageNum)
        {
            return base.FindHeaderPositions(DocSD, PageNum);
        }

        /// <summary>Scans the document for table data based on the supplied configuration.</summary>
        public object DoSearch(TableBreakPoints BreakAt, int BreakAtPage)
        {
            return GenerateTable(0, BreakAt, BreakAtPage, null);
        }

        /// <summary>Scans the document for table data based on the supplied configuration.</summary>
        public object DoSearch(TableBreakPoints BreakAt)
        {
            // Passes 0 as the break page, the same as calling the other overload with BreakAtPage
            // 0.
            return GenerateTable(0, BreakAt, 0, null);
        }

        /// <summary>Removes invalid table lines from the table.</summary>
        public ITable RemoveInvalidLinesFromTable()
        {
            // The base call changes Workingtable in place; the same table object is returned.
            base.RemoveInvalidLinesFromTable(0);
            return Workingtable;
        }

        /// <summary>Removes invalid table lines that are duplictates (differing in confidence level) from a table output.</summary>
        public ITable RemoveOverlappingLinesFromTable()
        {
            base.RemoveOverlappingLinesFromTable(0, "");
            return Workingtable;
        }

        /// <summary>Checks if a line contains all the mandatory fields to be a valid line in a table.</summary>
        public bool IsCompleteWithRequiredItems(TableItems CurrentLine)
        {
            return IsGoodLine(CurrentLine, TableBreakPoints.LinesComplete, 0);
        }

        /// <summary>
        /// Clears cache for rule DLLs.
        /// </summary>
        public static void ClearRuleAssemblies()
        {
            // Static, so this clears the rule cache for every TableFinder in the process, not just
            // this instance.
            CArithmeticChecks.RuleAssemblies.Clear();
        }

        /// <summary>
        /// Resets SF2 engine.
        /// </summary>
        public static void ResetSF2Engine()
        {
            // Static reset of the shared search engine, which affects all instances.
            Externals.SF2.Reset();
        }
    }
}
