/*
 * Lets the user confirm or enter one class name in one of three modes, chosen by the EditClass and
 * CreateNewClass flags, which the caller sets together with RootPath, ClassName and
 * ExistingClassesList before showing the form. On load it either proposes a name from the last
 * segment of RootPath or shows only the name box. Each check then runs the same validity test and
 * case-insensitive duplicate test to colour the text, show a tooltip and enable OK. OK copies the
 * text back into ClassName, so the caller reads it after a DialogResult of OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
	/// <summary>
	/// Summary description for CheckClassNameDialog.
	/// </summary>
	public partial class CheckClassNameDialog : System.Windows.Forms.Form
	{
		private string _rootPath;
		private string _className;
		private System.Collections.Generic.List<String> _existingClassesList;
		private bool _createNewClass;
        private bool _editClass;
		
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtFolderName;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button cmdOk;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.TextBox txtClassName;
        private System.Windows.Forms.ToolTip toolTip;
        private bool _firstStart = false;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public CheckClassNameDialog()
		{
			InitializeComponent();
		}

		private void CheckClassNameDialog_Load(object sender, System.EventArgs e)
		{
            toolTip.ShowAlways = false;
            toolTip.UseFading = true;

            // With neither flag set, the name is proposed from a folder: for RootPath scans\Old
            // Invoices the folder box shows "Old Invoices" and the class box "Old_Invoices". The
            // folder name turns red when it fails the same check used for class names.
            if (!_createNewClass && !_editClass)
			{
				string fileName = Path.GetFileName(_rootPath);
				
				this.txtFolderName.Text = fileName;
				string className = normalizeName(fileName);
				this.txtClassName.Text = className;
				
				if ( !isFileNameValid(fileName) )
				{
					this.txtFolderName.ForeColor = Color.Red;
				}

				// Puts the caret at the start with nothing selected.
				txtClassName.SelectionStart = 0;
				txtClassName.SelectionLength = 0;
			}
			else // CreateNewClass or EditClass
			{
				txtFolderName.Visible = false;
				label1.Visible = false;

                // If both flags are set, edit mode wins because it is tested first; only edit mode
                // pre-fills the box from ClassName.
                if (_editClass)
                {
                    this.Text = "Class rename";
                    this.txtClassName.Text = _className;
                }
                else
                {
                    this.Text = "Create new class";
                }
				// With the folder row hidden, the form is shortened by the label's height plus 11
				// pixels so no empty band remains.
				this.Size = new Size(this.Size.Width, this.Size.Height-this.label1.Height-11);
			}
		}

        public bool EditClass
        {
            get { return this._editClass; }
            set { _editClass = value; }
        }


		public bool CreateNewClass
		{
			get { return _createNewClass; }
			set { _createNewClass = value; }
		}

		public string RootPath
		{
			get { return _rootPath; }
			set { _rootPath = value; }
		}

		public string ClassName
		{
			get{ return _className; }
			set{ _className = value; }
		}

		/// <summary>
		/// Write-only; while it is unset, isClassExists treats every name as new.
		/// </summary>
		public List<String> ExistingClassesList
		{
			set{ _existingClassesList = value; }
		}

        /// <summary>
        /// Reports at most one problem, and an invalid name takes precedence over a duplicate. The
        /// tooltip is hidden and the colour reset only when neither problem applies and the tooltip
        /// is active. The OK state is recomputed in every case.
        /// </summary>
        private void checkNewClassName()
        {
            if (!isFileNameValid(txtClassName.Text))
            {
                txtClassName.ForeColor = Color.Red;
                string msg = "Invalid class name";
                toolTip.Show(msg, txtClassName, new Point(0, txtClassName.Height));
            }
            else if (isClassExists(txtClassName.Text))
            {
                txtClassName.ForeColor = Color.Red;
                toolTip.Show("Class \"" + txtClassName.Text + "\" already exists", txtClassName, new Point(0, txtClassName.Height));
            }
            else if (toolTip.Active)
            {
                toolTip.Hide(this.txtClassName);
                txtClassName.ForeColor = Color.Black;
            }

            updateOkButtonState();
        }

		string normalizeName(string fileName)
		{
            // Only spaces become underscores here; any other character is left for isFileNameValid
            // to reject.
            string newFileName = fileName.Replace(" ", "_");
            return newFileName;
		}

		bool isFileNameValid(string fileName)
		{
            // Null or empty is rejected before the class-name rule in ArgumentGuard is consulted.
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

		bool isClassExists(string className)
		{
            if (_existingClassesList != null)
                return _existingClassesList.Exists(s => StringComparer.OrdinalIgnoreCase.Compare(className, s) == 0);
            
            return false;
		}

		private void txtClassName_TextChanged(object sender, System.EventArgs e)
		{
			// Colours by validity alone, so a valid duplicate turns black here, whereas
			// checkNewClassName marks it red.
			if( !isFileNameValid(txtClassName.Text) )
			{
				txtClassName.ForeColor = Color.Red;
			}
			else
			{
				txtClassName.ForeColor = Color.Black;
			}

			updateOkButtonState();
		}

		private void updateOkButtonState()
		{
            // OK is enabled only for a non-empty, valid name that does not match an existing class
            // case-insensitively.
            if (txtClassName.Text.Length == 0 || !isFileNameValid(txtClassName.Text) || isClassExists(txtClassName.Text))
            {
                cmdOk.Enabled = false;
            }
            else
            {
                cmdOk.Enabled = true;
            }
		}

		private void cmdOk_Click(object sender, System.EventArgs e)
		{
			// This is the only place that writes _className from the box, so the value the caller
			// reads is the text at the moment OK was clicked.
			_className = txtClassName.Text;
			DialogResult = DialogResult.OK;
			Close();
		}

        private void txtClassName_TextChanged_1(object sender, EventArgs e)
        {
            checkNewClassName();
        }

        private void CheckClassNameDialog_AutoSizeChanged(object sender, EventArgs e)
        {

        }

        private void CheckClassNameDialog_Activated(object sender, EventArgs e)
        {
            // Runs the check only while _firstStart is true and clears the flag first, so the
            // check happens on one activation at most.
            if ( _firstStart ) {
                _firstStart = false;
                // show error message after first activation
                checkNewClassName();
            }
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
	}
}
