Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindReplaceMDXEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.txtReplace = New System.Windows.Forms.TextBox
        Me.txtFind = New System.Windows.Forms.TextBox
        Me.ButtonReplaceAll = New System.Windows.Forms.Button
        Me.ButtonReplace = New System.Windows.Forms.Button
        Me.ButtonFind = New System.Windows.Forms.Button
        Me.chkMatchCase = New System.Windows.Forms.CheckBox
        Me.chkMatchWord = New System.Windows.Forms.CheckBox
        Me.LabelReplace = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelFind = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtReplace
        '
        Me.txtReplace.AllowDrop = True
        Me.txtReplace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReplace.Location = New System.Drawing.Point(118, 53)
        Me.txtReplace.Name = "txtReplace"
        Me.txtReplace.Size = New System.Drawing.Size(143, 21)
        Me.txtReplace.TabIndex = 19
        '
        'txtFind
        '
        Me.txtFind.AllowDrop = True
        Me.txtFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFind.Location = New System.Drawing.Point(118, 26)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(143, 21)
        Me.txtFind.TabIndex = 18
        '
        'ButtonReplaceAll
        '
        Me.ButtonReplaceAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonReplaceAll.Enabled = False
        Me.ButtonReplaceAll.Location = New System.Drawing.Point(273, 80)
        Me.ButtonReplaceAll.Name = "ButtonReplaceAll"
        Me.ButtonReplaceAll.Size = New System.Drawing.Size(88, 24)
        Me.ButtonReplaceAll.TabIndex = 16
        Me.ButtonReplaceAll.Text = "Replace All"
        Me.ButtonReplaceAll.UseVisualStyleBackColor = True
        '
        'ButtonReplace
        '
        Me.ButtonReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonReplace.Enabled = False
        Me.ButtonReplace.Location = New System.Drawing.Point(273, 50)
        Me.ButtonReplace.Name = "ButtonReplace"
        Me.ButtonReplace.Size = New System.Drawing.Size(88, 24)
        Me.ButtonReplace.TabIndex = 15
        Me.ButtonReplace.Text = "Replace"
        Me.ButtonReplace.UseVisualStyleBackColor = True
        '
        'ButtonFind
        '
        Me.ButtonFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonFind.Enabled = False
        Me.ButtonFind.Location = New System.Drawing.Point(273, 23)
        Me.ButtonFind.Name = "ButtonFind"
        Me.ButtonFind.Size = New System.Drawing.Size(88, 24)
        Me.ButtonFind.TabIndex = 14
        Me.ButtonFind.Text = "Find Next"
        Me.ButtonFind.UseVisualStyleBackColor = True
        '
        'chkMatchCase
        '
        Me.chkMatchCase.AutoSize = True
        Me.chkMatchCase.Location = New System.Drawing.Point(6, 45)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.Size = New System.Drawing.Size(80, 17)
        Me.chkMatchCase.TabIndex = 1
        Me.chkMatchCase.Text = "Match case"
        Me.chkMatchCase.UseVisualStyleBackColor = True
        '
        'chkMatchWord
        '
        Me.chkMatchWord.AutoSize = True
        Me.chkMatchWord.Location = New System.Drawing.Point(6, 18)
        Me.chkMatchWord.Name = "chkMatchWord"
        Me.chkMatchWord.Size = New System.Drawing.Size(136, 17)
        Me.chkMatchWord.TabIndex = 0
        Me.chkMatchWord.Text = "Match whole word only"
        Me.chkMatchWord.UseVisualStyleBackColor = True
        '
        'LabelReplace
        '
        Me.LabelReplace.AutoSize = True
        Me.LabelReplace.Location = New System.Drawing.Point(11, 56)
        Me.LabelReplace.Name = "LabelReplace"
        Me.LabelReplace.Size = New System.Drawing.Size(70, 13)
        Me.LabelReplace.TabIndex = 13
        Me.LabelReplace.Text = "Replace With"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chkMatchCase)
        Me.GroupBox1.Controls.Add(Me.chkMatchWord)
        Me.GroupBox1.Location = New System.Drawing.Point(367, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(167, 94)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        '
        'LabelFind
        '
        Me.LabelFind.AutoSize = True
        Me.LabelFind.Location = New System.Drawing.Point(11, 29)
        Me.LabelFind.Name = "LabelFind"
        Me.LabelFind.Size = New System.Drawing.Size(56, 13)
        Me.LabelFind.TabIndex = 11
        Me.LabelFind.Text = "Find What"
        '
        'FindReplaceMDXEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Controls.Add(Me.txtReplace)
        Me.Controls.Add(Me.txtFind)
        Me.Controls.Add(Me.ButtonReplaceAll)
        Me.Controls.Add(Me.ButtonReplace)
        Me.Controls.Add(Me.ButtonFind)
        Me.Controls.Add(Me.LabelReplace)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LabelFind)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FindReplaceMDXEditor"
        Me.Size = New System.Drawing.Size(552, 170)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtReplace As System.Windows.Forms.TextBox
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents ButtonReplaceAll As System.Windows.Forms.Button
    Friend WithEvents ButtonReplace As System.Windows.Forms.Button
    Friend WithEvents ButtonFind As System.Windows.Forms.Button
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents chkMatchWord As System.Windows.Forms.CheckBox
    Friend WithEvents LabelReplace As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFind As System.Windows.Forms.Label

End Class
End Namespace
