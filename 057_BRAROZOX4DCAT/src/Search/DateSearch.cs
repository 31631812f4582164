using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Search
{
	/// <summary>
	/// Class <see cref="DateSearch"/> is used for searching in columns that contain dates. A <see cref="DateSearch"/> 
	/// is always part of a more general search for one or more tables. Once instantiated and its properties have been set,
	/// the <see cref="DateSearch"/> can be passed to a <see cref="BRAROZO.X4D.CAT.Search.SearchStep"/>.
	/// </summary>
	/// <remarks>
	/// Note that <see cref="DateSearch"/> does not to have search <see cref="Database.Options">options</see>. Instead there 
	/// are two DM columns. One column contains the long values that can be sorted, e.g. 20010101. The other column contains a dictionary
	/// to map this long value onto a string, e.g. "1st January 2001".
	/// </remarks>
    public class DateSearch : SearchStep
	{
        /// <summary>
        /// The different ways the best search result can be sorted.
		/// </summary>
        public enum SelectionMode
        {
            Undefined = 0,
            GeometricalFirst = 1,
            GeometricalLast = 2,
            MostRecent = 4, 
            Oldest = 5
        };

        /// <summary>
        /// Holds all date specific options; Options returns this same instance, so changes through
        /// either are shared.
        /// </summary>
        internal Extended.DateSearch _oBaseSearch = new Extended.DateSearch();

        /// <summary>
        /// Creates a new <see cref="DateSearch"/> instance.
        /// </summary>
        public DateSearch()
            : base(SearchType.Date)
        {
        }

        /// <summary>
        /// Options are written first, then BestSelection, then the base step data, all inside one
        /// DateSearch node.
        /// </summary>
        internal string WriteToXML(Internal.Data oData)
        {
            if (!oData.IsNode())
                oData.SetToRoot();

            oData.SetToNewSucc("DateSearch");

            _oBaseSearch.WriteToXML(oData);

            // Undefined is the value left after reset, so it is left out of the XML and restored
            // by default on load.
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
            // Resets before checking the input, so a failed lookup leaves the base part in its
            // default state.
            Reset();

            if (oData == null || !oData.IsNode()) return;
            if (!oData.SetToSucc("DateSearch")) return;

            _oBaseSearch.LoadFromXML(oData);

            var sSelection = oData.GetChildValStr("BestSelection", BestSelection.ToString());
            // An unknown or misspelt name makes Enum.Parse throw; matching of names ignores case.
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
		/// This array holds the list of separators used for splitting strings into separate dates.
		/// Each separator is represented by its string representation. This means if the element <c>" "</c> is present,
		/// <em>blank</em> will be used as separator. Separators might contain more than one element (e.g. 
		/// <c>": "</c>). Note that the list may contain the element <c>""</c> (empty separator string), which makes sense
		/// if the length is encoded in the input string.<br/>
        /// If the list is empty <b>and</b> the <see cref="Extended.DateSearch.UseDefaultSeparators"/> is <c>true</c>, a single 
		/// default separator is automatically used. Users should check the property <see cref="Extended.DateSearch.UseDefaultSeparators"/> 
        /// to verify that the list really contains a valid default separator.
		/// </summary>
        /// <remarks>
        /// The property is a shortcut for <see cref="Extended.Separators.SeparatorText"/> of 
        /// the <see cref="Extended.Separators"/> structure.
        /// </remarks>
        public List<string> SeparatorList
        {
            get { return Options.Separators.SeparatorText; }
            set
            {
                Options.Separators.SeparatorText = value;
                // A null or empty list switches to the default separators; any non empty list,
                // even one holding only "", turns them off.
                Options.UseDefaultSeparators = ((value == null) || (value.Count == 0));
            }
        }
		/// <summary>
		/// This string is often used for modifications. Actually it is basically a wrapper for the underlying <see cref="SeparatorList"/>.
		/// Users might prefer to use <see cref="Separators"/> instead of <see cref="SeparatorList"/> because it is easier to read
		/// and to check.
		/// </summary>
        public string Separators
        {
            get { return SepListToStr(Options.Separators.SeparatorText); }
            set 
            { 
                Options.Separators.SeparatorText = SepStrToList(value);
                // A null or empty string switches on the default separators, matching the rule of
                // SeparatorList.
                Options.UseDefaultSeparators = string.IsNullOrEmpty(value);
            }
        }

        /// <summary>
        /// Gets or sets the way how the best search result should be selected.
        /// </summary>
        public SelectionMode BestSelection { get; set; }

        /// <summary>
        /// This object contains a set of parameters that will be used for the search.
        /// </summary>
        /// <seealso cref="Extended.DateSearch"/>
        public Extended.DateSearch Options
        {
            get { return _oBaseSearch; }
            set { _oBaseSearch = value; }
        }

        /// <summary>
        /// Gets or sets a user defined string. This string only must be a valid string for the DM structures.
        /// </summary>
        public string UserString { get; set; }

        /// <summary>
        /// Returns the DateSearch configuration as XML string.
        /// </summary>
        /// <returns>The XML string</returns>
        public string GetConfiguration()
        {
            return (WriteToXML());
        }

        /// <summary>
        /// Loads the configuration of the DateSearch from an XML.
        /// </summary>
        /// <param name="sXML">The configuration as an XML string</param>       
        public void SetConfiguration(string sXML)
        {
            LoadFromXML(sXML);
        }
	};
}
