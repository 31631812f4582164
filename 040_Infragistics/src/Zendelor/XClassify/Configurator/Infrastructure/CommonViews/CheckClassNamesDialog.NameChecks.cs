// The members of CheckClassNamesDialog that its code calls but that are in no folder: the grid's column
// sizes, the list of known class names, and the check of each proposed class name.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    partial class CheckClassNamesDialog
    {
        private readonly AutoCompleteStringCollection _classValueList = new AutoCompleteStringCollection();

        private void resizeColumns()
        {
            if (ultraGrid1.Columns.Count == 0) return;
            int fixedWidth = 0;
            foreach (DataGridViewColumn c in ultraGrid1.Columns)
                if (c.Name != ColumnNameClass) { c.Width = c.Name == ColumnNameEnable ? 50 : 90; fixedWidth += c.Width; }
            ultraGrid1.Columns[ColumnNameClass].Width = Math.Max(100, ultraGrid1.ClientSize.Width - fixedWidth - 4);
        }

        /// <summary>The existing classes, offered while a class name is typed in the grid.</summary>
        private void fillClassValueList()
        {
            _classValueList.Clear();
            foreach (string name in _existingClassesList.Keys) _classValueList.Add(name);
            ultraGrid1.EditingControlShowing -= ultraGrid1_EditingControlShowing;
            ultraGrid1.EditingControlShowing += ultraGrid1_EditingControlShowing;
        }

        private void ultraGrid1_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (e.Control is TextBox tb)
            {
                tb.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
                tb.AutoCompleteSource = AutoCompleteSource.CustomSource;
                tb.AutoCompleteCustomSource = _classValueList;
            }
        }

        /// <summary>Rows whose proposed class name is invalid are unchecked and marked red; OK needs one checked row.</summary>
        private void initialUpdateStates()
        {
            foreach (DataRow row in _dataSource.Rows)
                if (!isFileNameValid(row[ColumnNameClass].ToString()))
                    row[ColumnNameEnable] = false;
            ultraGrid1.CellValueChanged -= ultraGrid1_CellValueChanged;
            ultraGrid1.CellValueChanged += ultraGrid1_CellValueChanged;
            updateStates();
        }

        private void ultraGrid1_CellValueChanged(object sender, DataGridViewCellEventArgs e) => updateStates();

        private void updateStates()
        {
            bool any = false;
            for (int i = 0; i < _dataSource.Rows.Count; i++)
            {
                DataRow row = _dataSource.Rows[i];
                bool valid = isFileNameValid(row[ColumnNameClass].ToString());
                if (i < ultraGrid1.Rows.Count)
                    ultraGrid1.Rows[i].Cells[ColumnNameClass].Style.ForeColor = valid ? Color.Black : Color.Red;
                if (valid && (bool)row[ColumnNameEnable]) any = true;
            }
            cmdOk.Enabled = any;
        }

        private void setAllEnabled(bool enabled)
        {
            if (_dataSource == null) return;
            foreach (DataRow row in _dataSource.Rows)
                row[ColumnNameEnable] = enabled && isFileNameValid(row[ColumnNameClass].ToString());
            updateStates();
        }
    }
}
