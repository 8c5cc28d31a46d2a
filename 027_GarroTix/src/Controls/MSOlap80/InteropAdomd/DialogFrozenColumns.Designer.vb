Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFrozenColumns
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.NUDIndex = New System.Windows.Forms.NumericUpDown()
        Me.LabelNewFrozenCols = New System.Windows.Forms.Label()
        Me.LabelResetToDefault = New System.Windows.Forms.Label()
        Me.RadioButtonREsetToDefault = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSetFrozen = New System.Windows.Forms.RadioButton()
        Me.PanelBottom.SuspendLayout()
        CType(Me.NUDIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 377, 50)
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelText = "Forecast periods"
        Me.PanelTop.Size = New System.Drawing.Size(377, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 180)
        Me.PanelBottom.Size = New System.Drawing.Size(377, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(277, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(183, 7)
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
        'NUDIndex
        '
        Me.NUDIndex.Location = New System.Drawing.Point(52, 136)
        Me.NUDIndex.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NUDIndex.Name = "NUDIndex"
        Me.NUDIndex.Size = New System.Drawing.Size(48, 21)
        Me.NUDIndex.TabIndex = 9
        Me.NUDIndex.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LabelNewFrozenCols
        '
        Me.LabelNewFrozenCols.AutoSize = True
        Me.LabelNewFrozenCols.Location = New System.Drawing.Point(49, 109)
        Me.LabelNewFrozenCols.Name = "LabelNewFrozenCols"
        Me.LabelNewFrozenCols.Size = New System.Drawing.Size(28, 13)
        Me.LabelNewFrozenCols.TabIndex = 69
        Me.LabelNewFrozenCols.Text = "New"
        '
        'LabelResetToDefault
        '
        Me.LabelResetToDefault.AutoSize = True
        Me.LabelResetToDefault.Location = New System.Drawing.Point(49, 79)
        Me.LabelResetToDefault.Name = "LabelResetToDefault"
        Me.LabelResetToDefault.Size = New System.Drawing.Size(35, 13)
        Me.LabelResetToDefault.TabIndex = 70
        Me.LabelResetToDefault.Text = "Reset"
        '
        'RadioButtonREsetToDefault
        '
        Me.RadioButtonREsetToDefault.AutoSize = True
        Me.RadioButtonREsetToDefault.Location = New System.Drawing.Point(29, 79)
        Me.RadioButtonREsetToDefault.Name = "RadioButtonREsetToDefault"
        Me.RadioButtonREsetToDefault.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonREsetToDefault.TabIndex = 71
        Me.RadioButtonREsetToDefault.TabStop = True
        Me.RadioButtonREsetToDefault.UseVisualStyleBackColor = True
        '
        'RadioButtonSetFrozen
        '
        Me.RadioButtonSetFrozen.AutoSize = True
        Me.RadioButtonSetFrozen.Location = New System.Drawing.Point(29, 109)
        Me.RadioButtonSetFrozen.Name = "RadioButtonSetFrozen"
        Me.RadioButtonSetFrozen.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonSetFrozen.TabIndex = 72
        Me.RadioButtonSetFrozen.TabStop = True
        Me.RadioButtonSetFrozen.UseVisualStyleBackColor = True
        '
        'DialogFrozenColumns
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(377, 220)
        Me.Controls.Add(Me.RadioButtonSetFrozen)
        Me.Controls.Add(Me.RadioButtonREsetToDefault)
        Me.Controls.Add(Me.LabelResetToDefault)
        Me.Controls.Add(Me.LabelNewFrozenCols)
        Me.Controls.Add(Me.NUDIndex)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "DialogFrozenColumns"
        Me.Text = "Select Period"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.NUDIndex, 0)
        Me.Controls.SetChildIndex(Me.LabelNewFrozenCols, 0)
        Me.Controls.SetChildIndex(Me.LabelResetToDefault, 0)
        Me.Controls.SetChildIndex(Me.RadioButtonREsetToDefault, 0)
        Me.Controls.SetChildIndex(Me.RadioButtonSetFrozen, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.NUDIndex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents NUDIndex As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelNewFrozenCols As System.Windows.Forms.Label
    Friend WithEvents LabelResetToDefault As System.Windows.Forms.Label
    Friend WithEvents RadioButtonREsetToDefault As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSetFrozen As System.Windows.Forms.RadioButton

End Class
End Namespace
