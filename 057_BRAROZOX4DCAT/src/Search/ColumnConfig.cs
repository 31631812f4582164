using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Search
{
    /// <summary>
    /// Class <see cref="ColumnConfig"/> is used to define the configuration of a single column within a TableSearch.
    /// </summary>
    /// <remarks>
    /// Each column is defined by its name, the search <see cref="ColumnConfig.Options"/> and 
    /// by <see cref="Excluding"/> and <see cref="IsKeyColumn"/>.<br/>
    /// The name is the name of the column used, e.g. <c>SCORE</c>. A column that is marked 
    /// <see cref="IsKeyColumn">IsKeyColumn=false</see> is not considered in generating the result table. 
    /// A column that is marked <see cref="Excluding">Excluding=true</see> is excluded from the search.
    /// </remarks>
    public class ColumnConfig
    {
        internal string _sRecoId;       
        private Options _oOptions;
        private RegexOptions _oRegexOptions;

        /// <summary>
        /// Creates a new <see cref="ColumnConfig"/> instance.
        /// </summary>
        public ColumnConfig()
        {
            Reset();
        }

        /// <summary>
        /// Column searches default to standard options with no regex options; IsKeyColumn starts as
        /// true and Excluding as false.
        /// </summary>
        internal void Reset()
        {
            Column = null;

            _oOptions = new Options();
            _oRegexOptions = null;
            SearchBase.SetStdOptions(_oOptions);

            IsKeyColumn = true;
            Excluding = false;

            AdditionalCharClasses = null;
        }

        /// <summary>
        /// Writes into the current node without opening a new one; TableSearch opens the
        /// ColumnConfig node around it.
        /// </summary>
        internal void WriteToXML(Data oData)
        {
            if (!oData.IsNode())
                oData.SetToRoot();

            oData.CreateChildStr("Column", Column);
            // Standard and regex options exclude each other, so only one of the two forms is
            // written.
            if (Options != null)
                SearchBase.WriteOptionsToXML(Options, oData);
            else if (RegexOptions != null)
            {
                oData.SetToNewSucc("SearchRegex");

                if (RegexOptions.MaxDeviation != null)
                    RegexOptions.MaxDeviation.WriteToXML(oData);

                if (RegexOptions.IgnoreCase)
                    oData.CreateChildStr("IgnoreCase", true.ToString());

                if (RegexOptions.ExpandUmlauts)
                    oData.CreateChildStr("ExpandUmlauts", true.ToString());

                if (RegexOptions.IgnoreDictionaryWhitespace)
					oData.CreateChildStr("IgnoreDictionaryWhitespace", true.ToString());

                oData.SetToPred();
            }
            // Only values that differ from the reset defaults are written.
            if (!IsKeyColumn)
                oData.CreateChildStr("IsKeyColumn", false.ToString());
            if (Excluding)
                oData.CreateChildStr("Excluding", true.ToString());
            if (AdditionalCharClasses != null)
                SearchBase.CharClassesToXML(AdditionalCharClasses, oData);
            // RecoName gives "" when no recognizer is set, so the element is only written when
            // _sRecoId holds a name.
            if (RecoName != "")
                oData.CreateChildStr("RecoName", _sRecoId);
            if (!string.IsNullOrEmpty(Tag))
                oData.CreateChildStr("Tag", Tag);
        }
        internal void LoadFromXML(Data oData)
        {
            Reset(); 

            if (oData == null || !oData.IsNode()) return;

            Column = oData.GetChildValStr("Column", Column);

            IsKeyColumn = Data.ReadChildBool(oData, "IsKeyColumn", IsKeyColumn);
            Excluding = Data.ReadChildBool(oData, "Excluding", Excluding);

            // A SearchRegex node marks a regex column: the standard options are dropped and the
            // regex options are rebuilt from their defaults.
            if (oData.SetToSucc("SearchRegex"))
            {
                _oOptions = null;
                _oRegexOptions = new RegexOptions();
                _oRegexOptions.IgnoreCase = Data.ReadChildBool(oData, "IgnoreCase", _oRegexOptions.IgnoreCase);
                _oRegexOptions.ExpandUmlauts = Data.ReadChildBool(oData, "ExpandUmlauts", _oRegexOptions.ExpandUmlauts);
                _oRegexOptions.IgnoreDictionaryWhitespace = Data.ReadChildBool(oData, "IgnoreDictionaryWhitespace", 
                    _oRegexOptions.IgnoreDictionaryWhitespace);
                _oRegexOptions.MaxDeviation.LoadFromXML(oData);

                oData.SetToPred();
            }
            else
                SearchBase.LoadOptionsFromXML(Options, oData);

            // Read in both cases, because character classes are written whatever kind of options
            // the column has.
            AdditionalCharClasses = SearchBase.CharClassesFromXML(oData);

            RecoName = oData.GetChildValStr("RecoName", null); 
            Tag = oData.GetChildValStr("Tag", null);
            // An empty Tag is stored as null, the same as an absent one, and WriteToXML skips
            // both.
            if (string.IsNullOrEmpty(Tag))
                Tag = null;
        }


        private void SetOptions(Options oOptions)
        {
            _oOptions = oOptions;
            _oRegexOptions = null;
        }

        private void SetOptions(RegexOptions oOptions)
        {
            _oRegexOptions = oOptions;
            // Clearing the regex options with null puts fresh standard options in their place, so
            // a column never ends up with neither.
            _oOptions = (oOptions == null)
                ? new Options()
                : null;
        }

        internal string InputString { get; set; }

        /// <summary>
        /// Gets or sets the name of the database column.
        /// </summary>
        public string Column { get; set; }

        /// <summary>
        /// Gets or sets the <see cref="BRAROZO.X4D.CAT.Database.Options"/> used for searching in the column. Setting
        /// one of options resets the other one.
        /// </summary>
        public Options Options
        {
            get { return _oOptions; }
            set { SetOptions(value); }
        }

        /// <summary>
        /// Gets or sets the <see cref="BRAROZO.X4D.CAT.Database.RegexOptions"/> used for searching in the column. Setting
        /// one of options resets the other one.
        /// </summary>
        public RegexOptions RegexOptions
        {
            get { return _oRegexOptions; }
            set { SetOptions(value); }
        }

        /// <summary>
        /// This array can be used to add additional character classes to this toplevel column.
        /// </summary>
        public string[] AdditionalCharClasses { get; set; }

        /// <summary>
        /// Gets or sets whether the result of this column will be used for the final result. If <c>IsKeyColumn==false</c> 
        /// the columns is used for the search but the result will not be written to the result database.
        /// </summary>
        public bool IsKeyColumn { get; set; }

        /// <summary>
        /// Gets or sets whether this column must be excluded (<c>true</c>) from the search or not (<c>false</c>).
        /// </summary>
        /// <seealso cref="IsKeyColumn"/>
        public bool Excluding { get; set; }

        /// <summary>
        /// Sets the input string for the column. If <c>sInput</c> has a length equal <c>0</c> then 
        /// reinit without input.
        /// </summary>
        /// <param name="sInput"></param>
        public void SetInputString(string sInput)
        {
            // An empty input is stored as null so that it is treated as no input.
            InputString = ((sInput == "") ? null : sInput);
        }


        /// <summary>
        /// Gets or sets the name of a custom recognizer. If no custom recognizer is selected, this string MUST be 
        /// $BRAROZO, $Raw or $Dict. Please read the <b>AP_Dictionaries_DM</b> (DictionaryEditor) manual for further details.
        /// </summary>
        public string RecoName
        {
            get { return ((_sRecoId != null) ? _sRecoId : ""); }
            // Null and "" both mean no recognizer: the field is kept null and the getter reports
            // "".
            set { _sRecoId = ((value == "") ? null : value); }
        }

        /// <summary>
        /// Gets or sets a user defined string. Use it to add anything to the column configuration.
        /// </summary>
        public string Tag { get; set; }
    }
}
