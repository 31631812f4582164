/*
 * Collects a constraint name, a validating or generating type, a numeric priority and a list of
 * document fields, then generates a public method for that constraint in the project's handler
 * class through the Visual Studio code model. The fields offered come from the field regions of
 * the element's document template. Each edit calls CheckEnteredInformation to decide whether Add
 * is enabled. The generated method gets its attributes, two parameters and a default return
 * statement, and the whole insertion runs inside one undo context. NewConstraintName is cleared
 * each time the form is shown and is set only when a method is generated, so a caller can read it
 * after the dialog closes.
 */
namespace DVSTAInProcessHost
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Data;
	using System.Drawing;
	using System.Windows.Forms;
	using Zendelor.DCID.Interop;
	using EnvDTE;
	using Zendelor.AddIn;
	using EConstraintType = Zendelor.AddIn.EConstraintType;

	/// <summary>
	/// Pairs a handler type with an element name; the form uses both to find the document template
	/// and the handler class in code.
	/// </summary>
	public class TreeNodeData
	{
		public EDataHandlerType HandlerType;
		public string ElemName;

		public TreeNodeData( EDataHandlerType handlerType, string elementName )
		{
			this.HandlerType = handlerType;
			this.ElemName = elementName;
		}
	}

	public class ConstraintForm : Form
	{
		private InProcessHost m_Host;
		private TreeNodeData m_nodeData;

		/// <summary>
		/// Stays empty unless a method was generated during the current showing of the form.
		/// </summary>
		public string NewConstraintName;

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Button btClose;
		private System.Windows.Forms.Button btAddConstraint;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox textName;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ComboBox comboType;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Button btAddField;
		private System.Windows.Forms.Button btRemoveField;
		private System.Windows.Forms.DataGridView gridFields;
		private System.Windows.Forms.Button btClear;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.MaskedTextBox textPriority;
		/// <summary>
		/// The column names "Field", "InOnly" and "MustBeValid" are used as cell keys when rows are
		/// read, so renaming a column breaks those lookups.
		/// </summary>
		private System.Windows.Forms.DataGridViewTextBoxColumn Field;
		private System.Windows.Forms.DataGridViewCheckBoxColumn InOnly;
		private System.Windows.Forms.DataGridViewCheckBoxColumn MustBeValid;

		//--------------------------------------------------------------------

		public ConstraintForm(
			InProcessHost Host,
			TreeNodeData nodeData )
		{
			InitializeComponent();

			this.m_Host = Host;
			this.m_nodeData = nodeData;
			this.NewConstraintName = "";

			// Item order matters: index 0 is turned into a validating constraint in
			// btAddConstraint_Click, and any other index into a generating one.
			comboType.Items.Add( "Validating" );
			comboType.Items.Add( "Generating" );
			comboType.SelectedIndex = 0;

			// The mask "99999" allows at most five digits, so the largest entry, 99999, still fits
			// the Int32 conversion used later.
			textPriority.ValidatingType = typeof( Int32 );

			// The name is empty and the grid has no rows at this point, so Add starts out
			// disabled.
			CheckEnteredInformation();
		}

		//--------------------------------------------------------------------
		
		private void ConstraintForm_Shown( object sender, EventArgs e )
		{
			// Clearing here keeps a reused form instance from reporting the method added during an
			// earlier showing.
			this.NewConstraintName = "";
		}

		//--------------------------------------------------------------------

		public string GetConstraintTypeQualifier( EConstraintType constraintType )
		{
			// Returns the qualified enum text that is embedded in the generated attribute
			// arguments; any value other than ValidatingConstraint gives the generating text.
			if ( constraintType == EConstraintType.ValidatingConstraint )
				return "EConstraintType.ValidatingConstraint";
			else
				return "EConstraintType.GeneratingConstraint";
		}

		//--------------------------------------------------------------------

		private void btAddField_Click( object sender, EventArgs e )
		{
			AddFieldForm dlg = new AddFieldForm();
			IDocumentTemplate template = null;
			// A template handler names the template directly; for any other handler type the
			// element name is a document and its template is used.
			if ( this.m_nodeData.HandlerType == EDataHandlerType.DocumentTemplateHandler )
				template = this.m_Host.m_CID.DocumentTemplates[this.m_nodeData.ElemName];
			else
				template = this.m_Host.m_CID.Documents[this.m_nodeData.ElemName].Template;

			foreach ( IRegionTemplateLink link in template.Regions )
			{
				if ( link.IsDocumentRegion )
				{
					// Only document regions of the four field kinds listed here are offered in the
					// selection dialog.
					if ( link.Template.RegionType == ERegionType.TextField ||
						 link.Template.RegionType == ERegionType.EditField ||
						 link.Template.RegionType == ERegionType.CheckBoxField ||
						 link.Template.RegionType == ERegionType.MultilineEditField )
					{
						// Names already in the grid are left out of the list, so each field
						// appears in the grid at most once.
						bool bFieldAlreadyUsed = false;

						foreach ( DataGridViewRow gridRow in this.gridFields.Rows )
						{
							if ( gridRow.Cells["Field"].Value.ToString() == link.Template.Name )
								bFieldAlreadyUsed = true;
						}

						if ( !bFieldAlreadyUsed )
							dlg.AddFieldToList( link.Template.Name );
					}
				}
			}

			if ( dlg.ShowDialog() == DialogResult.OK )
			{
				// Each new row starts with InOnly false and MustBeValid true.
				foreach ( string s in dlg.GetSelectedFields() )
					this.gridFields.Rows.Add( s, false, true );

				CheckEnteredInformation();
			}
		}

		//--------------------------------------------------------------------

		private void btRemoveField_Click( object sender, EventArgs e )
		{
			// Removes every selected row, then re-evaluates whether Add may stay enabled.
			foreach ( DataGridViewRow gridRow in this.gridFields.SelectedRows )
				gridFields.Rows.Remove( gridRow );

			CheckEnteredInformation();
		}

		//--------------------------------------------------------------------

		private void btClear_Click( object sender, EventArgs e )
		{
			gridFields.Rows.Clear();

			CheckEnteredInformation();
		}

		//--------------------------------------------------------------------

		private void CheckEnteredInformation()
		{
			// Add is enabled only when all four inputs are present: a non-empty name, a selected
			// type, priority text and at least one field row.
			this.btAddConstraint.Enabled = false;
			if ( this.textName.Text.Length > 0 &&
				 this.comboType.SelectedIndex > -1 &&
				 !String.IsNullOrEmpty( this.textPriority.Text ) &&
				 this.gridFields.RowCount  > 0 )
			{
				this.btAddConstraint.Enabled = true;
			}
		}
        
		//--------------------------------------------------------------------

		private void btAddConstraint_Click( object sender, EventArgs e )
		{
			String constraintName;
			EConstraintType constraintType;
			Int32 constraintPriority;
			Boolean isDocumentConstraint;
			String language;
			Type functionReturnType = null;

			// Here we actually insert the new validation function ...
			if ( String.IsNullOrEmpty( this.textName.Text ) )
			{
				MessageBox.Show( "Please enter a constraint name first", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand );
				return;
			}

			// The adjusted name becomes the method name, so an empty result means no method can be
			// generated from this constraint name.
			if ( String.IsNullOrEmpty( Utils.GetAllowedClassName( this.textName.Text ) ) )
			{
				MessageBox.Show( "Can't compute a valid function name from the constrant name, please change the constraint name", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand );
				return;
			}

			if ( this.comboType.SelectedIndex == -1 )
			{
				MessageBox.Show( "Please select a constraint type first", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand );
				return;
			}

			if ( String.IsNullOrEmpty( this.textPriority.Text ) )
			{
				MessageBox.Show( "Please enter a constraint priority first", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand );
				return;
			}

			if ( this.gridFields.RowCount == 0 )
			{
				MessageBox.Show( "Please add at least one field first", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand );
				return;
			}

			// Handle undo/redo here, because each single insertion 
			// must be undone together
			this.m_Host.m_HostAdapter.DTE.UndoContext.Open( "Insert constraint", false );
			try
			{
				constraintName = this.textName.Text;
				// The mask limits the text to digits, so the conversion gives a value from 0 to
				// 99999.
				constraintPriority = Convert.ToInt32( this.textPriority.Text );

				// Index 0 selects the validating type together with its return enum; every other
				// index selects the generating pair.
				if ( this.comboType.SelectedIndex == 0 )
				{
					constraintType = EConstraintType.ValidatingConstraint;
					functionReturnType = typeof( EValidatingConstraintReturnValue );
				}
				else
				{
					constraintType = EConstraintType.GeneratingConstraint;
					functionReturnType = typeof( EGeneratingConstraintReturnValue );
				}

				Type baseType = Utils.GetBaseHandlerType( this.m_nodeData.HandlerType, this.m_nodeData.ElemName );
				CodeClassLocation codeClassLocation = Utils.GetHandlerClassInCode( this.m_nodeData.HandlerType, this.m_nodeData.ElemName, baseType, true );
				// The language identifier chooses which syntax is generated below.
				language = DataSingleton.Host.m_HostAdapter.Project.CodeModel.Language;

				// When no handler class is found, nothing is generated and the dialog simply
				// closes.
				if ( codeClassLocation != null )
				{
					// The flag is set when an existing member of the class already has the
					// adjusted method name; in that case a message is shown, no code is added and
					// the dialog still closes.
					isDocumentConstraint = false;

					foreach ( CodeElement child in codeClassLocation.CodeClass.Children )
					{
						// The existing members are compared with the adjusted method name, which
						// is the name the new method gets.
						if ( child.Name == Utils.GetAllowedClassName( constraintName ) )
						{
							isDocumentConstraint = true;
							break;
						}
					}

					if ( isDocumentConstraint )
					{
						MessageBox.Show( "A method " + constraintName + " for " + codeClassLocation.CodeClass.Name + " already exists" );
					}
					else
					{
						// The raw constraint name is recorded for the caller, while the method
						// itself gets the adjusted name.
						this.NewConstraintName = constraintName;

						// C#
						if ( language == "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}" )
						{
							CodeFunction fun = codeClassLocation.CodeClass.AddFunction( Utils.GetAllowedClassName( constraintName ), vsCMFunction.vsCMFunctionFunction, functionReturnType.FullName, -1, vsCMAccess.vsCMAccessPublic, null );
							// For example, a name "Check total", the validating type and priority
							// 10 give the arguments "Check total",
							// EConstraintType.ValidatingConstraint, 10.
							fun.AddAttribute( "X4DConstraintHandler", "\"" + constraintName + "\", " + GetConstraintTypeQualifier( constraintType ) + ", " + constraintPriority.ToString(), 0 );

							// Add constrained fields
							foreach ( DataGridViewRow row in this.gridFields.Rows )
							{
								// Rows added by the form hold bool values whose text is "True" or
								// "False", and ToLower turns them into C# literals: a row
								// ("Amount", false, true) gives "Amount", false, true.
								fun.AddAttribute( "X4DUseField", "\"" + row.Cells["Field"].Value.ToString() + "\", " + row.Cells["InOnly"].Value.ToString().ToLower() + ", " + row.Cells["MustBeValid"].Value.ToString().ToLower(), 0 );
							}

							// Add function parameters
							fun.AddParameter( "Result", typeof( Zendelor.AddIn.DRID.RID ).FullName, -1 );
							fun.AddParameter( "Fields", "FieldDictionary", -1 );

							// Add a dummy return statement
							TextPoint startPoint = fun.GetStartPoint( vsCMPart.vsCMPartBody );
							// The edit point sits at the start of the new body, so the return
							// statement goes inside the method and lets the generated code
							// compile.
							EditPoint editPoint = startPoint.CreateEditPoint();
							if ( functionReturnType == typeof( EValidatingConstraintReturnValue ) )
								editPoint.Insert( "return EValidatingConstraintReturnValue.ValidationOK;" );
							else
								editPoint.Insert( "return EGeneratingConstraintReturnValue.DoNothing;" );

							// Set cursor to our class
							TextSelection textSelection = Utils.ShowCodeClassLocationInEditor( codeClassLocation );

							// Select the new function definition
							textSelection.MoveToPoint( codeClassLocation.CodeClass.StartPoint, false );
							// Each step moves the caret through the class start and the method
							// bounds; the last call extends the selection across the method name,
							// leaving it selected for renaming.
							textSelection.MoveToPoint( fun.EndPoint, false );
							textSelection.MoveToPoint( fun.StartPoint, false );
							textSelection.MoveToPoint( fun.GetStartPoint( vsCMPart.vsCMPartName ), false );
							textSelection.MoveToPoint( fun.GetEndPoint( vsCMPart.vsCMPartName ), true );
						}
						// VB.Net
						else if ( language == "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}" )
						{
							CodeFunction fun = codeClassLocation.CodeClass.AddFunction( Utils.GetAllowedClassName( constraintName ), vsCMFunction.vsCMFunctionFunction, functionReturnType.FullName, -1, vsCMAccess.vsCMAccessPublic, null );
							fun.AddAttribute( "X4DConstraintHandler", "\"" + constraintName + "\", " + GetConstraintTypeQualifier( constraintType ) + ", " + constraintPriority.ToString(), 0 );

							foreach ( DataGridViewRow row in this.gridFields.Rows )
							{
								// Visual Basic accepts True and False in any letter case, so the
								// cell text is used unchanged here.
								fun.AddAttribute( "X4DUseField", "\"" + row.Cells["Field"].Value.ToString() + "\", " + row.Cells["InOnly"].Value.ToString() + ", " + row.Cells["MustBeValid"].Value.ToString(), 0 );
							}

							// Add function parameters
							fun.AddParameter( "Result", typeof( Zendelor.AddIn.DRID.RID ).FullName, -1 );
							fun.AddParameter( "Fields", "FieldDictionary", -1 );

							// Add a dummy return statement
							TextPoint startPoint = fun.GetStartPoint( vsCMPart.vsCMPartBody );
							EditPoint editPoint = startPoint.CreateEditPoint();
							if ( functionReturnType == typeof( EValidatingConstraintReturnValue ) )
								editPoint.Insert( "return EValidatingConstraintReturnValue.ValidationOK" );
							else
								editPoint.Insert( "return EGeneratingConstraintReturnValue.DoNothing" );

							TextSelection textSelection = Utils.ShowCodeClassLocationInEditor( codeClassLocation );

							// Select the new function definition
							textSelection.MoveToPoint( codeClassLocation.CodeClass.StartPoint, false );
							textSelection.MoveToPoint( fun.EndPoint, false );
							textSelection.MoveToPoint( fun.StartPoint, false );
							textSelection.MoveToPoint( fun.GetStartPoint( vsCMPart.vsCMPartName ), false );
							textSelection.MoveToPoint( fun.GetEndPoint( vsCMPart.vsCMPartName ), true );
						}
						else
							throw new Exception( "AddIn has unsupported language " + language + ", only C# and VB.Net are supported" );
					}
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
			finally
			{
				// Close the undo context
				this.m_Host.m_HostAdapter.DTE.UndoContext.Close();
			}

			// Reached after a duplicate name, a missing class or a successful insertion, but not
			// after an exception.
			Close();
		}
        
		//--------------------------------------------------------------------

		private void btClose_Click( object sender, EventArgs e )
		{
			// btClose is also the form's CancelButton, so Escape closes the dialog the same way.
			Close();
		}

		//--------------------------------------------------------------------

		private void textName_TextChanged( object sender, EventArgs e )
		{
			// Each change of the name, the priority or the type recomputes whether Add is enabled.
			CheckEnteredInformation();
		}

		//--------------------------------------------------------------------

		private void textPriority_TextChanged( object sender, EventArgs e )
		{
			CheckEnteredInformation();
		}

		//--------------------------------------------------------------------

		private void comboType_SelectedIndexChanged( object sender, EventArgs e )
		{
			CheckEnteredInformation();
		}

		//--------------------------------------------------------------------

		protected override void Dispose( bool disposing )
		{
			// Disposes the designer component container only on an explicit dispose, then lets the
			// base form release its controls.
			if ( disposing && ( components != null ) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		//--------------------------------------------------------------------

		private void InitializeComponent()
		{
			this.btClose = new System.Windows.Forms.Button();
			this.btAddConstraint = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.textName = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.comboType = new System.Windows.Forms.ComboBox();
			this.label4 = new System.Windows.Forms.Label();
			this.btAddField = new System.Windows.Forms.Button();
			this.btRemoveField = new System.Windows.Forms.Button();
			this.gridFields = new System.Windows.Forms.DataGridView();
			this.btClear = new System.Windows.Forms.Button();
			this.label5 = new System.Windows.Forms.Label();
			this.textPriority = new System.Windows.Forms.MaskedTextBox();
			this.Field = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.InOnly = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.MustBeValid = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			( (System.ComponentModel.ISupportInitialize)( this.gridFields ) ).BeginInit();
			this.SuspendLayout();
			// 
			// btClose
			// 
			this.btClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btClose.Location = new System.Drawing.Point( 201, 380 );
			this.btClose.Name = "btClose";
			this.btClose.Size = new System.Drawing.Size( 79, 23 );
			this.btClose.TabIndex = 9;
			this.btClose.Text = "&Cancel";
			this.btClose.UseVisualStyleBackColor = true;
			this.btClose.Click += new System.EventHandler( this.btClose_Click );
			// 
			// btAddConstraint
			// 
			this.btAddConstraint.Location = new System.Drawing.Point( 116, 380 );
			this.btAddConstraint.Name = "btAddConstraint";
			this.btAddConstraint.Size = new System.Drawing.Size( 79, 23 );
			this.btAddConstraint.TabIndex = 0;
			this.btAddConstraint.Text = "&Add";
			this.btAddConstraint.UseVisualStyleBackColor = true;
			this.btAddConstraint.Click += new System.EventHandler( this.btAddConstraint_Click );
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point( 12, 9 );
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size( 86, 13 );
			this.label2.TabIndex = 11;
			this.label2.Text = "Constraint name:";
			// 
			// textName
			// 
			this.textName.Location = new System.Drawing.Point( 15, 25 );
			this.textName.Name = "textName";
			this.textName.Size = new System.Drawing.Size( 265, 20 );
			this.textName.TabIndex = 2;
			this.textName.TextChanged += new System.EventHandler( this.textName_TextChanged );
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point( 12, 63 );
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size( 80, 13 );
			this.label3.TabIndex = 13;
			this.label3.Text = "Constraint type:";
			// 
			// comboType
			// 
			this.comboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboType.FormattingEnabled = true;
			this.comboType.Location = new System.Drawing.Point( 15, 79 );
			this.comboType.Name = "comboType";
			this.comboType.Size = new System.Drawing.Size( 265, 21 );
			this.comboType.TabIndex = 3;
			this.comboType.SelectedIndexChanged += new System.EventHandler( this.comboType_SelectedIndexChanged );
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point( 12, 147 );
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size( 62, 13 );
			this.label4.TabIndex = 16;
			this.label4.Text = "Used fields:";
			// 
			// btAddField
			// 
			this.btAddField.Location = new System.Drawing.Point( 15, 340 );
			this.btAddField.Name = "btAddField";
			this.btAddField.Size = new System.Drawing.Size( 92, 24 );
			this.btAddField.TabIndex = 6;
			this.btAddField.Text = "Add field";
			this.btAddField.UseVisualStyleBackColor = true;
			this.btAddField.Click += new System.EventHandler( this.btAddField_Click );
			// 
			// btRemoveField
			// 
			this.btRemoveField.Location = new System.Drawing.Point( 113, 340 );
			this.btRemoveField.Name = "btRemoveField";
			this.btRemoveField.Size = new System.Drawing.Size( 92, 24 );
			this.btRemoveField.TabIndex = 7;
			this.btRemoveField.Text = "Remove field";
			this.btRemoveField.UseVisualStyleBackColor = true;
			this.btRemoveField.Click += new System.EventHandler( this.btRemoveField_Click );
			// 
			// gridFields
			// 
			this.gridFields.AllowUserToAddRows = false;
			this.gridFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.gridFields.Columns.AddRange( new System.Windows.Forms.DataGridViewColumn[] {
				this.Field,
				this.InOnly,
				this.MustBeValid} );
			this.gridFields.Location = new System.Drawing.Point( 15, 163 );
			this.gridFields.Name = "gridFields";
			this.gridFields.RowHeadersVisible = false;
			this.gridFields.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.gridFields.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.gridFields.Size = new System.Drawing.Size( 265, 171 );
			this.gridFields.TabIndex = 5;
			// 
			// btClear
			// 
			this.btClear.Location = new System.Drawing.Point( 211, 340 );
			this.btClear.Name = "btClear";
			this.btClear.Size = new System.Drawing.Size( 69, 24 );
			this.btClear.TabIndex = 8;
			this.btClear.Text = "Clear";
			this.btClear.UseVisualStyleBackColor = true;
			this.btClear.Click += new System.EventHandler( this.btClear_Click );
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point( 12, 113 );
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size( 90, 13 );
			this.label5.TabIndex = 21;
			this.label5.Text = "Constraint priority:";
			// 
			// textPriority
			// 
			this.textPriority.Location = new System.Drawing.Point( 105, 110 );
			this.textPriority.Mask = "99999";
			this.textPriority.Name = "textPriority";
			this.textPriority.Size = new System.Drawing.Size( 100, 20 );
			this.textPriority.TabIndex = 4;
			this.textPriority.TextChanged += new System.EventHandler( this.textPriority_TextChanged );
			// 
			// Field
			// 
			this.Field.HeaderText = "Field";
			this.Field.MinimumWidth = 40;
			this.Field.Name = "Field";
			this.Field.ReadOnly = true;
			this.Field.Width = 120;
			// 
			// InOnly
			// 
			this.InOnly.FalseValue = "false";
			this.InOnly.HeaderText = "In only";
			this.InOnly.MinimumWidth = 40;
			this.InOnly.Name = "InOnly";
			this.InOnly.TrueValue = "true";
			this.InOnly.Width = 60;
			// 
			// MustBeValid
			// 
			this.MustBeValid.FalseValue = "false";
			this.MustBeValid.HeaderText = "Must be valid";
			this.MustBeValid.MinimumWidth = 40;
			this.MustBeValid.Name = "MustBeValid";
			this.MustBeValid.TrueValue = "true";
			this.MustBeValid.Width = 80;
			// 
			// ConstraintForm
			// 
			this.AcceptButton = this.btAddConstraint;
			this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btClose;
			this.ClientSize = new System.Drawing.Size( 292, 412 );
			this.Controls.Add( this.textPriority );
			this.Controls.Add( this.label5 );
			this.Controls.Add( this.btClear );
			this.Controls.Add( this.gridFields );
			this.Controls.Add( this.btRemoveField );
			this.Controls.Add( this.btAddField );
			this.Controls.Add( this.label4 );
			this.Controls.Add( this.comboType );
			this.Controls.Add( this.label3 );
			this.Controls.Add( this.textName );
			this.Controls.Add( this.label2 );
			this.Controls.Add( this.btClose );
			this.Controls.Add( this.btAddConstraint );
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ConstraintForm";
			this.Text = "Add constraint...";
			this.Shown += new System.EventHandler( this.ConstraintForm_Shown );
			( (System.ComponentModel.ISupportInitialize)( this.gridFields ) ).EndInit();
			this.ResumeLayout( false );
			this.PerformLayout();
		}
	}
}
