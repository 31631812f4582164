Namespace SPAP
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRegExp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRegExp))
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.TxtRE = New System.Windows.Forms.TextBox()
        Me.TxtContent = New System.Windows.Forms.TextBox()
        Me.LabelInstruction1 = New System.Windows.Forms.Label()
        Me.LabelContent = New System.Windows.Forms.Label()
        Me.TxtResult = New System.Windows.Forms.TextBox()
        Me.LabelResult = New System.Windows.Forms.Label()
        Me.BtnMatch = New System.Windows.Forms.Button()
        Me.BtnFind1 = New System.Windows.Forms.Button()
        Me.LabelInstruction2 = New System.Windows.Forms.Label()
        Me.TxtRE2 = New System.Windows.Forms.TextBox()
        Me.TxtComment = New System.Windows.Forms.TextBox()
        Me.LabelComment = New System.Windows.Forms.Label()
        Me.BtnFind2 = New System.Windows.Forms.Button()
        Me.BtnSubRE3 = New System.Windows.Forms.Button()
        Me.BtnSubRE4 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BtnCalculate9 = New System.Windows.Forms.Button()
        Me.BtnCalculate = New System.Windows.Forms.Button()
        Me.BtnPipedSubRE5 = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(647, 453)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(184, 34)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Close"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'TxtRE
        '
        Me.TxtRE.Location = New System.Drawing.Point(12, 29)
        Me.TxtRE.Name = "TxtRE"
        Me.TxtRE.Size = New System.Drawing.Size(620, 22)
        Me.TxtRE.TabIndex = 1
        '
        'TxtContent
        '
        Me.TxtContent.Location = New System.Drawing.Point(12, 119)
        Me.TxtContent.Multiline = True
        Me.TxtContent.Name = "TxtContent"
        Me.TxtContent.Size = New System.Drawing.Size(620, 269)
        Me.TxtContent.TabIndex = 2
        '
        'LabelInstruction1
        '
        Me.LabelInstruction1.Location = New System.Drawing.Point(12, 9)
        Me.LabelInstruction1.Name = "LabelInstruction1"
        Me.LabelInstruction1.Size = New System.Drawing.Size(620, 17)
        Me.LabelInstruction1.TabIndex = 3
        Me.LabelInstruction1.Text = "Instruction (Regular expression (RE) , MathStr)"
        '
        'LabelContent
        '
        Me.LabelContent.Location = New System.Drawing.Point(12, 99)
        Me.LabelContent.Name = "LabelContent"
        Me.LabelContent.Size = New System.Drawing.Size(620, 17)
        Me.LabelContent.TabIndex = 4
        Me.LabelContent.Text = "Content"
        '
        'TxtResult
        '
        Me.TxtResult.Location = New System.Drawing.Point(12, 411)
        Me.TxtResult.Multiline = True
        Me.TxtResult.Name = "TxtResult"
        Me.TxtResult.ReadOnly = True
        Me.TxtResult.Size = New System.Drawing.Size(620, 76)
        Me.TxtResult.TabIndex = 5
        '
        'LabelResult
        '
        Me.LabelResult.AutoSize = True
        Me.LabelResult.Location = New System.Drawing.Point(12, 391)
        Me.LabelResult.Name = "LabelResult"
        Me.LabelResult.Size = New System.Drawing.Size(48, 17)
        Me.LabelResult.TabIndex = 6
        Me.LabelResult.Text = "Result"
        '
        'BtnMatch
        '
        Me.BtnMatch.Location = New System.Drawing.Point(3, 5)
        Me.BtnMatch.Name = "BtnMatch"
        Me.BtnMatch.Size = New System.Drawing.Size(184, 34)
        Me.BtnMatch.TabIndex = 7
        Me.BtnMatch.Text = "Does RE match content"
        Me.BtnMatch.UseVisualStyleBackColor = True
        '
        'BtnFind1
        '
        Me.BtnFind1.Location = New System.Drawing.Point(3, 45)
        Me.BtnFind1.Name = "BtnFind1"
        Me.BtnFind1.Size = New System.Drawing.Size(184, 34)
        Me.BtnFind1.TabIndex = 8
        Me.BtnFind1.Text = "Search RE (1)"
        Me.BtnFind1.UseVisualStyleBackColor = True
        '
        'LabelInstruction2
        '
        Me.LabelInstruction2.Location = New System.Drawing.Point(12, 54)
        Me.LabelInstruction2.Name = "LabelInstruction2"
        Me.LabelInstruction2.Size = New System.Drawing.Size(311, 17)
        Me.LabelInstruction2.TabIndex = 9
        Me.LabelInstruction2.Text = "Instruction 2"
        '
        'TxtRE2
        '
        Me.TxtRE2.Location = New System.Drawing.Point(12, 74)
        Me.TxtRE2.Name = "TxtRE2"
        Me.TxtRE2.Size = New System.Drawing.Size(311, 22)
        Me.TxtRE2.TabIndex = 10
        '
        'TxtComment
        '
        Me.TxtComment.Location = New System.Drawing.Point(329, 74)
        Me.TxtComment.Name = "TxtComment"
        Me.TxtComment.Size = New System.Drawing.Size(303, 22)
        Me.TxtComment.TabIndex = 11
        '
        'LabelComment
        '
        Me.LabelComment.Location = New System.Drawing.Point(326, 54)
        Me.LabelComment.Name = "LabelComment"
        Me.LabelComment.Size = New System.Drawing.Size(306, 17)
        Me.LabelComment.TabIndex = 12
        Me.LabelComment.Text = "Comment"
        '
        'BtnFind2
        '
        Me.BtnFind2.Location = New System.Drawing.Point(3, 85)
        Me.BtnFind2.Name = "BtnFind2"
        Me.BtnFind2.Size = New System.Drawing.Size(184, 34)
        Me.BtnFind2.TabIndex = 13
        Me.BtnFind2.Text = "Search RE (2)"
        Me.BtnFind2.UseVisualStyleBackColor = True
        '
        'BtnSubRE3
        '
        Me.BtnSubRE3.Location = New System.Drawing.Point(3, 125)
        Me.BtnSubRE3.Name = "BtnSubRE3"
        Me.BtnSubRE3.Size = New System.Drawing.Size(184, 34)
        Me.BtnSubRE3.TabIndex = 14
        Me.BtnSubRE3.Text = "SubRE (3)"
        Me.BtnSubRE3.UseVisualStyleBackColor = True
        '
        'BtnSubRE4
        '
        Me.BtnSubRE4.Location = New System.Drawing.Point(3, 165)
        Me.BtnSubRE4.Name = "BtnSubRE4"
        Me.BtnSubRE4.Size = New System.Drawing.Size(184, 34)
        Me.BtnSubRE4.TabIndex = 15
        Me.BtnSubRE4.Text = "SubRE (4)"
        Me.BtnSubRE4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BtnCalculate9)
        Me.Panel1.Controls.Add(Me.BtnCalculate)
        Me.Panel1.Controls.Add(Me.BtnPipedSubRE5)
        Me.Panel1.Controls.Add(Me.BtnMatch)
        Me.Panel1.Controls.Add(Me.BtnSubRE4)
        Me.Panel1.Controls.Add(Me.BtnFind1)
        Me.Panel1.Controls.Add(Me.BtnSubRE3)
        Me.Panel1.Controls.Add(Me.BtnFind2)
        Me.Panel1.Location = New System.Drawing.Point(644, 29)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(195, 379)
        Me.Panel1.TabIndex = 16
        '
        'BtnCalculate9
        '
        Me.BtnCalculate9.Location = New System.Drawing.Point(3, 285)
        Me.BtnCalculate9.Name = "BtnCalculate9"
        Me.BtnCalculate9.Size = New System.Drawing.Size(184, 34)
        Me.BtnCalculate9.TabIndex = 18
        Me.BtnCalculate9.Text = "Calculate (9)"
        Me.BtnCalculate9.UseVisualStyleBackColor = True
        '
        'BtnCalculate
        '
        Me.BtnCalculate.Location = New System.Drawing.Point(3, 245)
        Me.BtnCalculate.Name = "BtnCalculate"
        Me.BtnCalculate.Size = New System.Drawing.Size(184, 34)
        Me.BtnCalculate.TabIndex = 17
        Me.BtnCalculate.Text = "Calculate (8)"
        Me.BtnCalculate.UseVisualStyleBackColor = True
        '
        'BtnPipedSubRE5
        '
        Me.BtnPipedSubRE5.Location = New System.Drawing.Point(3, 205)
        Me.BtnPipedSubRE5.Name = "BtnPipedSubRE5"
        Me.BtnPipedSubRE5.Size = New System.Drawing.Size(184, 34)
        Me.BtnPipedSubRE5.TabIndex = 16
        Me.BtnPipedSubRE5.Text = "PipedSubRE (5)"
        Me.BtnPipedSubRE5.UseVisualStyleBackColor = True
        '
        'FrmRegExp
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(850, 493)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LabelComment)
        Me.Controls.Add(Me.TxtComment)
        Me.Controls.Add(Me.TxtRE2)
        Me.Controls.Add(Me.LabelInstruction2)
        Me.Controls.Add(Me.LabelResult)
        Me.Controls.Add(Me.TxtResult)
        Me.Controls.Add(Me.LabelContent)
        Me.Controls.Add(Me.LabelInstruction1)
        Me.Controls.Add(Me.TxtContent)
        Me.Controls.Add(Me.TxtRE)
        Me.Controls.Add(Me.ButtonOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmRegExp"
        Me.ShowInTaskbar = False
        Me.Text = "Test RegExp"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents TxtRE As System.Windows.Forms.TextBox
    Friend WithEvents TxtContent As System.Windows.Forms.TextBox
    Friend WithEvents LabelInstruction1 As System.Windows.Forms.Label
    Friend WithEvents LabelContent As System.Windows.Forms.Label
    Friend WithEvents TxtResult As System.Windows.Forms.TextBox
    Friend WithEvents LabelResult As System.Windows.Forms.Label
    Friend WithEvents BtnMatch As System.Windows.Forms.Button
    Friend WithEvents BtnFind1 As System.Windows.Forms.Button
    Friend WithEvents LabelInstruction2 As System.Windows.Forms.Label
    Friend WithEvents TxtRE2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtComment As System.Windows.Forms.TextBox
    Friend WithEvents LabelComment As System.Windows.Forms.Label
    Friend WithEvents BtnFind2 As System.Windows.Forms.Button
    Friend WithEvents BtnSubRE3 As System.Windows.Forms.Button
    Friend WithEvents BtnSubRE4 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BtnPipedSubRE5 As System.Windows.Forms.Button
    Friend WithEvents BtnCalculate As System.Windows.Forms.Button
    Friend WithEvents BtnCalculate9 As System.Windows.Forms.Button
End Class
End Namespace
