Namespace Controls.ControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseHeaderTab
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabMainControl = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.SuspendLayout()
        '
        'TabMainControl
        '
        Me.TabMainControl.BackColor = System.Drawing.SystemColors.Control
        Me.TabMainControl.BoldSelected = False
        Me.TabMainControl.ControlBottomOffset = 0
        Me.TabMainControl.ControlLeftOffset = 0
        Me.TabMainControl.ControlRightOffset = 0
        Me.TabMainControl.ControlTopOffset = 0
        Me.TabMainControl.DrawBorder = False
        Me.TabMainControl.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.TabMainControl.DrawSeperator = True
        Me.TabMainControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabMainControl.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.TabMainControl.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.TabMainControl.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.TabMainControl.HideTabs = False
        Me.TabMainControl.ImageList = Nothing
        Me.TabMainControl.Location = New System.Drawing.Point(12, 22)
        Me.TabMainControl.Name = "TabMainControl"
        Me.TabMainControl.PositionTop = False
        Me.TabMainControl.RecordFocus = True
        Me.TabMainControl.SelectedTabPage = Nothing
        Me.TabMainControl.ShrinkPagesToFit = True
        Me.TabMainControl.Size = New System.Drawing.Size(256, 224)
        Me.TabMainControl.TabAreaColor = System.Drawing.SystemColors.Control
        Me.TabMainControl.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMainControl.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMainControl.TabIndex = 6
        Me.TabMainControl.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.tbaBox
        Me.TabMainControl.TextAlignment = System.Drawing.StringAlignment.Center
        Me.TabMainControl.TextColor = System.Drawing.SystemColors.ControlText
        Me.TabMainControl.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'BaseHeaderTab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabMainControl)
        Me.Name = "BaseHeaderTab"
        Me.Size = New System.Drawing.Size(301, 273)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents TabMainControl As GarroTix.Controls.ControlBase.SuperTabStandard
End Class
End Namespace
