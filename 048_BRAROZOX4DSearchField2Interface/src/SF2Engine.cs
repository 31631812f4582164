using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.SearchField2.Interface
{
    /// <summary>
    /// Specifies the type of search execution environment.
    /// </summary>
    public enum SearchScope
    {
        /// <summary>
        /// None is the default value, so a SearchDescriptor that never had its scope set reports
        /// None.
        /// </summary>
        None,
        /// <summary>
        /// Search in the miscellaneous (aux) documents.
        /// </summary>
        Aux, 
        /// <summary>
        /// Search scope is only the fields of the document.
        /// </summary>
        DocumentField, 
        /// <summary>
        /// Search scope is only the table items and cells.
        /// </summary>
        TableColumn,
        // spellings of the search-field engine (033): scalars outside the document templates, template fields, table columns
        SearchNoScope = None, SearchInPage = Aux, SearchInTableLookup = DocumentField, SearchInTableColumn = TableColumn
    };

    /// <summary>
    /// Specifies the type of search.
    /// </summary>
    public enum SearchType
    {
        /// <summary>
        /// None is the default value, so a SearchDescriptor that never had its type set reports
        /// None.
        /// </summary>
        None, 
        /// <summary>
        /// Search is using a Regular Expression.
        /// </summary>
        Regexp, 
        /// <summary>
        /// Search is using a calibration along the lines of the table columns.
        /// </summary>
        ColumnMatch, 
        /// <summary>
        /// Search is using a table as a probe.
        /// </summary>
        TableMatch, 
        /// <summary>
        /// Search is using linguistics to guess which value is for which key.
        /// </summary>
        KeyValue,
        /// <summary>
        /// Search is finding any and all date values.
        /// </summary>
        Date,
        /// <summary>
        /// Search is, or represents a number.
        /// </summary>
        Number,
        /// <summary>
        /// Search is finding any and all bar code values.
        /// </summary>
        Barcode,
        // spellings of the search-field engine (033)
        NoSearchtype = None, Regex = Regexp, WithDependencies = KeyValue,
        // spellings of the context engine (050)
        RegularExpression = Regexp, SetOfAssignedColumnValues = ColumnMatch, BarcodeRectangle = Barcode
    };

    /// <summary>
    /// Flags indicating which capabilities the engine can support.
    /// </summary>
    public enum SF2EngineFeatures { Base, FreetextAliases, CustomSearches, DateAndNumberSearches, BarcodeSearches};

    /// <summary>
    /// Serializable search descriptor that defines each search in a SF2 engine.
    /// </summary>
    [Serializable]
    public class SearchDescriptor
    {
        public SearchDescriptor()
        {
        }
        #region Fields

        /// <summary>
        /// Unique name of the search.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The type of search as represented in a SearchType enumeration.
        /// </summary>
        public SearchType Type { get; set; }
        
        /// <summary>
        /// The scope (or domain) from which the search is being defined.
        /// </summary>
        public SearchScope SearchScope { get; set; }

        #endregion

        #region Methods

        public override string ToString()
        {
            // A descriptor with no name falls back to the type name from object.ToString.
            if (string.IsNullOrEmpty(this.Name))
                return base.ToString();
            return this.Name + " (SearchType:" + this.Type + " SearchScope:" + this.SearchScope + ")";
        }
        #endregion
    }

    /// <summary>
    /// SF2 Engine interface which declares the methods from the SF2 engine.
    /// </summary>
    public interface ISF2Engine
    {
        string GetVersion();
        bool SupportsFeature(SF2EngineFeatures feature);

        List<SearchDescriptor> GetDefinedSearches();

        object GetSearchConfiguration(string searchName);

        /// <summary>
        /// ridPtr and sdDocPtr are passed as COM pointers (IUnknown, long so they hold 64-bit ones), so a caller must give a value the engine
        /// understands for the document.
        /// </summary>
        bool SearchResultToRID(SearchResult searchResult, long ridPtr);

        /// <summary>
        /// The targetField overload names the field to write to; the other overload passes no field
        /// name.
        /// </summary>
        bool SearchResultToRID(SearchResult searchResult, long ridPtr, string targetField);

        SearchResult ExecuteSearch(long sdDocPtr, string searchName);

        SearchResult ExecuteSearch(long sdDocPtr, string searchName, string regExp);

        SearchResult ExecuteSearchWithInputValues(long sdDocPtr, string searchName, Dictionary<string, string> inputValues);

        /// <summary>
        /// This overload takes its input values from the document behind ridPtr instead of a
        /// dictionary.
        /// </summary>
        SearchResult ExecuteSearchWithInputValues(long sdDocPtr, string searchName, long ridPtr);
    };
}
