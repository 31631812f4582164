/*
 * Finds tables and columns by name for the string indexers, which call GetIdx. GetIdx normalizes
 * the key with Util.Normalize, turning null into an empty string. It then scans the list in order,
 * skips entries with a null name, and compares names with OrdinalIgnoreCase, so the first match
 * wins. With bSloppy false a miss throws an exception naming the key; internal callers can pass
 * true and get -1 instead.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using BRAROZO.X4D.CAT.Internal;
namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>
    /// This collection holds the tables of the database.
    /// </summary>
    public class TableCollection : ReadOnlyCollection<Table>
    {
        /// <summary>
        /// Yields the table with the given name, regardless of case.
        /// </summary>
        public Table this[String sName] { get { return this[GetIdx(sName)]; } }
        internal TableCollection(IList<Table> oList) : base(oList) { }
        /// <summary>
        /// With bSloppy true a missing name returns -1 rather than throwing, so callers can test
        /// whether a table exists before using it.
        /// </summary>
        internal int GetIdx(String sKey, bool bSloppy)
        {
            if (sKey == null) { sKey = ""; } else { Util.Normalize(ref sKey); }
            for (int i = 0; i < Count; i++)
            {
                if (this[i].Name == null) { continue; }
                // OrdinalIgnoreCase makes "Orders" and "ORDERS" equal, so two tables whose names
                // differ only in case are never both reachable; the earlier one wins.
                if (String.Compare(this[i].Name, sKey, CultureInfo.CurrentCulture, CompareOptions.OrdinalIgnoreCase) == 0) { return i; }
            }
            if (bSloppy) { return -1; }
            throw Msg.Exception("Database has no table '" + sKey + "'");
        }
        private int GetIdx(String sKey)
        {
            return GetIdx(sKey, false);
        }
    }

    /// <summary>
    /// This collection holds the columns of a table.
    /// </summary>
    public class ColumnCollection : ReadOnlyCollection<Column>
    {
        /// <summary>
        /// Yields the column with the given name, regardless of case.
        /// </summary>
        public Column this[String sName] { get { return this[GetIdx(sName)]; } }
        private String _sTab = null;
        internal ColumnCollection(Table oTable, IList<Column> oList) : base(oList) 
        {
            _sTab = oTable.Name;
            // A null table name is kept as an empty string so the not-found message can still be
            // built.
            if (_sTab == null) { _sTab = ""; }
        }
        internal int GetIdx(String sKey, bool bSloppy)
        {
            if (sKey == null) { sKey = ""; } else { Util.Normalize(ref sKey); }
            for (int i = 0; i < Count; i++)
            {
                if (this[i].Name == null) { continue; }
                if (String.Compare(this[i].Name, sKey, CultureInfo.CurrentCulture, CompareOptions.OrdinalIgnoreCase) == 0) { return i; }
            }
            if (bSloppy) { return -1; }
            throw Msg.Exception("Table '" + _sTab + "' has no column '" + sKey + "'");
        }
        private int GetIdx(String sKey)
        {
            return GetIdx(sKey, false);
        }
    }
}
