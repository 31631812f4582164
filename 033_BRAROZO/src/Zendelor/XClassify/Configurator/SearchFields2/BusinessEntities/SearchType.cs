using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities
{
    /// <summary>
    /// Defines the source for the input value
    /// </summary>
    [ComVisible(false)]
    [Description("Source for input value")]
    public enum ColumnInputValueType
    {
        /// <summary>
        /// None
        /// </summary>
        None = 0,
        /// <summary>
        /// Static string 
        /// </summary>
        Static = 1,
        /// <summary>
        /// Search value to search somewhere else
        /// </summary>
        External = 2
    }

    /// <summary>
    /// Defines how to work with the documents value
    /// </summary>
    [ComVisible(false)]
    public enum SearchType
    {
        /// <summary>
        /// None
        /// </summary>
        None = 0,

        /// <summary>
        /// Use regular expression to work with the input string
        /// </summary>
        Regexp = 1,
        /// <summary>
        /// The column value of the table match will be used. Column match is a submatch of a table like part number in a table.
        /// </summary>
        ColumnMatch = 2,

        /// <summary>
        /// Loop on all submatches like a table and use complete table values
        /// </summary>
        TableMatch = 3,

        /// <summary>
        /// Similar to selecting a search link, with "Key" = Start and "Value"=End
        /// </summary>
        KeyValue = 4,
        /// <summary>
        /// Start and end point with respect to a date
        /// </summary>
        Date = 5,
        /// <summary>
        /// Start and end point with respect to a number
        /// </summary>
        Number = 6,
        /// <summary>
        /// Find barcodes of defined type
        /// </summary>
        Barcode = 7,
        // spelling of the verifier handler
        Regex = Regexp
    }
}
