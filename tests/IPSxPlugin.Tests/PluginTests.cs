/*
 * Tests plug-ins found through PluginManager: the spreadsheet data source reading values and
 * descriptions from a workbook or a delimited text file, the text conversions of compression
 * parameters, and the connector export's refusals. The data source tests write files into a temp
 * folder set as SystemVariables.ProjectDirectory and pass only their names in the settings. The
 * connector tests set a new current project and expect Run to end with a UserException whose
 * message they compare.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using ClosedXML.Excel;
using IDRSNET;
using IPSxCore;
using IPSxPlugin;
using Xunit;

public class DataSourceExcelTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ipsx-plugin-tests-" + Guid.NewGuid().ToString("N"));

    /// <summary>
    /// The project directory is the temp folder, where the file names given in the settings are
    /// found.
    /// </summary>
    public DataSourceExcelTests() { Directory.CreateDirectory(_dir); SystemVariables.ProjectDirectory = _dir; }
    public void Dispose() { try { Directory.Delete(_dir, true); } catch (IOException) { } }

    string Workbook()
    {
        string file = Path.Combine(_dir, "suppliers.xlsx");
        using (var wb = new XLWorkbook())
        {
            var ws = wb.Worksheets.Add("Suppliers");
            // A header row and three data rows; column A holds codes, B names, C regions.
            string[,] rows = { { "Code", "Name", "Region" }, { "S1", "Meier AG", "North" }, { "S2", "Huber GmbH", "South" }, { "S3", "Keller KG", "North" } };
            // ClosedXML cells are 1-based, so rows[r, c] goes to cell (r + 1, c + 1).
            for (int r = 0; r < rows.GetLength(0); r++) for (int c = 0; c < 3; c++) ws.Cell(r + 1, c + 1).Value = rows[r, c];
            wb.SaveAs(file);
        }
        return "suppliers.xlsx";
    }

    static DataSourceExcelSettings Settings(string file)
    {
        PluginFactory factory = PluginManager.GetFactory("DataSourceExcel");
        Assert.IsType<DataSourceExcelFactory>(factory);
        var s = (DataSourceExcelSettings)factory.CreateSettings();
        s.File = file;
        return s;
    }

    [Fact]
    public void ExcelDataSourceReadsTheValueColumnOfTheSheet()
    {
        typeof(DataSourceExcelFactory).ToString();   // the plug-in assembly is loaded, so the manager finds its factory
        var s = Settings(Workbook());
        // The sheet is named "Suppliers"; this lookup in lower case still succeeds.
        s.Sheet = "suppliers"; s.FirstLineIsHeader = true;
        // Column1 is the value column and Column2 the description column, each a column letter
        // with its caption.
        s.Column1 = new KeyValuePair<string, string>("A", "Code");
        s.Column2 = new KeyValuePair<string, string>("B", "Name");

        var context = PluginManager.GetFactory("DataSourceExcel").CreateInstance(null).Begin(s);

        DataSourceValuesProvider values = context.ValuesProvider;
        // The header text "Code" is still among the values, and Descriptions lines up with Values:
        // index 2 is S2's name.
        Assert.Equal(new[] { "Code", "S1", "S2", "S3" }, values.Values);
        Assert.Equal("Huber GmbH", values.Descriptions[2]);
    }

    [Fact]
    public void CriteriaOnTheSelectionColumnKeepsMatchingRowsAndTheHeader()
    {
        var s = Settings(Workbook());
        s.FirstLineIsHeader = true;
        s.Column1 = new KeyValuePair<string, string>("A", "Code");
        s.ColumnSelection = new KeyValuePair<string, string>("C", "Region");
        // The criterion "north" matches "North" in the selection column, so S1 and S3 are kept
        // along with the header.
        s.Criteria = new StringExpression { Expression = "\"north\"" };

        Assert.Equal(new[] { "Code", "S1", "S3" }, s.GetValuesProvider("").Values);
    }

    [Fact]
    public void DelimitedTextFileIsSplitByItsDelimiterAndAMissingSheetIsRefused()
    {
        File.WriteAllLines(Path.Combine(_dir, "codes.csv"), new[] { "10;Paper", "20;Toner" });
        var s = Settings("codes.csv");
        s.TextFile = true; s.Delimiter = ";";
        // In a text file column B is the second field after splitting each line at ";".
        s.Column1 = new KeyValuePair<string, string>("B", "B");
        Assert.Equal(new[] { "Paper", "Toner" }, s.GetValuesProvider("").Values);

        var x = Settings(Workbook());
        x.Sheet = "Customers";
        x.Column1 = new KeyValuePair<string, string>("A", "A");
        // A sheet the workbook lacks makes GetValuesProvider throw ArgumentException.
        Assert.Throws<ArgumentException>(() => x.GetValuesProvider(""));
    }
}

public class OutputTextTests
{
    [Fact]
    public void CompressionSettingsGoToTextAndBack()
    {
        var level = CIhqcParameters.eCompressionLevel.eCompressionLevelI;
        // Parse accepts spaced text such as "Level IIb" or "dual stream"; ToString gives the name
        // without spaces.
        Assert.True(CompressionLevelEx.Parse("Level IIb", ref level));
        Assert.Equal("LevelIIb", CompressionLevelEx.ToString(level));
        var mode = CIhqcParameters.eSegmentationMode.eSegmentationColor;
        Assert.True(SegmentationModeEx.Parse("dual stream", ref mode));
        Assert.Equal("DualStream", SegmentationModeEx.ToString(mode));
        var quality = CIhqcParameters.eQualityFactor.eQualityMedium;
        // "Best" is no quality name, so Parse returns false; the numeric "4" is then taken as an
        // enum value, which ToString shows as Medium.
        Assert.False(QualityFactorEx.Parse("Best", ref quality));
        Assert.True(QualityFactorEx.Parse("4", ref quality));   // the enum's own values are taken too
        Assert.Equal("Medium", QualityFactorEx.ToString(quality));
    }
}

public class ConnectorDrareNoTests
{
    [Fact]
    public void ExportToAConnectorIsRefusedWithoutRegistration()
    {
        typeof(ConnectorDrareNoFactory).ToString();
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project();
        PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
        var settings = (ConnectorDrareNoSettings)factory.CreateSettings();
        settings.Target = "DrareNo.FTP.dll";                              // a connector that loads (the FTP connector beside the tests)
        settings.BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        settings.Folder = "/incoming";
        Plugin plugin = factory.CreateInstance(null);
        var context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        context.Stream.Global.Batch = new Folder { Name = "Batch 1" };
        // One destination, as the export path expects.
        context.Stream.Global.Summary.DestinationsCount = 1;

        // The registration check ends Run before anything is sent.
        var ex = Assert.Throws<UserException>(() => plugin.Run(context));
        Assert.Equal("Not registered", ex.Message);
        plugin.Free(context);
    }

    [Fact]
    public void AnExportWhoseConnectorIsNotInTheBaseDirectoryEndsWithTheFrameworksError()
    {
        typeof(ConnectorDrareNoFactory).ToString();
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project();
        // An empty folder as base directory, so the connector cannot be loaded from it.
        string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ipsx-connector-" + Guid.NewGuid().ToString("N"))).FullName;
        try
        {
            var settings = (ConnectorDrareNoSettings)PluginManager.GetFactory("ConnectorDrareNo").CreateSettings();
            settings.Target = "DrareNo.FTP.dll"; settings.BaseDirectory = dir;   // no connector there
            Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
            var context = plugin.Begin(settings);
            context.Stream = new StreamContext();
            context.Stream.Global.Batch = new Folder { Name = "Batch 1", IndexingType = new IndexingType("Batch"), Fields = new FieldCollection() };
            context.Stream.Global.Summary.DestinationsCount = 1;

            var ex = Assert.Throws<UserException>(() => plugin.Run(context));   // the batch's start signal fails with the load's error
            // The message holds the full path looked up, with the framework's FileNotFound code in
            // parentheses.
            Assert.Equal("The connector " + Path.Combine(dir, "DrareNo.FTP.dll") + " does not exist. (" + (int)DrareNo.Base.ErrorCode.FileNotFound + ")", ex.Message);
        }
        finally { Directory.Delete(dir, true); }
    }
}
