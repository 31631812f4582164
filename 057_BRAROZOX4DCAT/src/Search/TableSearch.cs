using BRAROZO.X4D.CAT.Internal;

using System;
using System.Collections.Generic;
using System.Linq;

namespace BRAROZO.X4D.CAT.Search
{
	/// <summary>
    /// Class <see cref="TableSearch"/> is the main class for searching for informations within one or more database 
    /// tables. The instance contains a list of columns that act as search criterias.
	/// </summary>
	/// <remarks>
    /// <see cref="TableSearch"/> uses <see cref="Strategy"/> structures to define which columns should be used during
    /// the iteration. Of course, there is a default strategy if there is no explicitly defined one.
    /// See <see cref="StrategyCount"/> and <see cref="Strategy"/> for additional informations.
	/// </remarks>
    public class TableSearch 
	{
        /// <summary>
        /// Columns are only exposed read only through Columns; strategies refer to them by their
        /// position in this list.
        /// </summary>
        internal List<ColumnConfig> _oColumns = null; 
        internal bool _bUseThreads = false;


        /// <summary>
        /// Creates a new <see cref="TableSearch"/> instance with <see cref="Table">Table==null</see>, 
        /// <see cref="MaxMatchingRows">MaxMatchingRows==1024</see>, 
        /// <see cref="AdditionalKeyColumns">AdditionalKeyColumns==empty</see> and 
        /// <see cref="MaxCombinations">MaxCombinations==32</see>.
        /// </summary>
        public TableSearch() 
		{
            _oColumns = new List<ColumnConfig>(); 
			AdditionalKeyColumns = new List<string>();
            PrintColumns = new List<string>();
			Strategies = new List<Strategy>(); 

			MaxMatchingRows = 1024;
			MaxCombinations = 32;
            PreserveDifferentRows = true;
		}

        /// <summary>
        /// Creates a new <see cref="TableSearch"/> instance with <see cref="Table">Table==sTable</see>, 
        /// <see cref="MaxMatchingRows">MaxMatchingRows==1024</see>, 
        /// <see cref="AdditionalKeyColumns">AdditionalKeyColumns==empty</see> and 
        /// <see cref="MaxCombinations">MaxCombinations==32</see>.
        /// </summary>
        public TableSearch(string sTable)
		{
			Table = sTable;

            _oColumns = new List<ColumnConfig>();
			AdditionalKeyColumns = new List<string>();
            PrintColumns = new List<string>();
			Strategies = new List<Strategy>(); 

			MaxMatchingRows = 1024;
			MaxCombinations = 32;
            PreserveDifferentRows = true;
		}

        /// <summary>
        /// Scalar settings are written only when they differ from the defaults that LoadFromXML
        /// uses: 0, false, 1024, 32, and true for PreserveDifferentRows.
        /// </summary>
        internal string WriteToXML(Data oData)
        {
            if (!oData.IsNode())
                oData.SetToRoot();

            oData.SetToNewSucc("TableSearch");
            oData.CreateChildStr("Table", Table);
            if (VerticalLines > 0)
                oData.CreateChildStr("VerticalLines", VerticalLines.ToString());
            if (FirstIsLineAnchor)
                oData.CreateChildStr("FirstIsLineAnchor", true.ToString());
            if (AllCombinations)
                oData.CreateChildStr("AllCombinations", true.ToString());
            if (WithinPage)
                oData.CreateChildStr("WithinPage", true.ToString());
            if (WithinLine)
                oData.CreateChildStr("WithinLine", true.ToString());
            if (CompactResults)
                oData.CreateChildStr("CompactResults", true.ToString());
            if (MaxMatchingRows != 1024)
                oData.CreateChildStr("MaxMatchingRows", MaxMatchingRows.ToString());
            if (MaxCombinations != 32)
                oData.CreateChildStr("MaxCombinations", MaxCombinations.ToString());
            if (MergeStrategyResults)
                oData.CreateChildStr("MergeStrategyResults", true.ToString());
            if (FilterStrongly)
                oData.CreateChildStr("FilterStrongly", true.ToString());
            if (!PreserveDifferentRows)
                oData.CreateChildStr("PreserveDifferentRows", false.ToString());
            if (FilterOverStrategies)
                oData.CreateChildStr("FilterOverStrategies", true.ToString());
            if (_bUseThreads)
                oData.CreateChildStr("UseThreads", true.ToString());
			int i = 0;
            foreach (var c in _oColumns)
            {
                oData.SetToNewSucc("ColumnConfig");
                // Idx records the position of each column, which strategies rely on when they
                // refer to columns.
                oData.SetAttVal("Idx", (i++).ToString());
                c.WriteToXML(oData);
                // The input string belongs to the table search and is written here, beside the
                // column's own settings.
                if (c.InputString != null) 
                    oData.CreateChildStr("Input", c.InputString);
                oData.SetToPred();
            }
            if (AdditionalKeyColumns != null)
            {
                foreach (var sKeyColumn in AdditionalKeyColumns)
                    oData.CreateChildStr("KeyColumn", sKeyColumn);
            }
            if (PrintColumns != null)
            {
                foreach (var sPrintColumn in PrintColumns)
                    oData.CreateChildStr("PrintColumn", sPrintColumn);
            }
            if (Strategies != null)
            {
                int j = 0;
                foreach (Strategy oStrategy in Strategies)
                {
                    oData.SetToNewSucc("Strategy");
                    oData.SetAttVal("Idx", (j++).ToString());
                    // A null strategy or one without indices is still written as an empty Strategy
                    // node so that the Idx values keep counting.
                    if ((oStrategy != null) && (oStrategy.Indices != null))
                    {
                        foreach (int i1 in oStrategy.Indices)
                            oData.CreateChildStr("Column", ColumnId(i1));
                        if (oStrategy.Disabled)
                            oData.CreateChildStr("Disabled", true.ToString());
                        if (oStrategy.Rank != 0)
                            oData.CreateChildStr("Rank", oStrategy.Rank.ToString());
                    }
                    oData.SetToPred();
                }
            }
            oData.SetToPred();
            return oData.ToString();
        }
        internal string WriteToXML()
        {
            using (var oData = new Data())
                return WriteToXML(oData);
        }

        /// <summary>
        /// Table and columns are cleared before checking the input, but the other settings are left
        /// as they were when the TableSearch node is missing.
        /// </summary>
        internal void LoadFromXML(Data oData)
        {
            Table = null;
            _oColumns = new List<ColumnConfig>();

            if (oData == null || !oData.IsNode()) return;
            if (!oData.SetToSucc("TableSearch")) return;

            Table = oData.GetChildValStr("Table", null);
            VerticalLines = Data.ReadChildInt(oData, "VerticalLines", 0);
            FirstIsLineAnchor = Data.ReadChildBool(oData, "FirstIsLineAnchor", false);
            AllCombinations = Data.ReadChildBool(oData, "AllCombinations", false);
            WithinPage = Data.ReadChildBool(oData, "WithinPage", false);
            WithinLine = Data.ReadChildBool(oData, "WithinLine", false);
            CompactResults = Data.ReadChildBool(oData, "CompactResults", false);
            MaxMatchingRows = Data.ReadChildInt(oData, "MaxMatchingRows", 1024);
            MaxCombinations = Data.ReadChildInt(oData, "MaxCombinations", 32);
            MergeStrategyResults = Data.ReadChildBool(oData, "MergeStrategyResults", false);
            FilterStrongly = Data.ReadChildBool(oData, "FilterStrongly", false);
            PreserveDifferentRows = Data.ReadChildBool(oData, "PreserveDifferentRows", true);
            FilterOverStrategies = Data.ReadChildBool(oData, "FilterOverStrategies", false);
            _bUseThreads = Data.ReadChildBool(oData, "UseThreads", false); 

            // Columns are appended in document order, and strategies are loaded afterwards, so
            // indices read from "index_name" match this list.
            var nodes = oData.GetNamedSuccArr("ColumnConfig");
            if(nodes != null)
            {
                foreach (var i in nodes)
                {
                    oData.SetToNode(i);
                    var oColumn = new ColumnConfig();
                    oColumn.LoadFromXML(oData);
                    oColumn.InputString = oData.GetChildValStr("Input", null);
                    _oColumns.Add(oColumn);
                    oData.SetToPred();
                }
            }
            AdditionalKeyColumns = new List<string>();
            nodes = oData.GetNamedSuccArr("KeyColumn");
            if (nodes != null)
            {
                foreach (var i in nodes)
                {
                    oData.SetToNode(i);
                    AdditionalKeyColumns.Add(oData.GetValStr());
                    oData.SetToPred();
                }
            }
            PrintColumns = new List<string>();
            nodes = oData.GetNamedSuccArr("PrintColumn");
            if (nodes != null)
            {
                foreach (var i in nodes)
                {
                    oData.SetToNode(i);
                    PrintColumns.Add(oData.GetValStr());
                    oData.SetToPred();
                }
            }
            Strategies = new List<Strategy>();
            nodes = oData.GetNamedSuccArr("Strategy");
            if (nodes != null)
            {
                foreach (var i in nodes)
                {
                    oData.SetToNode(i);
                    var columnNodes = oData.GetNamedSuccArr("Column");
                    var oIdx = new List<int>();
                    if (columnNodes != null)
                    {
                        foreach (var j in columnNodes)
                        {
                            oData.SetToNode(j);
                            oIdx.Add(ColumnIdx(oData.GetValStr()));
                            oData.SetToPred();
                        }
                    }
                    var oStrategy = new Strategy();
                    // A strategy with no readable columns keeps its default Indices instead of an
                    // empty array.
                    if (oIdx.Count > 0) oStrategy.Indices = oIdx.ToArray();
                    oStrategy.Disabled = Data.ReadChildBool(oData, "Disabled", false); 
                    oStrategy.Rank = Data.ReadChildInt(oData, "Rank", 0);
                    Strategies.Add(oStrategy);
                    oData.SetToPred();
                }
            }
            oData.SetToPred();
        }
        internal void LoadFromXML(string sXML)
        {
            using (var oData = new Data(sXML))
                LoadFromXML(oData);
        }

        /// <summary>
        /// Returns the number before the first '_', for example 3 for "3_NAME"; gives -1 when the
        /// id has no '_' or starts with it, and throws when the part before it is not a number.
        /// </summary>
        private int ColumnIdx(string sColumnId)
        {
            int p = sColumnId.IndexOf('_');
            if (p > 0)
            {
                return int.Parse(sColumnId.Substring(0, p));
            }
            return -1;
        }
        private string ColumnId(int i)
        {
            // Throws when i is outside the column list.
            return (i.ToString() + "_" + _oColumns[i].Column);
        }

        /// <summary>
        /// A null strategy counts as valid, a disabled one never does, and any index past the last
        /// column makes it invalid.
        /// </summary>
        internal bool CheckStrategy(Strategy oStrategy)
        {
            if (oStrategy == null)
            {
                return true;
            }
            if (oStrategy.Disabled)
            {
                return false;
            }
            foreach (int index in oStrategy.Indices)
            {
                if (index >= _oColumns.Count)
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// True when at least one strategy in the list passes CheckStrategy.
        /// </summary>
        private bool HasStrategies()
        {
            if (Strategies == null)
            {
                return false;
            }
            foreach (var strat in Strategies)
            {
                if(CheckStrategy(strat))
                    return true;
            }
            return false;
        }

		/// <summary>
		/// Gets the number of <see cref="Strategy"/> structures.
		/// </summary>
        internal int StrategyCount
        {
            // With no usable strategy this reports 1, for a single default strategy; otherwise it
            // counts every entry, including disabled ones.
            get
            {
                if (!HasStrategies())
                    return 1;
                return Strategies.Count;
            }
        }

        /// <summary>
        /// Returns null for an index past the end, which CheckStrategy treats as a valid default
        /// strategy.
        /// </summary>
        internal Strategy GetStrategy(int i)
        {
            if (Strategies == null || i >= Strategies.Count)
            {
                return null;
            }
            return Strategies[i];
        } 


        /// <summary>
        /// Gets or sets the name of the database table.
        /// </summary>
        public string Table { get; set; }

        /// <summary>
        /// This array contains an instance <see cref="ColumnConfig"/> for each single database column that was added
        /// to the search via one of the <see cref="Add(string)"/> methods.
        /// </summary>
        public System.Collections.ObjectModel.ReadOnlyCollection<ColumnConfig> Columns
        {
            // A new read only wrapper on each call; it still reflects later changes to the column
            // list.
            get { return new System.Collections.ObjectModel.ReadOnlyCollection<ColumnConfig>(_oColumns); }
        }

        /// <summary>
        /// Removes the <paramref name="oColumnConfig"/> from the table config.
        /// </summary>
        /// <param name="oColumnConfig"></param>
        public void RemoveColumn(ColumnConfig oColumnConfig)
        {
            if (_oColumns.Contains(oColumnConfig)) _oColumns.Remove(oColumnConfig);
        }

        /// <summary>
        /// Removes all columns from the search.
        /// </summary>
        public void RemoveAllColumns()
        {
            _oColumns.Clear();
        }


		/// <summary>
		/// Adds the column with name <paramref name="sColumn"/> to the search and uses the value <paramref name="sInput"/>
		/// as string value for the column.
		/// </summary>
		/// <param name="sColumn">The name of the database column.</param>
		/// <param name="sInput">The input string that will appear in the column later on.</param>
		public ColumnConfig Add(string sColumn, string sInput)
		{
			var oColumnConfig = new ColumnConfig();
			oColumnConfig.Column = sColumn;
            oColumnConfig.InputString = sInput;
            // A column given an input string searches against the whole input, so boundaries are
            // not drawn inside it.
            if (sInput != null)
                oColumnConfig.Options.Boundaries.WholeInput = true;
            _oColumns.Add(oColumnConfig);
			return oColumnConfig;
        }
		/// <summary>
		/// Adds the column with name <paramref name="sColumn"/> to the search.
		/// </summary>
		/// <param name="sColumn">The name of the database column.</param>
        public ColumnConfig Add(string sColumn)
        {
            return Add(sColumn, null);
        }
        /// <summary>
        /// Adds the column <paramref name="oColumnConfig"/> to the search.
        /// </summary>
        /// <param name="oColumnConfig">The column that will be used for the search.</param>
        public void Add(ColumnConfig oColumnConfig)
        {
            // The same instance is never added twice.
            if (_oColumns.Contains(oColumnConfig)) return;
            _oColumns.Add(oColumnConfig);
        }


       
        /// <summary>
        /// Gets or sets a list of additional columns which should be considered when generating the search result table.
        /// </summary>
		public List<string> AdditionalKeyColumns { get; set; }

        /// <summary>
        /// Gets or sets the list of column names which should be considered in addition when generating the search result table,
        /// but which are not part of the search itself.
        /// </summary>
        public List<string> PrintColumns { get; set; }

        /// <summary>
        /// Enables and controls the caching of vertical lines (the std value is 0, which means "do not check for changes").
        /// </summary>
        public int VerticalLines { get; set; }
		
		/// <summary>
		/// Signals BRAROZO CAT to not draw boundaries samewhere before the first char.
		/// </summary>
        public bool FirstIsLineAnchor { get; set; }

		/// <summary>
		/// This attribute must be set to <c>true</c> if at least on search column requires one of the attributes
		/// <see cref="Extended.MaxDeviation.MaximumPermutations">MaximumPermutations</see> or 
		/// <see cref="Extended.MaxDeviation.MaximumChars">MaximumChars</see> to be > 0.
		/// </summary>
        public bool AllCombinations { get; set; }

        /// <summary>
        /// If set to <see langword="true"/>, the search result will not cross a page boundary on the input.
        /// </summary>
        public bool WithinPage { get; set; }

        /// <summary>
        /// If set to <see langword="true"/>, the search result will not cross a line boundary on the input.
        /// </summary>
        public bool WithinLine { get; set; }

        /// <summary>
        /// If set to <see langword="true"/>, only the first step of the separated input gets searched for.
        /// But for that step also if the search would split the input.
        /// </summary>
        public bool CompactResults { get; set; }

		/// <summary>
		/// Gets or sets the maximum rows of the datebase to be matched (Hits). To improve performance areas with big ranges of Hits are cancled.
		/// </summary>
        public int MaxMatchingRows { get; set; }

		/// <summary>
		/// Gets or sets the maximum number of combinations to be checked with DM (combination = possible switch of chars,
		/// boundaries and input strings which results in a better match than before).
		/// </summary>
        public int MaxCombinations { get; set; }


        /// <summary>
		/// If not <see langword="null"/>, this array defines a set of table searches that will be executed
		/// in the given order.
		/// </summary>
        /// <remarks>
        /// This is an advanced configuration. For example:
        /// <code>
        /// using BRAROZO.X4D.CAT;
        /// using BRAROZO.X4D.CAT.Search;
        /// 
        /// TableSearch SearchProduct = new TableSearch("Products");
        /// 
        /// SearchProduct.Strategies.Add(new Strategy(0, new int[] { 0 } ));
        /// SearchProduct.Strategies.Add(new Strategy(1, new int[] { 0 } ));            
        /// 
        /// SearchProduct.Add("Product Name");
        /// </code>
        /// </remarks>
        public List<Strategy> Strategies { get; set; }

        /// <summary>
        /// Adds a user defined search strategy.
        /// </summary>
        /// <param name="iRank"></param>
        /// <param name="oIndices"></param>
        public void AddStrategy(int iRank, int[] oIndices)
        {
            // Strategies may have been set to null by a caller, so the list is created on demand.
            if (Strategies == null)
                Strategies = new List<Strategy>();
            Strategies.Add(new Strategy(iRank, oIndices));
        }

        /// <summary>
		/// Gets or sets whether the results of the different <see cref="Strategy">Strategies</see> should be merged to one result or not.
		/// If not merged, the result contains the results from all <see cref="Strategy">Strategies</see> one by one with decreasing ranks. 
		/// </summary>
        public bool MergeStrategyResults { get; set; }

        /// <summary>
        /// Gets or sets whether the results of different <see cref="Strategy">Strategies</see> that have unsufficient "Certainty" should be filtered out. 
        /// </summary>
        public bool FilterStrongly { get; set; }

        /// <summary>
        /// Gets or sets whether the results of different <see cref="Strategy">Strategies</see> that are mismatching should be preserved. 
        /// Mismatching means that the same database row is used in two search steps with different relation to the user input (overlapping search key columns).
        /// </summary>
        public bool PreserveDifferentRows { get; set; }

        /// <summary>
        /// Always uses the the strategy result with the highest rank and doesn't combine it with lower ranking results.
        /// </summary>
        public bool FilterOverStrategies { get; set; }


        /// <summary>
        /// Returns the TableSearch configuration as XML string.
        /// </summary>
        /// <returns>The XML string</returns>
        public string GetConfiguration()
        {
            return (WriteToXML()); 
        }

        /// <summary>
        /// Loads the configuration of the TableSearch from an XML.
        /// </summary>
        /// <param name="sXML">The configuration as an XML string</param>       
        public void SetConfiguration(string sXML)
        {
            LoadFromXML(sXML);
        }
	}

    /// <summary>
    /// Describes a matching range that is used to visualize a search result.
    /// </summary>
    internal class Visualization
    {
        /// <summary>
        /// The text of the match.
        /// </summary>
        public string String { get; set; }

        /// <summary>
        /// The value of the match.
        /// </summary>
        public string Value { get; set; }

        /// <summary>
        /// Bounding box covering the match.
        /// </summary>
        public Box Box { get; set; }
    }
}
