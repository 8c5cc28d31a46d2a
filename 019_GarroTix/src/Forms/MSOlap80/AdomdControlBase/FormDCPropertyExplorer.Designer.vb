Namespace Forms.MSOlap80.AdomdControlBase
Partial Public Class FormDCPropertyExplorer
    Inherits FormDockContentBase

    Friend WithEvents ToolBandControl As GarroTix.Controls.SuperToolbar.ToolBand
    Private components As System.ComponentModel.IContainer
    Protected Friend WithEvents TabMainControl As GarroTix.Controls.ControlBase.SuperTabStandard
    Protected Friend WithEvents tpGeneral As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents tpAdvanced As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents ListViewControl As System.Windows.Forms.ListView

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolBandControl = New GarroTix.Controls.SuperToolbar.ToolBand
        Me.TabMainControl = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.tpGeneral = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.tpAdvanced = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.tpGeneral.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolBandControl
        '
        Me.ToolBandControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ToolBandControl.BandStyle = GarroTix.Controls.SuperToolbar.VisualStyleEnum.Office2003
        Me.ToolBandControl.ButtonSize = New System.Drawing.Size(16, 16)
        Me.ToolBandControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolBandControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.ToolBandControl.GradientAngle = GarroTix.Controls.SuperToolbar.GradientAngleEnum.angle90
        Me.ToolBandControl.GradientEndColor = System.Drawing.SystemColors.ControlLight
        Me.ToolBandControl.GradientStartColor = System.Drawing.SystemColors.Control
        Me.ToolBandControl.GradientStyle = GarroTix.Controls.SuperToolbar.GradientStyleEnum.uniform
        Me.ToolBandControl.ImageList = Nothing
        Me.ToolBandControl.Location = New System.Drawing.Point(0, 0)
        Me.ToolBandControl.Name = "ToolBandControl"
        Me.ToolBandControl.Size = New System.Drawing.Size(192, 26)
        Me.ToolBandControl.TabIndex = 4
        '
        'TabMainControl
        '
        Me.TabMainControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.TabMainControl.BoldSelected = False
        Me.TabMainControl.ControlBottomOffset = 0
        Me.TabMainControl.ControlLeftOffset = 0
        Me.TabMainControl.ControlRightOffset = 0
        Me.TabMainControl.ControlTopOffset = 0
        Me.TabMainControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMainControl.DrawBorder = True
        Me.TabMainControl.DrawBorderColor = System.Drawing.SystemColors.ControlDark
        Me.TabMainControl.DrawSeperator = False
        Me.TabMainControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabMainControl.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.TabMainControl.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.TabMainControl.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.TabMainControl.HideTabs = False
        Me.TabMainControl.ImageList = Nothing
        Me.TabMainControl.Location = New System.Drawing.Point(0, 26)
        Me.TabMainControl.Name = "TabMainControl"
        Me.TabMainControl.PositionTop = False
        Me.TabMainControl.RecordFocus = True
        Me.TabMainControl.SelectedPageIndex = 0
        Me.TabMainControl.SelectedTabPage = Me.tpGeneral
        Me.TabMainControl.ShrinkPagesToFit = True
        Me.TabMainControl.Size = New System.Drawing.Size(192, 452)
        Me.TabMainControl.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.WinXPClassic
        Me.TabMainControl.SuperTabPages.Add(Me.tpGeneral)
        Me.TabMainControl.SuperTabPages.Add(Me.tpAdvanced)
        Me.TabMainControl.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.TabMainControl.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMainControl.TabBoxLineColor = System.Drawing.SystemColors.ControlDarkDark
        Me.TabMainControl.TabIndex = 6
        Me.TabMainControl.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Normal
        Me.TabMainControl.TextAlignment = System.Drawing.StringAlignment.Center
        Me.TabMainControl.TextColor = System.Drawing.SystemColors.ControlText
        Me.TabMainControl.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tpGeneral
        '
        Me.tpGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGeneral.Control = Nothing
        Me.tpGeneral.Controls.Add(Me.ListViewControl)
        Me.tpGeneral.DrawBounds = New System.Drawing.Rectangle(3, 429, 46, 23)
        Me.tpGeneral.Image = Nothing
        Me.tpGeneral.ImageList = Nothing
        Me.tpGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Selected = True
        Me.tpGeneral.Size = New System.Drawing.Size(190, 427)
        Me.tpGeneral.StartFocus = Nothing
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Title = "General"
        Me.tpGeneral.ToolTip = ""
        '
        'ListViewControl
        '
        Me.ListViewControl.AllowDrop = True
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 0)
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(190, 427)
        Me.ListViewControl.TabIndex = 13
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'tpAdvanced
        '
        Me.tpAdvanced.BackColor = System.Drawing.SystemColors.Control
        Me.tpAdvanced.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpAdvanced.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpAdvanced.Control = Nothing
        Me.tpAdvanced.DrawBounds = New System.Drawing.Rectangle(50, 429, 56, 23)
        Me.tpAdvanced.Image = Nothing
        Me.tpAdvanced.ImageList = Nothing
        Me.tpAdvanced.Location = New System.Drawing.Point(0, 0)
        Me.tpAdvanced.Name = "tpAdvanced"
        Me.tpAdvanced.Selected = False
        Me.tpAdvanced.Size = New System.Drawing.Size(190, 427)
        Me.tpAdvanced.StartFocus = Nothing
        Me.tpAdvanced.TabIndex = 1
        Me.tpAdvanced.Title = "Advanced"
        Me.tpAdvanced.ToolTip = ""
        '
        'FormDCPropertyExplorer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(192, 478)
        Me.Controls.Add(Me.TabMainControl)
        Me.Controls.Add(Me.ToolBandControl)
        Me.Name = "FormDCPropertyExplorer"
        Me.TabText = "Properties"
        Me.Text = "Properties"
        Me.tpGeneral.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
