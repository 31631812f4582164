Namespace SPAP
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSupport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSupport))
        Me.TabConfig = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DataGridConfig = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtError = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.DataGridViewBatch = New System.Windows.Forms.DataGridView()
        Me.BatchTimeStamp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BatchKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BatchCurrentValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BatchDefaultValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BatchProperty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TreeViewExceptions = New System.Windows.Forms.TreeView()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TreeViewSystem = New System.Windows.Forms.TreeView()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.DataGridLog = New System.Windows.Forms.DataGridView()
        Me.LogTimeStamp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LogSourceAccPay = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LogBooster = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LogCtx = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LogType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LogFunction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LogMsg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReloadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ActiveLoggingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ErrorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DebugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerEvents = New System.Windows.Forms.Timer(Me.components)
        Me.TimeStamp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Key = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StoredInConfig = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DiffrentValue = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DefaultValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConfigValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RequestTyp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConfigTyp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Comment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TargetSystem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabConfig.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.DataGridViewBatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.DataGridLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabConfig
        '
        Me.TabConfig.Controls.Add(Me.TabPage1)
        Me.TabConfig.Controls.Add(Me.TabPage2)
        Me.TabConfig.Controls.Add(Me.TabPage3)
        Me.TabConfig.Controls.Add(Me.TabPage4)
        Me.TabConfig.Controls.Add(Me.TabPage5)
        Me.TabConfig.Controls.Add(Me.TabPage6)
        Me.TabConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabConfig.Location = New System.Drawing.Point(0, 24)
        Me.TabConfig.Margin = New System.Windows.Forms.Padding(2)
        Me.TabConfig.Name = "TabConfig"
        Me.TabConfig.SelectedIndex = 0
        Me.TabConfig.Size = New System.Drawing.Size(796, 390)
        Me.TabConfig.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DataGridConfig)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Size = New System.Drawing.Size(788, 364)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Config"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DataGridConfig
        '
        Me.DataGridConfig.AllowUserToAddRows = False
        Me.DataGridConfig.AllowUserToOrderColumns = True
        Me.DataGridConfig.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridConfig.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridConfig.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridConfig.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TimeStamp, Me.Key, Me.StoredInConfig, Me.DiffrentValue, Me.DefaultValue, Me.ConfigValue, Me.RequestTyp, Me.ConfigTyp, Me.Comment, Me.TargetSystem})
        Me.DataGridConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridConfig.Location = New System.Drawing.Point(2, 2)
        Me.DataGridConfig.Margin = New System.Windows.Forms.Padding(2)
        Me.DataGridConfig.Name = "DataGridConfig"
        Me.DataGridConfig.ReadOnly = True
        Me.DataGridConfig.RowTemplate.Height = 24
        Me.DataGridConfig.Size = New System.Drawing.Size(784, 360)
        Me.DataGridConfig.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TxtError)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Size = New System.Drawing.Size(788, 364)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Config Error"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TxtError
        '
        Me.TxtError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtError.Location = New System.Drawing.Point(2, 2)
        Me.TxtError.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtError.Multiline = True
        Me.TxtError.Name = "TxtError"
        Me.TxtError.ReadOnly = True
        Me.TxtError.Size = New System.Drawing.Size(784, 360)
        Me.TxtError.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.DataGridViewBatch)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage3.Size = New System.Drawing.Size(788, 364)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Batch properties"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'DataGridViewBatch
        '
        Me.DataGridViewBatch.AllowUserToAddRows = False
        Me.DataGridViewBatch.AllowUserToOrderColumns = True
        Me.DataGridViewBatch.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridViewBatch.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridViewBatch.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewBatch.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.BatchTimeStamp, Me.BatchKey, Me.BatchCurrentValue, Me.BatchDefaultValue, Me.BatchProperty})
        Me.DataGridViewBatch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewBatch.Location = New System.Drawing.Point(2, 2)
        Me.DataGridViewBatch.Margin = New System.Windows.Forms.Padding(2)
        Me.DataGridViewBatch.Name = "DataGridViewBatch"
        Me.DataGridViewBatch.RowTemplate.Height = 24
        Me.DataGridViewBatch.Size = New System.Drawing.Size(662, 360)
        Me.DataGridViewBatch.TabIndex = 0
        '
        'BatchTimeStamp
        '
        Me.BatchTimeStamp.HeaderText = "TimeStamp"
        Me.BatchTimeStamp.Name = "BatchTimeStamp"
        Me.BatchTimeStamp.ReadOnly = True
        Me.BatchTimeStamp.Width = 85
        '
        'BatchKey
        '
        Me.BatchKey.HeaderText = "Key"
        Me.BatchKey.Name = "BatchKey"
        Me.BatchKey.ReadOnly = True
        Me.BatchKey.Width = 50
        '
        'BatchCurrentValue
        '
        Me.BatchCurrentValue.HeaderText = "CurrentValue"
        Me.BatchCurrentValue.Name = "BatchCurrentValue"
        Me.BatchCurrentValue.ReadOnly = True
        Me.BatchCurrentValue.Width = 93
        '
        'BatchDefaultValue
        '
        Me.BatchDefaultValue.HeaderText = "DefaultValue"
        Me.BatchDefaultValue.Name = "BatchDefaultValue"
        Me.BatchDefaultValue.ReadOnly = True
        Me.BatchDefaultValue.Width = 93
        '
        'BatchProperty
        '
        Me.BatchProperty.HeaderText = "Property"
        Me.BatchProperty.Name = "BatchProperty"
        Me.BatchProperty.ReadOnly = True
        Me.BatchProperty.Width = 71
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.TreeViewExceptions)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage4.Size = New System.Drawing.Size(788, 364)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Exceptions"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TreeViewExceptions
        '
        Me.TreeViewExceptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewExceptions.Location = New System.Drawing.Point(2, 2)
        Me.TreeViewExceptions.Margin = New System.Windows.Forms.Padding(2)
        Me.TreeViewExceptions.Name = "TreeViewExceptions"
        Me.TreeViewExceptions.Size = New System.Drawing.Size(662, 360)
        Me.TreeViewExceptions.TabIndex = 0
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.TreeViewSystem)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage5.Size = New System.Drawing.Size(788, 364)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "System"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'TreeViewSystem
        '
        Me.TreeViewSystem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewSystem.Location = New System.Drawing.Point(2, 2)
        Me.TreeViewSystem.Margin = New System.Windows.Forms.Padding(2)
        Me.TreeViewSystem.Name = "TreeViewSystem"
        Me.TreeViewSystem.Size = New System.Drawing.Size(662, 360)
        Me.TreeViewSystem.TabIndex = 0
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.DataGridLog)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage6.Size = New System.Drawing.Size(788, 364)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Active logging"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'DataGridLog
        '
        Me.DataGridLog.AllowUserToAddRows = False
        Me.DataGridLog.AllowUserToOrderColumns = True
        Me.DataGridLog.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridLog.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridLog.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LogTimeStamp, Me.LogSourceAccPay, Me.LogBooster, Me.LogCtx, Me.LogType, Me.LogFunction, Me.LogMsg})
        Me.DataGridLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridLog.Location = New System.Drawing.Point(2, 2)
        Me.DataGridLog.Margin = New System.Windows.Forms.Padding(2)
        Me.DataGridLog.Name = "DataGridLog"
        Me.DataGridLog.ReadOnly = True
        Me.DataGridLog.RowTemplate.Height = 24
        Me.DataGridLog.Size = New System.Drawing.Size(662, 360)
        Me.DataGridLog.TabIndex = 0
        '
        'LogTimeStamp
        '
        Me.LogTimeStamp.HeaderText = "TimeStamp"
        Me.LogTimeStamp.Name = "LogTimeStamp"
        Me.LogTimeStamp.ReadOnly = True
        Me.LogTimeStamp.Width = 85
        '
        'LogSourceAccPay
        '
        Me.LogSourceAccPay.FalseValue = "FALSE"
        Me.LogSourceAccPay.HeaderText = "AccPay"
        Me.LogSourceAccPay.Name = "LogSourceAccPay"
        Me.LogSourceAccPay.ReadOnly = True
        Me.LogSourceAccPay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.LogSourceAccPay.TrueValue = "TRUE"
        Me.LogSourceAccPay.Width = 69
        '
        'LogBooster
        '
        Me.LogBooster.FalseValue = "FALSE"
        Me.LogBooster.HeaderText = "Booster"
        Me.LogBooster.Name = "LogBooster"
        Me.LogBooster.ReadOnly = True
        Me.LogBooster.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.LogBooster.TrueValue = "TRUE"
        Me.LogBooster.Width = 68
        '
        'LogCtx
        '
        Me.LogCtx.FalseValue = "FALSE"
        Me.LogCtx.HeaderText = "Ctx"
        Me.LogCtx.Name = "LogCtx"
        Me.LogCtx.ReadOnly = True
        Me.LogCtx.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.LogCtx.TrueValue = "TRUE"
        Me.LogCtx.Width = 47
        '
        'LogType
        '
        Me.LogType.HeaderText = "Type"
        Me.LogType.Name = "LogType"
        Me.LogType.ReadOnly = True
        Me.LogType.Width = 56
        '
        'LogFunction
        '
        Me.LogFunction.HeaderText = "Function"
        Me.LogFunction.Name = "LogFunction"
        Me.LogFunction.ReadOnly = True
        Me.LogFunction.Width = 73
        '
        'LogMsg
        '
        Me.LogMsg.HeaderText = "Message"
        Me.LogMsg.Name = "LogMsg"
        Me.LogMsg.ReadOnly = True
        Me.LogMsg.Width = 75
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem, Me.ReloadToolStripMenuItem, Me.ActiveLoggingToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(796, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.ExitToolStripMenuItem.Text = "Hide"
        '
        'ReloadToolStripMenuItem
        '
        Me.ReloadToolStripMenuItem.Name = "ReloadToolStripMenuItem"
        Me.ReloadToolStripMenuItem.Size = New System.Drawing.Size(78, 20)
        Me.ReloadToolStripMenuItem.Text = "Reload Data"
        '
        'ActiveLoggingToolStripMenuItem
        '
        Me.ActiveLoggingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ResetToolStripMenuItem, Me.ToolStripSeparator1, Me.ErrorsToolStripMenuItem, Me.DebugToolStripMenuItem, Me.InfosToolStripMenuItem, Me.NoiseToolStripMenuItem})
        Me.ActiveLoggingToolStripMenuItem.Name = "ActiveLoggingToolStripMenuItem"
        Me.ActiveLoggingToolStripMenuItem.Size = New System.Drawing.Size(89, 20)
        Me.ActiveLoggingToolStripMenuItem.Text = "Active Logging"
        '
        'ResetToolStripMenuItem
        '
        Me.ResetToolStripMenuItem.Name = "ResetToolStripMenuItem"
        Me.ResetToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.ResetToolStripMenuItem.Text = "Clear log"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(113, 6)
        '
        'ErrorsToolStripMenuItem
        '
        Me.ErrorsToolStripMenuItem.Checked = True
        Me.ErrorsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ErrorsToolStripMenuItem.Name = "ErrorsToolStripMenuItem"
        Me.ErrorsToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.ErrorsToolStripMenuItem.Text = "Errors"
        '
        'DebugToolStripMenuItem
        '
        Me.DebugToolStripMenuItem.Checked = True
        Me.DebugToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DebugToolStripMenuItem.Name = "DebugToolStripMenuItem"
        Me.DebugToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.DebugToolStripMenuItem.Text = "Debug"
        '
        'InfosToolStripMenuItem
        '
        Me.InfosToolStripMenuItem.Name = "InfosToolStripMenuItem"
        Me.InfosToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.InfosToolStripMenuItem.Text = "Infos"
        '
        'NoiseToolStripMenuItem
        '
        Me.NoiseToolStripMenuItem.Name = "NoiseToolStripMenuItem"
        Me.NoiseToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.NoiseToolStripMenuItem.Text = "Noise"
        '
        'TimerEvents
        '
        Me.TimerEvents.Interval = 1000
        '
        'TimeStamp
        '
        Me.TimeStamp.HeaderText = "TimeStamp"
        Me.TimeStamp.Name = "TimeStamp"
        Me.TimeStamp.ReadOnly = True
        Me.TimeStamp.Width = 85
        '
        'Key
        '
        Me.Key.HeaderText = "Key"
        Me.Key.Name = "Key"
        Me.Key.ReadOnly = True
        Me.Key.Width = 50
        '
        'StoredInConfig
        '
        Me.StoredInConfig.FalseValue = "FALSE"
        Me.StoredInConfig.HeaderText = "StoredInConfig"
        Me.StoredInConfig.Name = "StoredInConfig"
        Me.StoredInConfig.ReadOnly = True
        Me.StoredInConfig.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.StoredInConfig.TrueValue = "TRUE"
        Me.StoredInConfig.Width = 102
        '
        'DiffrentValue
        '
        Me.DiffrentValue.FalseValue = "FALSE"
        Me.DiffrentValue.HeaderText = "Different"
        Me.DiffrentValue.Name = "DiffrentValue"
        Me.DiffrentValue.ReadOnly = True
        Me.DiffrentValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DiffrentValue.TrueValue = "TRUE"
        Me.DiffrentValue.Width = 72
        '
        'DefaultValue
        '
        Me.DefaultValue.HeaderText = "DefaultValue"
        Me.DefaultValue.Name = "DefaultValue"
        Me.DefaultValue.ReadOnly = True
        Me.DefaultValue.Width = 93
        '
        'ConfigValue
        '
        Me.ConfigValue.HeaderText = "ConfigValue"
        Me.ConfigValue.Name = "ConfigValue"
        Me.ConfigValue.ReadOnly = True
        Me.ConfigValue.Width = 89
        '
        'RequestTyp
        '
        Me.RequestTyp.HeaderText = "RequestTyp"
        Me.RequestTyp.Name = "RequestTyp"
        Me.RequestTyp.ReadOnly = True
        Me.RequestTyp.Width = 90
        '
        'ConfigTyp
        '
        Me.ConfigTyp.HeaderText = "ConfigTyp"
        Me.ConfigTyp.Name = "ConfigTyp"
        Me.ConfigTyp.ReadOnly = True
        Me.ConfigTyp.Width = 80
        '
        'Comment
        '
        Me.Comment.HeaderText = "Comment"
        Me.Comment.Name = "Comment"
        Me.Comment.ReadOnly = True
        Me.Comment.Width = 76
        '
        'TargetSystem
        '
        Me.TargetSystem.HeaderText = "TargetSystem"
        Me.TargetSystem.Name = "TargetSystem"
        Me.TargetSystem.ReadOnly = True
        Me.TargetSystem.Visible = False
        Me.TargetSystem.Width = 97
        '
        'FrmSupport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(796, 414)
        Me.Controls.Add(Me.TabConfig)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "FrmSupport"
        Me.Text = "Support"
        Me.TabConfig.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DataGridConfig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.DataGridViewBatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        CType(Me.DataGridLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabConfig As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridConfig As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TxtError As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TreeViewExceptions As System.Windows.Forms.TreeView
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TreeViewSystem As System.Windows.Forms.TreeView
    Friend WithEvents DataGridViewBatch As System.Windows.Forms.DataGridView
    Friend WithEvents BatchTimeStamp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BatchKey As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BatchCurrentValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BatchDefaultValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BatchProperty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ReloadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridLog As System.Windows.Forms.DataGridView
    Friend WithEvents ActiveLoggingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogTimeStamp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LogSourceAccPay As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LogBooster As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LogCtx As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LogType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LogFunction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LogMsg As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ResetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerEvents As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ErrorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DebugToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoiseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeStamp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Key As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StoredInConfig As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DiffrentValue As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DefaultValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConfigValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RequestTyp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConfigTyp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Comment As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TargetSystem As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
