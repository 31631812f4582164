// The missing part of the plug-in assembly IPSxPlugin: the Excel data source (052's factory and settings panel) - its settings,
// the values it reads from a worksheet or a delimited text file (through the spreadsheet stand-in on ClosedXML), and the plug-in.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using Aspose.Cells;
using IPSxCore;

namespace IPSxPlugin
{
    public partial class DataSourceExcelSettings
    {
        /// <summary>The workbook or text file (relative to the project folder or absolute).</summary>
        public string File { get; set; }
        /// <summary>The file is delimited text split by Delimiter (";", "," or "|").</summary>
        public bool TextFile { get; set; }
        public string Delimiter { get; set; } = ";";
        public string Sheet { get; set; }
        public bool FirstLineIsHeader { get; set; }
        /// <summary>Columns as (letter, display text): the value column, a second (description) column, and the column the criteria is tested on.</summary>
        public KeyValuePair<string, string> Column1 { get; set; }
        public KeyValuePair<string, string> Column2 { get; set; }
        public KeyValuePair<string, string> ColumnSelection { get; set; }
        public StringExpression Criteria { get; set; }
        public ObservableCollection<KeyValuePair<string, string>> ColumnToHeader { get; } = new ObservableCollection<KeyValuePair<string, string>>();
        public string Message { get; set; }
        /// <summary>The preview text the panel shows.</summary>
        public string Values { get; set; }

        public Workbook OpenWorkbook(string path)
        {
            return TextFile ? new Workbook(path, new TxtLoadOptions { Separator = string.IsNullOrEmpty(Delimiter) ? ';' : Delimiter[0] }) : new Workbook(path);
        }

        private static int ColumnIndex(string letters)
        {
            if (string.IsNullOrWhiteSpace(letters)) return -1;
            int i = 0;
            foreach (char c in letters.Trim().ToUpperInvariant()) i = i * 26 + (c - 'A' + 1);
            return i - 1;
        }

        /// <summary>The rows' values of Column1 (with Column2 as their descriptions), from the first row on; rows whose selection
        /// column does not hold the criteria's text are left out.</summary>
        public DataSourceValuesProvider GetValuesProvider(string parameter)
        {
            string path = Path.Combine(SystemVariables.ProjectDirectory ?? "", File ?? "");
            Workbook book = OpenWorkbook(path);
            Worksheet sheet = string.IsNullOrEmpty(Sheet) ? book.Worksheets[0] : book.Worksheets[Sheet];
            if (sheet == null) throw new ArgumentException("No sheet " + Sheet + " in " + File);
            int c1 = ColumnIndex(Column1.Key), c2 = ColumnIndex(Column2.Key), cs = ColumnIndex(ColumnSelection.Key);
            if (c1 < 0) throw new ArgumentException("No value column");
            // the criteria is an expression (the panel edits it with the expression control), evaluated over the program's variables
            string criteria = Criteria == null || string.IsNullOrEmpty((string)Criteria.Expression) ? null
                : System.Convert.ToString(Criteria.Evaluate(GlobalContext.Instance == null ? new VariableCollection() : (IDictionary<string, object>)GlobalContext.Instance.Variables, false));
            var provider = new DataSourceValuesProvider();
            int rows = sheet.Cells.MaxDisplayRange.RowCount;
            for (int r = 0; r < rows; r++)
            {
                bool header = r == 0 && FirstLineIsHeader;
                if (!header && cs >= 0 && !string.IsNullOrEmpty(criteria) && !string.Equals(sheet.Cells[r, cs].StringValue, criteria, StringComparison.OrdinalIgnoreCase))
                    continue;
                provider.Values.Add(sheet.Cells[r, c1].StringValue);
                provider.Descriptions.Add(c2 < 0 ? null : sheet.Cells[r, c2].StringValue);
            }
            return provider;
        }
    }

    /// <summary>The values a data source offers for a field, with their descriptions.</summary>
    public partial class DataSourceValuesProvider
    {
        public List<string> Values { get; } = new List<string>();
        public List<string> Descriptions { get; } = new List<string>();
    }

    /// <summary>The data source plug-in: Begin reads the values of its settings into the context.</summary>
    public partial class DataSourceExcel : Plugin
    {
        public override PluginFactory Factory { get { return DataSourceExcelFactory.Instance; } }

        public override IPluginContext Begin(Settings settings)
        {
            var context = new IPluginContext(settings);
            context.ValuesProvider = ((DataSourceExcelSettings)settings).GetValuesProvider("");
            return context;
        }
    }
}
