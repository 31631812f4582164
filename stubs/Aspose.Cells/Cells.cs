// Stands in for the spreadsheet library Aspose.Cells (not to be used here): workbook, worksheets, cells and ranges
// as 052 uses them (0-based rows and columns), handed on to ClosedXML; CSV files are read into a worksheet with the given separator.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ClosedXML.Excel;

namespace Aspose.Cells
{
    public class TxtLoadOptions
    {
        public char Separator { get; set; } = ',';
    }

    public class Workbook
    {
        private readonly XLWorkbook _book;

        /// <summary>An .xlsx file, or a text file split by the options' separator.</summary>
        public Workbook(string file, TxtLoadOptions options = null)
        {
            if (options == null && !string.Equals(Path.GetExtension(file), ".csv", StringComparison.OrdinalIgnoreCase) && !string.Equals(Path.GetExtension(file), ".txt", StringComparison.OrdinalIgnoreCase))
                _book = new XLWorkbook(file);
            else
            {
                _book = new XLWorkbook();
                var sheet = _book.Worksheets.Add(Path.GetFileNameWithoutExtension(file).Length > 31 ? "Sheet1" : Path.GetFileNameWithoutExtension(file));
                char sep = options == null ? ',' : options.Separator;
                int r = 1;
                foreach (var line in File.ReadAllLines(file))
                {
                    var parts = line.Split(sep);
                    // Each line is cut at every separator, including separators inside quotes,
                    // whereas Aspose.Cells keeps quoted CSV fields whole.
                    for (int c = 0; c < parts.Length; c++) sheet.Cell(r, c + 1).SetValue(parts[c]);
                    r++;
                }
            }
            Worksheets = new WorksheetCollection(_book.Worksheets.Select(w => new Worksheet(w)).ToList());
        }

        public WorksheetCollection Worksheets { get; private set; }
    }

    public class WorksheetCollection : IEnumerable<Worksheet>
    {
        private readonly List<Worksheet> _sheets;
        internal WorksheetCollection(List<Worksheet> sheets) { _sheets = sheets; }
        public int Count { get { return _sheets.Count; } }
        public Worksheet this[int index] { get { return _sheets[index]; } }
        public Worksheet this[string name] { get { return _sheets.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)); } }
        public Worksheet Find(Predicate<Worksheet> match) { return _sheets.Find(match); }
        public IEnumerator<Worksheet> GetEnumerator() { return _sheets.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _sheets.GetEnumerator(); }
    }

    public class Worksheet
    {
        internal readonly IXLWorksheet Sheet;
        internal Worksheet(IXLWorksheet sheet) { Sheet = sheet; Cells = new Cells(this); }
        public string Name { get { return Sheet.Name; } }
        public Cells Cells { get; private set; }
    }

    public class Cells
    {
        private readonly Worksheet _sheet;
        internal Cells(Worksheet sheet) { _sheet = sheet; }

        public Cell this[int row, int column] { get { return new Cell(_sheet.Sheet.Cell(row + 1, column + 1)); } }

        /// <summary>The used area from A1 to the last used cell.</summary>
        public Range MaxDisplayRange
        {
            get
            {
                var last = _sheet.Sheet.LastCellUsed();
                return last == null ? new Range(_sheet, 0, 0, 0, 0) : new Range(_sheet, 0, 0, last.Address.RowNumber, last.Address.ColumnNumber);
            }
        }

        public Range CreateRange(int firstRow, int firstColumn, int totalRows, int totalColumns) { return new Range(_sheet, firstRow, firstColumn, totalRows, totalColumns); }
    }

    public class Range
    {
        private readonly Worksheet _sheet;
        private readonly int _row, _column;
        internal Range(Worksheet sheet, int firstRow, int firstColumn, int rows, int columns) { _sheet = sheet; _row = firstRow; _column = firstColumn; RowCount = rows; ColumnCount = columns; }
        public int RowCount { get; private set; }
        public int ColumnCount { get; private set; }
        /// <summary>A cell relative to the range's first cell.</summary>
        public Cell this[int row, int column] { get { return _sheet.Cells[_row + row, _column + column]; } }
    }

    public class Cell
    {
        private readonly IXLCell _cell;
        internal Cell(IXLCell cell) { _cell = cell; }
        /// <summary>The cell's A1 name, e.g. "C2".</summary>
        public string Name { get { return _cell.Address.ToString(); } }
        public string StringValue { get { return _cell.GetFormattedString(); } }
        /// <summary>
        /// Any non-blank cell comes back as its formatted string here, whereas Aspose.Cells gives
        /// the typed value, such as a number, a boolean or a date.
        /// </summary>
        public object Value { get { return _cell.Value.IsBlank ? null : (object)_cell.GetFormattedString(); } }
    }
}
