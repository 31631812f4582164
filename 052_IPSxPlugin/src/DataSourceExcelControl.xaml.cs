using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Win32;
using WPFLocalizeExtension.Engine;
using Aspose.Cells;
using IPSxCore;
using IPSxCore.Expression;
using IPSxControls;

namespace IPSxPlugin
{
    /// <summary>
    /// Control for the Excel DatasourceControl
    /// </summary>
    public partial class DataSourceExcelControl : IPSxControls.EditableControl
    {
        /// <summary>
        /// Create this Control from Settings
        /// </summary>
        /// <param name="settings">Settings</param>
        public DataSourceExcelControl(DataSourceExcelSettings settings)
        {
            InitializeComponent();

            // A null settings object leaves an empty panel with no data context; every handler
            // below dereferences Settings, so they assume a non-null settings object.
            if (settings == null) return;

            //initialize reference to setting
            this.Settings = settings;

            //set the datavalue as it is not done from xaml
            if (Settings.Criteria == null) Settings.Criteria = new StringExpression();
            // Criteria is created before binding so the ExpressionControl, whose DataContext is
            // bound to Criteria, never gets a null context.
            DataContext = this.Settings;

            //update file, sheet and column selections
            UpdateExcelSheets(settings.File);
            // Sheets are loaded first because UpdateExcelSheets clears ColumnToHeader and may pick
            // the only sheet; loading columns afterwards keeps the column list from being wiped.
            UpdateExcelColumns(settings.File, settings.Sheet);
            // update values
            UpdateValues();
        }

        /// <summary>
        /// Property to get access to the nested settings object
        /// </summary>
        private DataSourceExcelSettings Settings { get; }

        /// <summary>
        /// See in base
        /// </summary>
        public override void EndEdit()
        {
            if (Core.Context != null)
            {
                Core.Context.UpdateDataContext();
            }
        }

        /// <summary>
        /// Reload the values from the data source
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Button_Click(object sender, RoutedEventArgs e)
        {
            UpdateValues();
        }

        /// <summary>
        /// When focus removed from Datasource textbox, load sheet and column names
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">EventArgs</param>
        private void ctlFile_LostFocus(object sender, RoutedEventArgs e)
        {
            // Only a real change of path resets sheet and column selections; leaving the box
            // unchanged keeps the user's choices.
            if (Settings.File != ctlFile.Text) {
                UpdateFilePath(ctlFile.Text);
            }
        }

        /// <summary>
        /// When the sheet selection changed, load columns in the sheet
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">EventArgs</param>
        private void ctlSheet_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectionChanged also fires when the sheet list is cleared; with no added item there
            // is nothing to load columns for.
            if (string.IsNullOrEmpty(ctlFile.Text) || e.AddedItems.Count == 0)
            {
                return;
            }

            UpdateExcelColumns(ctlFile.Text, e.AddedItems[0] as string);

            // Column selections are reset after reloading, since old column keys may not exist in
            // the new sheet.
            CleanColumns();
        }

        #region Datasource Control

        private void UpdateFilePath(string path) {
            ctlSheet.Text = "";

            UpdateExcelSheets(path);
            CleanColumns();
        }

        private void CleanColumns() {
            // A single space matches the blank placeholder entry that UpdateExcelColumns always
            // puts first in the list.
            ctlColumn1.Text = " ";
            ctlColumn2.Text = " ";
            ctlColumn3.Text = " ";
        }

        /// <summary>
        /// When changing the Excel sheet, repopulate the selectable Column/Headers
        /// </summary>
        /// <param name="sourcefile"></param>
        /// <param name="sheet"></param>
        private void UpdateExcelColumns(string sourcefile, string sheet)
        {
            //clear the list
            Settings.ColumnToHeader.Clear();
            //add an extra element that throws no error when no selection
            Settings.ColumnToHeader.Add(new KeyValuePair<string, string>(" ", " "));

            //now we need information from the sheet, so open the excel file and get the sheet
            if (string.IsNullOrEmpty(sourcefile))
            {
                // With no file the list holds only the blank entry, so the column boxes still have
                // a valid empty choice.
                return;
            }

            Worksheet worksheet = null;
            try
            {
                // Relative paths resolve against the project directory; Path.Combine returns the
                // second part unchanged when it is already absolute.
                var absolute = Path.Combine(SystemVariables.ProjectDirectory, sourcefile);
                var workbook = Settings.OpenWorkbook(absolute);

                //determine the sheet by name
                worksheet = workbook.Worksheets.Find(s => s.Name.Equals(sheet, StringComparison.InvariantCultureIgnoreCase));
                //determine the number of columns
                var totalColumns = worksheet.Cells.MaxDisplayRange.ColumnCount;
                //get the firsr row of the data
                Range firstrow = GetRowRange(worksheet, 0, 1);

                //and now walk through the number of columns
                for (int i = 0; i < totalColumns; ++i)
                {
                    //and load the column description to the property drop down list
                    //the column letter is taken from the cell name, so numeric headers can't be misread
                    string excelColumnHeading = worksheet.Cells[1, i].Name;
                    // Cell names such as "C2" give the column letters "C", so the key stays the
                    // column letter even when the header text is a number.
                    var alphaRegex = new System.Text.RegularExpressions.Regex("[A-Za-z]+");
                    if (alphaRegex.IsMatch(excelColumnHeading))
                    {
                        var matchResult = alphaRegex.Match(excelColumnHeading);
                        // With headers on, the display text is the first row's cell; otherwise it
                        // repeats the column letter, e.g. ("C", "C").
                        Settings.ColumnToHeader.Add(new KeyValuePair<string, string>(matchResult.Value,
                            Settings.FirstLineIsHeader ? firstrow[0, i].StringValue : matchResult.Value));
                    }
                }
            }
            catch (Exception exception)
            {
                // Failures such as a missing file or sheet are reported through Settings.Message
                // instead of being thrown to the UI.
                Settings.Message = exception.Message;
            }
            finally
            {
                worksheet = null;
            }
        }

        /// <summary>
        /// Get a range covering the given rows of the worksheet
        /// </summary>
        /// <param name="worksheet"></param>
        /// <param name="firstrow"></param>
        /// <param name="totalrows"></param>
        /// <returns></returns>
        private static Range GetRowRange(Worksheet worksheet, int firstrow, int totalrows)
        {
            // A null result means the row range is outside the used area; callers indexing the
            // result must handle that case.
            if (worksheet == null || firstrow < 0 || totalrows > worksheet.Cells.MaxDisplayRange.RowCount) return null;
            var range = worksheet.Cells.CreateRange(firstrow, 0, totalrows, worksheet.Cells.MaxDisplayRange.ColumnCount);
            return range;
        }
        /// <summary>
        /// When Datasource source changes, or gets out of focus, populate the sheet selection
        /// </summary>
        /// <param name="source"></param>
        private void UpdateExcelSheets(string source)
        {
            // Clearing the sheet items can raise SelectionChanged with no added item, which the
            // sheet handler ignores.
            ctlSheet.Items.Clear();
            Settings.ColumnToHeader.Clear();

            if (string.IsNullOrEmpty(source))
            {
                return;
            }

            string absolute = Path.Combine(SystemVariables.ProjectDirectory, source);

            try
            {
                var workbook = Settings.OpenWorkbook(absolute);

                foreach (Worksheet currentWorksheet in workbook.Worksheets)
                {
                    // Items are added before choosing one, so the selection sees the complete
                    // list.
                    ctlSheet.Items.Add(currentWorksheet.Name);
                }

                // set the selected value after adding all items to force updating the columns
                if (ctlSheet.Items.Count == 1) {
                    // prevent property changed, DatasourceExcelSettings will do it
                    Settings.Sheet = ctlSheet.Items.GetItemAt(0).ToString();
                }
            }
            catch (Exception exc)
            {
                // An unreadable file leaves the sheet list empty and shows the error message.
                Settings.Message = exc.Message;
            }
            finally
            {
            }
        }

        private void ButtonBrowse_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dialog = new OpenFileDialog
            {
                Title = Babl.GetString("SelectFile"),
                RestoreDirectory = true,
                InitialDirectory = string.IsNullOrWhiteSpace(ctlFile.Text) || !File.Exists(ctlFile.Text)
                    ? SystemVariables.UserDocuments
                    : ctlFile.Text
            };
            // Text files offer TXT and CSV filters; other files offer only the spreadsheet filter.
            if (Settings.TextFile) {
                dialog.Filter = Babl.GetString("FileFilterTXT") + "|" + Babl.GetString("FileFilterCSV");
            } else {
                dialog.Filter = Babl.GetString("FileFilterEXCEL");
            }
            if (dialog.ShowDialog() != true) return;

            if (dialog.FileName != ctlFile.Text) {
                Settings.File = dialog.FileName;
                // Settings.File is set first so UpdateFilePath and later reloads read the new
                // path.
                UpdateFilePath(dialog.FileName);
            }
        }

        /// <summary>
        /// update sheets and columns after delimiter changed
        /// </summary>
        private void Delimiter_SelectionChanged(object sender, SelectionChangedEventArgs e) {
            if (string.IsNullOrEmpty(ctlFile.Text)) return;

            if (e.AddedItems.Count > 0) {
                // only update if selection still exists
                Settings.Delimiter = (e.AddedItems[0] as ComboBoxItem)?.Content as string;

                // A delimiter change alters how a text file is split, so sheets and columns are
                // reloaded from the same file.
                UpdateExcelSheets(ctlFile.Text);
                UpdateExcelColumns(ctlFile.Text, ctlSheet.Text);

                CleanColumns();
            }
        }

        private void ctlFirstlineIsHeader_Checked(object sender, RoutedEventArgs e) {
            UpdateExcelColumns(ctlFile.Text, Settings.Sheet);
            // Display text is reset to the column letter while keeping the key, so selections
            // survive switching header mode; header text is not restored here.
            Settings.Column1 = new KeyValuePair<string, string>(Settings.Column1.Key, Settings.Column1.Key);
            Settings.Column2 = new KeyValuePair<string, string>(Settings.Column2.Key, Settings.Column2.Key);
            Settings.ColumnSelection = new KeyValuePair<string, string>(
                Settings.ColumnSelection.Key,
                Settings.ColumnSelection.Key);
        }

        private void UpdateValues() {
            var values = "";
            // Only a DataSourceValuesProvider yields preview values; any other provider leaves the
            // preview empty.
            var vp = Settings.GetValuesProvider("");
            if (vp is DataSourceValuesProvider) {
                var ndsvp = vp as DataSourceValuesProvider;
                var firstline = true;
                foreach (var val in ndsvp.Values) {
                    // When the first line is a header, the first value is skipped so only data
                    // shows in the preview.
                    if (firstline && Settings.FirstLineIsHeader) {
                        firstline = false;
                    } else {
                        // Values are joined with newlines, with no leading separator before the
                        // first one.
                        if (!string.IsNullOrEmpty(values)) values += "\n";

                        values += val;
                    }
                }
            }

            Settings.Values = values;
        }
        #endregion

        private void CtlColumn3_OnLostFocus(object sender, RoutedEventArgs e) {
            // Clearing the selection column also clears the criteria, since a criteria without a
            // column to test has nothing to apply to.
            if (string.IsNullOrWhiteSpace(ctlColumn3.Text)) {
                Settings.Criteria.Expression = string.Empty;
            }
        }
    }
}
