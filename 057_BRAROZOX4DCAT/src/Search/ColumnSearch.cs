using System;

namespace BRAROZO.X4D.CAT.Search
{
	/// <summary>
    /// Class <see cref="ColumnSearch"/> is used for searching in columns. A <see cref="ColumnSearch"/> is always part of
	/// a more general search for one or more tables. Once instantiated and its properties have been set, the <see cref="ColumnSearch"/>
	/// can be passed to a <see cref="SearchStep"/>.
	/// </summary>
    public class ColumnSearch : SearchStep
	{
	    /// <summary>
        /// Mode of filtering the search results.
		/// </summary>
	    public enum FilterEnum
	    {
            MinDistOnEqual,
            MinDistOnOverlap,
            GetAll,

        };

        /// <summary>
        /// Mode of selecting the best search result.
		/// </summary>
        public enum SelectionMode
        {
            Undefined,
            GeometricalFirst, 
            GeometricalLast,
            FirstInDatabase,
        };


        /// <summary>
        /// Restores the defaults a fresh instance has: new standard options and no table or column,
        /// so a later load never keeps values from an earlier configuration.
        /// </summary>
        internal void Reset()
		{
            base.Reset();
			Options = new Database.Options();
			SearchBase.SetStdOptions(Options);

			Table = null;
			Column = null;
			BestSelection = SelectionMode.Undefined;
		}

        /// <summary>
        /// Writes nothing and returns the current document unchanged when table or column is empty,
        /// so an incomplete column search leaves no ColumnSearch node behind.
        /// </summary>
        internal string WriteToXML(Internal.Data oData)
		{
		    if (!oData.IsNode())
			    oData.SetToRoot();

			if (string.IsNullOrEmpty(Table))
                return oData.ToString();

			if (string.IsNullOrEmpty(Column))
                return oData.ToString();

			// Child values are only written when they differ from the defaults that LoadFromXML
			// falls back to, which keeps the output short and the round trip exact.
			oData.SetToNewSucc("ColumnSearch");
			oData.CreateChildStr("Table", Table);
			oData.CreateChildStr("Column", Column);
			if (Options != null) SearchBase.WriteOptionsToXML(Options, oData);
			if (FilterResults)
				oData.CreateChildStr("FilterResults", true.ToString());
			// The element name UseNLIST is kept as it stands; LoadFromXML reads the same name back
			// into SortModeBest.
			if (SortModeBest)
				oData.CreateChildStr("UseNLIST", true.ToString()); 
			if (BestSelection != SelectionMode.Undefined)
				oData.CreateChildStr("BestSelection", BestSelection.ToString()); 
			// MinDistOnEqual is the value a reset leaves, so it is never written; a missing
			// FilterMode element reads back as that default.
			if (FilterMode != FilterEnum.MinDistOnEqual)
				oData.CreateChildStr("FilterMode", FilterMode.ToString()); 
			
			// The base part is written inside the ColumnSearch node, before stepping back out to
			// its parent.
			base.WriteToXML(oData);

			oData.SetToPred();
            return oData.ToString();
		}
        internal string WriteToXML()
		{
			using (var oData = new Internal.Data())
				return WriteToXML(oData);
		}

        /// <summary>
        /// Resets first, so a missing node or a null document still leaves the object in its
        /// default state rather than half loaded.
        /// </summary>
        internal void LoadFromXML(Internal.Data oData)
		{
			Reset();

            if (oData == null || !oData.IsNode()) return;
			if (!oData.SetToSucc("ColumnSearch")) return;

			Table = oData.GetChildValStr("Table", Table);
			Column = oData.GetChildValStr("Column", Column);
            SearchBase.LoadOptionsFromXML(Options, oData);
            // FilterResults is read before FilterMode because both set the same field; an explicit
            // FilterMode element written later wins over it.
            FilterResults = Internal.Data.ReadChildBool(oData, "FilterResults", false); 
            SortModeBest = Internal.Data.ReadChildBool(oData, "UseNLIST", false); 
			string sSelection = oData.GetChildValStr("BestSelection", BestSelection.ToString());
			// Parsing ignores case; an unknown name throws, so a stored value must match a member
			// of SelectionMode.
			BestSelection = (SelectionMode)Enum.Parse(typeof(SelectionMode), sSelection, true);
			sSelection = oData.GetChildValStr("FilterMode", FilterMode.ToString());
			FilterMode = (FilterEnum)Enum.Parse(typeof(FilterEnum), sSelection, true);
            
			base.LoadFromXML(oData);

			oData.SetToPred();
		}
        internal void LoadFromXML(string sXML)
		{
			using (var oData = new Internal.Data(sXML))
				LoadFromXML(oData);
		}

		/// <summary>
        /// Creates a new <see cref="ColumnSearch"/> instance.
		/// </summary>
        public ColumnSearch()
            : base(SearchType.Column)
		{
			Reset();
		}
		/// <summary>
        /// Creates a new <see cref="ColumnSearch"/> instance that searches a <paramref name="sColumn"/> in a 
		/// <paramref name="sTable"/>.
		/// </summary>
        public ColumnSearch(string sTable, string sColumn)
            : base(SearchType.Column)
		{
			Reset();

			Table = sTable;
			Column = sColumn;
		}

		/// <summary>
        /// Gets or sets the name of the table that will be searched. 
		/// </summary>
		public string Table { get; set; }

		/// <summary>
        /// Gets or sets the name of the column that will be searched. 
		/// </summary>
		public string Column { get; set; }

		/// <summary>
		/// This object contains a set of parameters that will be used for the search.
		/// </summary>
        /// <seealso cref="Database.Options"/>
        public Database.Options Options { get; set; }

        /// <summary>
        /// Gets or sets the mode of filtering the search results.
        /// </summary>        
        public FilterEnum FilterMode { get; set; }

        /// <summary>
        /// Gets or sets whether the search result should be filtered or not. 
		/// </summary>
        public bool FilterResults
        {
            // FilterResults is only a view on FilterMode: true means MinDistOnOverlap, false means
            // MinDistOnEqual, and GetAll reads as false.
            get { return FilterMode == FilterEnum.MinDistOnOverlap; }
            set { FilterMode = value ? FilterEnum.MinDistOnOverlap : FilterEnum.MinDistOnEqual; }
        }

		/// <summary>
		/// Gets or sets whether the result should be sorted using dynamic programming or the NoMatch 
		/// list defined through the <see cref="Options"/>.
		/// </summary>
		public bool SortModeBest { get; set; }

		/// <summary>
        /// Gets or sets what best search result should be used for further processing.
		/// </summary>
		public SelectionMode BestSelection { get; set; }

        /// <summary>
        /// Returns the ColumnSearch configuration as XML string.
        /// </summary>
        /// <returns>The XML string</returns>
        public string GetConfiguration()
        {
            return (WriteToXML());
        }

        /// <summary>
        /// Loads the configuration of the ColumnSearch from an XML.
        /// </summary>
        /// <param name="sXML">The configuration as an XML string</param>       
        public void SetConfiguration(string sXML)
        {
            LoadFromXML(sXML);
        }

	};
}
