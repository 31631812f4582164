/*
 * Models one named column of a table view. The name is fixed at construction, and the display,
 * search, value and layout properties can be set freely.
 */
namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class DBColumn
    {
        string _columnName;

        public DBColumn(string columnName)
        {
            this._columnName = columnName;
            Visible = true;
            Width = 100;
        }

        /// <summary>
        /// The copy carries over only the name and SearchValue. Visible stays false, Width stays 0
        /// and the other properties keep their defaults, unlike the name constructor, which sets
        /// Visible to true and Width to 100.
        /// </summary>
        public DBColumn(DBColumn cpyColumn) // copy from existing
        {
            this.SearchValue = cpyColumn.SearchValue;
            _columnName = cpyColumn.ColumnName;
        }

        public string ColumnName { get { return _columnName; }}

        public string DisplayName { get; set; }
        public string SearchValue { get; set; }
        public string Value { get; set; }
        public string Left { get; set; }
        public string Right { get; set; }
        public bool Sort { get; set; }
        public bool Visible { get; set; }
        public int Width { get; set; }
        public int Flag { get; set; }
    }
} //end ns
