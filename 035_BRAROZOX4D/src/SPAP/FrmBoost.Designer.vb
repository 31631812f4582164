Namespace SPAP
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBoost
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBoost))
        Me.TextBoxComment = New System.Windows.Forms.TextBox
        Me.TextBoxInstruction1 = New System.Windows.Forms.TextBox
        Me.TextBoxInstruction2 = New System.Windows.Forms.TextBox
        Me.Lbl1 = New System.Windows.Forms.Label
        Me.Lbl2 = New System.Windows.Forms.Label
        Me.BtnOk = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnTest = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TextBoxComment
        '
        Me.TextBoxComment.Location = New System.Drawing.Point(12, 12)
        Me.TextBoxComment.Multiline = True
        Me.TextBoxComment.Name = "TextBoxComment"
        Me.TextBoxComment.ReadOnly = True
        Me.TextBoxComment.Size = New System.Drawing.Size(368, 91)
        Me.TextBoxComment.TabIndex = 8
        Me.TextBoxComment.TabStop = False
        '
        'TextBoxInstruction1
        '
        Me.TextBoxInstruction1.Location = New System.Drawing.Point(12, 128)
        Me.TextBoxInstruction1.Name = "TextBoxInstruction1"
        Me.TextBoxInstruction1.Size = New System.Drawing.Size(368, 20)
        Me.TextBoxInstruction1.TabIndex = 1
        '
        'TextBoxInstruction2
        '
        Me.TextBoxInstruction2.Location = New System.Drawing.Point(12, 173)
        Me.TextBoxInstruction2.Name = "TextBoxInstruction2"
        Me.TextBoxInstruction2.Size = New System.Drawing.Size(368, 20)
        Me.TextBoxInstruction2.TabIndex = 2
        '
        'Lbl1
        '
        Me.Lbl1.Location = New System.Drawing.Point(9, 106)
        Me.Lbl1.Name = "Lbl1"
        Me.Lbl1.Size = New System.Drawing.Size(371, 19)
        Me.Lbl1.TabIndex = 5
        Me.Lbl1.Text = "Instruction 1"
        '
        'Lbl2
        '
        Me.Lbl2.Location = New System.Drawing.Point(9, 151)
        Me.Lbl2.Name = "Lbl2"
        Me.Lbl2.Size = New System.Drawing.Size(371, 19)
        Me.Lbl2.TabIndex = 6
        Me.Lbl2.Text = "Instruction 2"
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(263, 210)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(116, 34)
        Me.BtnOk.TabIndex = 5
        Me.BtnOk.Text = "Add/Insert"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(141, 210)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(116, 34)
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnTest
        '
        Me.BtnTest.Location = New System.Drawing.Point(12, 211)
        Me.BtnTest.Name = "BtnTest"
        Me.BtnTest.Size = New System.Drawing.Size(101, 33)
        Me.BtnTest.TabIndex = 3
        Me.BtnTest.Text = "Test"
        Me.BtnTest.UseVisualStyleBackColor = True
        '
        'FrmBoost
        '
        Me.AcceptButton = Me.BtnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(394, 253)
        Me.Controls.Add(Me.BtnTest)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.Lbl2)
        Me.Controls.Add(Me.Lbl1)
        Me.Controls.Add(Me.TextBoxInstruction2)
        Me.Controls.Add(Me.TextBoxComment)
        Me.Controls.Add(Me.TextBoxInstruction1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmBoost"
        Me.Text = "Booster command"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxComment As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxInstruction1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxInstruction2 As System.Windows.Forms.TextBox
    Friend WithEvents Lbl1 As System.Windows.Forms.Label
    Friend WithEvents Lbl2 As System.Windows.Forms.Label
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnTest As System.Windows.Forms.Button
End Class
End Namespace
