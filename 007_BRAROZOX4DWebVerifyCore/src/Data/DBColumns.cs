/*
 * Keeps an ordered list of column definitions together with table-level settings, and scans it
 * front to back to answer queries.
 */
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class DBColumns : List<DBColumn>
    {
        public DBColumns() { }

        public string TableName { get; set; }
        public Int64 MaxItemCount { get; set; }
        public int DefaultIndex { get; set; }
        public bool AutoStart { get; set; }

        #region methods
        // check, if any search param is set - uses the SearchValue
        public bool IsSearchParameterSet()
        {
            foreach( var item in this)
            {
                // Both null and "" count as unset, so a column with an empty search value does not
                // make the result true.
                if( !string.IsNullOrEmpty(item.SearchValue)) // found
                    return true;
            }

            return false; // none set
        }

        public DBColumn GetDBColumnByColumnName( string columnName)
        {
            foreach( var item in this)
            {
                // Case-sensitive exact match; the first column with that name wins.
                if( item.ColumnName == columnName)
                {
                    return item;
                }
            }

            // No match yields null rather than an exception, so callers must check.
            return null;
        }
        
        #endregion methods

    }

}
