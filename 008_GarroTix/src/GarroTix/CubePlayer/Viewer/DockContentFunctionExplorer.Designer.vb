Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockContentFunctionExplorer
    Inherits GarroTix.DockingManager.DockContent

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
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip()
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard()
        Me.STPFunctions = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.tvFunctions = New System.Windows.Forms.TreeView()
        Me.STPTemplates = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.tvTemplates = New System.Windows.Forms.TreeView()
        Me.STPFunctions.SuspendLayout()
        Me.STPTemplates.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(263, 25)
        Me.ToolStripGeneral.TabIndex = 1
        Me.ToolStripGeneral.Text = "ToolStrip1"
        '
        'tabMain
        '
        Me.tabMain.BackColor = System.Drawing.SystemColors.Control
        Me.tabMain.BoldSelected = True
        Me.tabMain.ControlBottomOffset = 0
        Me.tabMain.ControlLeftOffset = 0
        Me.tabMain.ControlRightOffset = 0
        Me.tabMain.ControlTopOffset = 0
        Me.tabMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.DrawBorder = True
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.tabMain.DrawSeperator = True
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.tabMain.HeaderEndColor = System.Drawing.Color.LightSteelBlue
        Me.tabMain.HeaderForeColor = System.Drawing.Color.Black
        Me.tabMain.HeaderStartColor = System.Drawing.Color.AliceBlue
        Me.tabMain.HideTabs = True
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 25)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = False
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 1
        Me.tabMain.SelectedTabPage = Me.STPFunctions
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(263, 476)
        Me.tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.AllFull
        Me.tabMain.SuperTabPages.Add(Me.STPTemplates)
        Me.tabMain.SuperTabPages.Add(Me.STPFunctions)
        Me.tabMain.TabAreaColor = System.Drawing.Color.AliceBlue
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 2
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Tab
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Near
        Me.tabMain.TextColor = System.Drawing.Color.Black
        Me.tabMain.TextInactiveColor = System.Drawing.Color.Black
        '
        'STPFunctions
        '
        Me.STPFunctions.BackColor = System.Drawing.SystemColors.Control
        Me.STPFunctions.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPFunctions.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPFunctions.Control = Nothing
        Me.STPFunctions.Controls.Add(Me.tvFunctions)
        Me.STPFunctions.DrawBounds = New System.Drawing.Rectangle(63, 453, 55, 19)
        Me.STPFunctions.Image = Nothing
        Me.STPFunctions.ImageList = Nothing
        Me.STPFunctions.Location = New System.Drawing.Point(0, 0)
        Me.STPFunctions.Name = "STPFunctions"
        Me.STPFunctions.Selected = True
        Me.STPFunctions.Size = New System.Drawing.Size(263, 476)
        Me.STPFunctions.StartFocus = Nothing
        Me.STPFunctions.TabIndex = 1
        Me.STPFunctions.Title = "Functions"
        Me.STPFunctions.ToolTip = ""
        '
        'tvFunctions
        '
        Me.tvFunctions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvFunctions.Location = New System.Drawing.Point(0, 0)
        Me.tvFunctions.Name = "tvFunctions"
        Me.tvFunctions.Size = New System.Drawing.Size(263, 476)
        Me.tvFunctions.TabIndex = 3
        '
        'STPTemplates
        '
        Me.STPTemplates.BackColor = System.Drawing.SystemColors.Control
        Me.STPTemplates.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPTemplates.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPTemplates.Control = Nothing
        Me.STPTemplates.Controls.Add(Me.tvTemplates)
        Me.STPTemplates.DrawBounds = New System.Drawing.Rectangle(3, 453, 59, 19)
        Me.STPTemplates.Image = Nothing
        Me.STPTemplates.ImageList = Nothing
        Me.STPTemplates.Location = New System.Drawing.Point(0, 0)
        Me.STPTemplates.Name = "STPTemplates"
        Me.STPTemplates.Selected = False
        Me.STPTemplates.Size = New System.Drawing.Size(263, 476)
        Me.STPTemplates.StartFocus = Nothing
        Me.STPTemplates.TabIndex = 0
        Me.STPTemplates.Title = "Templates"
        Me.STPTemplates.ToolTip = ""
        '
        'tvTemplates
        '
        Me.tvTemplates.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvTemplates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvTemplates.Location = New System.Drawing.Point(0, 0)
        Me.tvTemplates.Name = "tvTemplates"
        Me.tvTemplates.Size = New System.Drawing.Size(263, 476)
        Me.tvTemplates.TabIndex = 2
        '
        'DockContentFunctionExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(263, 501)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
            Or GarroTix.DockingManager.DockAreas.DockTop) _
            Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentFunctionExplorer"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockLeft
        Me.TabText = "Functions"
        Me.Text = "Functions"
        Me.STPFunctions.ResumeLayout(False)
        Me.STPTemplates.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip
    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPTemplates As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents STPFunctions As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tvFunctions As System.Windows.Forms.TreeView
    Friend WithEvents tvTemplates As System.Windows.Forms.TreeView
End Class
End Namespace
