Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectLag
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.LabelPeriods = New System.Windows.Forms.Label
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.NUDIndex = New System.Windows.Forms.NumericUpDown
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBoxOptions = New System.Windows.Forms.GroupBox
        Me.RBAfter = New System.Windows.Forms.RadioButton
        Me.RBBefore = New System.Windows.Forms.RadioButton
        Me.LabelSelectedMemberAnd = New System.Windows.Forms.Label
        Me.LabelSelectedperiod = New System.Windows.Forms.Label
        CType(Me.NUDIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelPeriods
        '
        Me.LabelPeriods.AutoSize = True
        Me.LabelPeriods.Location = New System.Drawing.Point(105, 45)
        Me.LabelPeriods.Name = "LabelPeriods"
        Me.LabelPeriods.Size = New System.Drawing.Size(50, 13)
        Me.LabelPeriods.TabIndex = 0
        Me.LabelPeriods.Text = "period(s)"
        '
        'cmdOk
        '
        Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOk.Location = New System.Drawing.Point(249, 128)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(88, 26)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "Accept"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(343, 128)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 26)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'NUDIndex
        '
        Me.NUDIndex.Location = New System.Drawing.Point(37, 43)
        Me.NUDIndex.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NUDIndex.Name = "NUDIndex"
        Me.NUDIndex.Size = New System.Drawing.Size(48, 21)
        Me.NUDIndex.TabIndex = 4
        Me.NUDIndex.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'GroupBoxOptions
        '
        Me.GroupBoxOptions.Controls.Add(Me.RBAfter)
        Me.GroupBoxOptions.Controls.Add(Me.RBBefore)
        Me.GroupBoxOptions.Location = New System.Drawing.Point(37, 73)
        Me.GroupBoxOptions.Name = "GroupBoxOptions"
        Me.GroupBoxOptions.Size = New System.Drawing.Size(241, 43)
        Me.GroupBoxOptions.TabIndex = 5
        Me.GroupBoxOptions.TabStop = False
        '
        'RBAfter
        '
        Me.RBAfter.AutoSize = True
        Me.RBAfter.Location = New System.Drawing.Point(112, 19)
        Me.RBAfter.Name = "RBAfter"
        Me.RBAfter.Size = New System.Drawing.Size(50, 17)
        Me.RBAfter.TabIndex = 1
        Me.RBAfter.Text = "After"
        Me.RBAfter.UseVisualStyleBackColor = True
        '
        'RBBefore
        '
        Me.RBBefore.AutoSize = True
        Me.RBBefore.Checked = True
        Me.RBBefore.Location = New System.Drawing.Point(10, 19)
        Me.RBBefore.Name = "RBBefore"
        Me.RBBefore.Size = New System.Drawing.Size(57, 17)
        Me.RBBefore.TabIndex = 0
        Me.RBBefore.TabStop = True
        Me.RBBefore.Text = "Before"
        Me.RBBefore.UseVisualStyleBackColor = True
        '
        'LabelSelectedMemberAnd
        '
        Me.LabelSelectedMemberAnd.AutoSize = True
        Me.LabelSelectedMemberAnd.Location = New System.Drawing.Point(34, 24)
        Me.LabelSelectedMemberAnd.Name = "LabelSelectedMemberAnd"
        Me.LabelSelectedMemberAnd.Size = New System.Drawing.Size(113, 13)
        Me.LabelSelectedMemberAnd.TabIndex = 6
        Me.LabelSelectedMemberAnd.Text = "Selected member and "
        '
        'LabelSelectedperiod
        '
        Me.LabelSelectedperiod.AutoSize = True
        Me.LabelSelectedperiod.Location = New System.Drawing.Point(34, 128)
        Me.LabelSelectedperiod.Name = "LabelSelectedperiod"
        Me.LabelSelectedperiod.Size = New System.Drawing.Size(80, 13)
        Me.LabelSelectedperiod.TabIndex = 7
        Me.LabelSelectedperiod.Text = "selected period"
        '
        'FormSelectLag
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(452, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelSelectedperiod)
        Me.Controls.Add(Me.LabelSelectedMemberAnd)
        Me.Controls.Add(Me.GroupBoxOptions)
        Me.Controls.Add(Me.NUDIndex)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.LabelPeriods)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormSelectLag"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select..."
        CType(Me.NUDIndex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxOptions.ResumeLayout(False)
        Me.GroupBoxOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelPeriods As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents NUDIndex As System.Windows.Forms.NumericUpDown
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents GroupBoxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents RBBefore As System.Windows.Forms.RadioButton
    Friend WithEvents RBAfter As System.Windows.Forms.RadioButton
    Friend WithEvents LabelSelectedMemberAnd As System.Windows.Forms.Label
    Friend WithEvents LabelSelectedperiod As System.Windows.Forms.Label
End Class
End Namespace
