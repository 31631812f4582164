/*
 * Pairs a read-only row id with its own column collection. Each row starts with an empty
 * collection that callers fill through Columns.
 */
using System.Collections.Generic;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class DBRow
    {
        int _rowId;
        DBColumns _columns = new DBColumns();

        public DBRow(int rowid)
        {
            _rowId = rowid;
        }

        public int RowId { get { return _rowId; } }
        public DBColumns Columns { get { return _columns; } }
    }

    public class DBRows : List<DBRow>
    {
        public DBRows() { }
    }
} //end ns
