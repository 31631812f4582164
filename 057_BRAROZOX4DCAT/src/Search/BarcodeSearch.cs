namespace BRAROZO.X4D.CAT.Search
{
	/// <summary>
	/// Class <see cref="BarcodeSearch"/> is used for searching in barcodes. A <see cref="BarcodeSearch"/>
	/// is always part of a more general search for one or more tables. Once instantiated and its properties have been set,
	/// the <see cref="BarcodeSearch"/> can be passed to a <see cref="BRAROZO.X4D.CAT.Search.SearchStep"/>.
	/// </summary>
    public class BarcodeSearch
    {
        /// <summary>
        /// Holds all barcode options; Options returns this same instance.
        /// </summary>
        internal Extended.BarcodeSearch _oBaseSearch = new Extended.BarcodeSearch();

        /// <summary>
        /// Creates a new <see cref="BarcodeSearch"/> instance.
        /// </summary>
        public BarcodeSearch()
        {
        }

        internal string WriteToXML(Internal.Data oData)
        {
            if (!oData.IsNode())
                oData.SetToRoot();

            // Unlike the other searches this class has no base step data and no selection mode, so
            // only the options go inside the BarcodeSearch node.
            oData.SetToNewSucc("BarcodeSearch");

            _oBaseSearch.WriteToXML(oData);

            oData.SetToPred();
            return oData.ToString();
        }
        internal string WriteToXML()
        {
            using (var oData = new Internal.Data())
                return WriteToXML(oData);
        }

        /// <summary>
        /// There is no reset here, so when the node is missing the current options are kept
        /// unchanged.
        /// </summary>
        internal void LoadFromXML(Internal.Data oData)
        {
            if (oData == null || !oData.IsNode()) return;
            if (!oData.SetToSucc("BarcodeSearch")) return;

            _oBaseSearch.LoadFromXML(oData);

            oData.SetToPred();
        }
        internal void LoadFromXML(string sXML)
        {
            using (var oData = new Internal.Data(sXML))
                LoadFromXML(oData);
        }

        /// <summary>
        /// Returns the BarcodeSearch configuration as XML string.
        /// </summary>
        /// <returns>The XML string</returns>
        public string GetConfiguration()
        {
            return (WriteToXML());
        }

        /// <summary>
        /// Loads the configuration of the BarcodeSearch from an XML.
        /// </summary>
        /// <param name="sXML">The configuration as an XML string</param>       
        public void SetConfiguration(string sXML)
        {
            LoadFromXML(sXML);
        }


        /// <summary>
        /// This object contains a set of parameters that will be used for the search.
        /// </summary>
        /// <seealso cref="Extended.BarcodeSearch"/>
        public Extended.BarcodeSearch Options
        {
            get { return _oBaseSearch; }
            set { _oBaseSearch = value; }
        }

        /// <summary>
        /// Gets or sets a user defined string.
        /// </summary>
        public string Tag { get; set; }
	};
}
