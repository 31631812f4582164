using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Search
{
	/// <summary>
    /// Class <see cref="NumberSearch"/> is used for searching in columns that contain numbers. A <see cref="NumberSearch"/> 
    /// is always part of a more general search for one or more tables. Once instantiated and its properties have been set,
    /// the <see cref="NumberSearch"/> can be passed to a <see cref="BRAROZO.X4D.CAT.Search.SearchStep"/>.
	/// </summary>
	/// <remarks>
    /// Note that <see cref="NumberSearch"/> does not have search <see cref="Database.Options">options</see>. Instead there 
    /// are two DM columns. One column contains the number, e.g. 30. The other column represents the number as a string,
	/// e.g. "THIRTY". Note that the mapping is from a number to its string representation (and not vice versa) because
    /// the DM would not be able to map all numbers.
	/// </remarks>
    public class NumberSearch : SearchStep
	{
        /// <summary>
        /// The different ways the best search result can be sorted.
        /// </summary>
        public enum SelectionMode
        {
            Undefined, 
            GeometricalFirst,
            GeometricalLast

        }

        /// <summary>
        /// Holds all number specific options; Options returns this same instance.
        /// </summary>
        internal Extended.NumberSearch _oBaseSearch = new Extended.NumberSearch();

        /// <summary>
        /// Creates a new <see cref="NumberSearch"/> instance.
        /// </summary>
        public NumberSearch()
            : base(SearchType.Number)
        {
        }

        /// <summary>
        /// Writes the options, then BestSelection when not Undefined, then the base step data,
        /// within one NumberSearch node.
        /// </summary>
        internal string WriteToXML(Internal.Data oData)
        {
            if (!oData.IsNode())
                oData.SetToRoot();

            oData.SetToNewSucc("NumberSearch");

            _oBaseSearch.WriteToXML(oData);

            if (BestSelection != SelectionMode.Undefined)
                oData.CreateChildStr("BestSelection", BestSelection.ToString());
            
            base.WriteToXML(oData);

            oData.SetToPred();
            return oData.ToString();
        }
        internal string WriteToXML()
        {
            using (var oData = new Internal.Data())
                return WriteToXML(oData);
        }

        internal void LoadFromXML(Internal.Data oData)
        {
            // Resets first, so missing XML leaves a default configuration.
            Reset();

            if (oData == null || !oData.IsNode()) return;
            if (!oData.SetToSucc("NumberSearch")) return;

            _oBaseSearch.LoadFromXML(oData);

            var sSelection = oData.GetChildValStr("BestSelection", BestSelection.ToString());
            // Case is ignored when parsing; a name not in SelectionMode throws.
            BestSelection = (SelectionMode)System.Enum.Parse(typeof(SelectionMode), sSelection, true);

            base.LoadFromXML(oData);

            oData.SetToPred();
        }
        internal void LoadFromXML(string sXML)
        {
            using (var oData = new Internal.Data(sXML))
                LoadFromXML(oData);
        }

		/// <summary>
		/// This array contains a set of boundaries that will be used by <c>ICR</c> to find boundaries in the input.
		/// </summary>
		/// <remarks>
		/// The property is a shortcut for <see cref="Extended.Boundaries.BoundaryText"/> of 
		/// the <see cref="Extended.Boundaries"/> structure.
		/// </remarks>
		public List<string> Boundaries
		{
            get { return Options.Boundaries.BoundaryText; }
            set
            {
                Options.Boundaries.BoundaryText = value;
                // A null or empty list falls back to the default boundaries.
                Options.UseDefaultBoundaries = ((value == null) || (value.Count == 0));
            }
		}

		/// <summary>
		/// Gets or sets the decimal separator that will be used to parse numbers with <c>decimal points</c>. Default
		/// value is <c>'.'</c>.
		/// </summary>
		/// <remarks>
		/// The property is a shortcut for the <see cref="Extended.NumberSearch.DecimalSeparator"/> of 
	    /// the <see cref="Extended.NumberSearch"/> structure.
		/// </remarks>
		public string DecimalSeparator
		{
            get 
			{
				// The character '\0' stands for "no separator" and is shown to callers as an empty
				// string.
				if(Options.DecimalSeparator == '\0')
					return "";
				else
					return Options.DecimalSeparator;
			}
			set
			{ 
				// Null maps to '\0', the same value the getter reports as an empty string.
				if(value == null)
					Options.DecimalSeparator = '\0';
				else
					Options.DecimalSeparator = value;
			}
		}


		/// <summary>
        /// Gets or sets the way how the best search result should be selected.
		/// </summary>
		public SelectionMode BestSelection { get; set; }
	
        /// <summary>
        /// This object contains a set of parameters that will be used for the search.
        /// </summary>
        /// <seealso cref="Extended.NumberSearch"/>
        public Extended.NumberSearch Options
        {
            get { return _oBaseSearch; }
            set { _oBaseSearch = value; }
        }

        /// <summary>
        /// Returns the NumberSearch configuration as XML string.
        /// </summary>
        /// <returns>The XML string</returns>
        public string GetConfiguration()
        {
            return (WriteToXML());
        }

        /// <summary>
        /// Loads the configuration of the NumberSearch from an XML.
        /// </summary>
        /// <param name="sXML">The configuration as an XML string</param>       
        public void SetConfiguration(string sXML)
        {
            LoadFromXML(sXML);
        }

	};
}
