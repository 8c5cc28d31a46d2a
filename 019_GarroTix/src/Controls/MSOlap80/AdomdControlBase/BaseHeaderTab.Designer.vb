Namespace Controls.MSOlap80.AdomdControlBase
Partial Public Class BaseHeaderTab
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Protected Friend WithEvents TabMainControl As GarroTix.Controls.ControlBase.SuperTabStandard

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabMainControl = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.SuspendLayout()
        '
        'TabMainControl
        '
        Me.TabMainControl.BackColor = System.Drawing.SystemColors.Control
        Me.TabMainControl.ControlBottomOffset = 0
        Me.TabMainControl.ControlLeftOffset = 0
        Me.TabMainControl.ControlRightOffset = 0
        Me.TabMainControl.ControlTopOffset = 0
        Me.TabMainControl.DrawBorder = False
        Me.TabMainControl.DrawBorderColor = System.Drawing.Color.FromArgb(CType(127, Byte), CType(127, Byte), CType(127, Byte))
        Me.TabMainControl.DrawSeperator = True
        Me.TabMainControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabMainControl.HideTabs = False
        Me.TabMainControl.ImageList = Nothing
        Me.TabMainControl.Location = New System.Drawing.Point(8, 24)
        Me.TabMainControl.Name = "TabMainControl"
        Me.TabMainControl.PositionTop = False
        Me.TabMainControl.RecordFocus = True
        Me.TabMainControl.SelectedTabPage = Nothing
        Me.TabMainControl.ShrinkPagesToFit = True
        Me.TabMainControl.Size = New System.Drawing.Size(256, 224)
        Me.TabMainControl.TabAreaColor = System.Drawing.SystemColors.Control
        Me.TabMainControl.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMainControl.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMainControl.TabIndex = 5
        Me.TabMainControl.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Office2003
        Me.TabMainControl.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'BaseHeaderTab
        '
        Me.Controls.Add(Me.TabMainControl)
        Me.Name = "BaseHeaderTab"
        Me.Size = New System.Drawing.Size(272, 264)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
