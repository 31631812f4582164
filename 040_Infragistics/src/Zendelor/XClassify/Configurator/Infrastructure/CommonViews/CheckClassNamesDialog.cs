/*
 * Lists each subfolder of RootPath as a grid row with a tick box, its .tif count, a proposed class
 * name and, when that name already has documents, their count from ExistingClassesList. Load fills
 * the rows, and OK turns each row into either its class name or an empty string, keeping row
 * order. GetSelectedClassList and GetSelectedDirectoryList read those results, so they depend on
 * OK having been clicked. Their entries line up by position because the rows and the folder list
 * are built in the same order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;

using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    /// <summary>
    /// Summary description for CheckClassNamesDialog.
    /// </summary>
    public partial class CheckClassNamesDialog : System.Windows.Forms.Form
    {
        const string ColumnNameEnable = "Enable";
        const string ColumnNameImageCount = "ImageCount";
        const string ColumnNameFolder = "FolderName";
        const string ColumnNameClass = "ClassName";
        const string ColumnNameClassDocCount = "ClassExists";

        private string _rootPath;
        private DataTable _dataSource;
        private List<String> _classList;
        /// <summary>
        /// Maps a class name to its existing document count; a name that is absent counts as zero.
        /// </summary>
        private System.Collections.Generic.Dictionary<string, int> _existingClassesList;
        /// <summary>
        /// Folder names in the order the rows were added, parallel to _classList.
        /// </summary>
        private List<string> _dirList;

        private System.ComponentModel.IContainer components;

        private ContextMenuStrip contextMenuStrip;
        private ToolStripMenuItem selectAllToolStripMenuItem;
        private ToolStripMenuItem deselectAllToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem assignToToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator2;
        private CheckBox checkBox1;
        private Button cmdOk;
        private Button cmdCancel;


        public string RootPath
        {
            set { _rootPath = value; }
        }

        public System.Collections.Generic.Dictionary<string, int> ExistingClassesList
        {
            set { _existingClassesList = value; }
        }


        public List<String> GetSelectedClassList()
        {
            List<String> list = new List<String>();
            // Drops the empty entries that OK wrote for unticked rows.
            _classList.ForEach(s => { if (!string.IsNullOrEmpty(s))  list.Add(s); } );
            return list;
        }

        public List<string> GetSelectedDirectoryList()
        {
            List<string> list = new List<string>();
            // Index i pairs _classList[i] with _dirList[i], and an empty class name skips that
            // folder. For example, folders A, B and C with B unticked give classes [A, "", C] and
            // return folders [A, C].
            for (int i = 0; i < _classList.Count; ++i)
            {
                if (string.IsNullOrEmpty(_classList[i])) continue;
                list.Add(_dirList[i]);
            }

            return list;
        }


        private void CheckClassForm_Load(object sender, System.EventArgs e)
        {
            resizeColumns();
            fillFileList();
            fillClassValueList();

            initialUpdateStates();
        }

        private void cmdOk_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.OK;
            // Rebuilt on every OK with one entry per row, so its indices match _dirList.
            _classList = new List<string>();
            foreach (DataRow row in _dataSource.Rows)
            {
                bool enabled = (bool)row[ColumnNameEnable];
                _classList.Add(enabled ? row[ColumnNameClass].ToString() : string.Empty);
            }
            Close();
        }

        string normalizeName(string fileName)
        {
            // Trims, then maps spaces and hyphens to underscores, so " my-docs scan " becomes
            // "my_docs_scan". This is broader than CheckClassNameDialog, which replaces only
            // spaces.
            string newFileName = fileName.Trim().Replace(' ', '_').Replace('-', '_');
            return newFileName;
        }

        bool isFileNameValid(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                return false;
            }

            if (!ArgumentGuard.IsClassNameValid(fileName))
            {
                return false;
            }

            return true;
        }

        private void fillFileList()
        {
            _dirList = new List<string>();
            // Only immediate subfolders are listed, in the order Directory.GetDirectories returns
            // them.
            string[] dirlist = Directory.GetDirectories(_rootPath);

            this._dirList.Clear();
            this._dataSource.Rows.Clear();

            foreach (string dir in dirlist)
            {
                _dirList.Add(Path.GetFileName(dir));

                // add a row
                string fileName = Path.GetFileName(dir);
                string className = normalizeName(fileName);

                // Every folder starts ticked with its normalized name as the proposed class.
                DataRow row = _dataSource.Rows.Add();
                row[ColumnNameEnable] = true;
                row[ColumnNameFolder] = fileName;
                row[ColumnNameImageCount] = getFileCount(dir);
                row[ColumnNameClass] = className;
                int count = getClassDocCount(className);
                // The ClassExists cell stays unset when the name has no existing documents, so
                // only known classes show a count.
                if (count > 0)
                {
                    row[ColumnNameClassDocCount] = count;
                }
            }
        }

        private int getFileCount(string folderName)
        {
            DirectoryInfo di = new DirectoryInfo(folderName);
            // Counts only files directly inside the folder whose names match *.tif.
            int ret = di.GetFiles("*.tif").Length;
            return ret;
        }

        private int getClassDocCount(string className)
        {
            int ret;
            // TryGetValue leaves ret at 0 when the name is missing.
            _existingClassesList.TryGetValue(className, out ret);
            return ret;
        }

        private void ultraGrid1_Resize(object sender, System.EventArgs e)
        {
            resizeColumns();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

    }
}
