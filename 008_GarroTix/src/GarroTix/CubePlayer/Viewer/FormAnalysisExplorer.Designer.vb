Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAnalysisExplorer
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
        Me.ToolBandControl = New System.Windows.Forms.ToolStrip
        Me.TabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.STPABC = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ABCAnalysisExplorer = New GarroTix.CubePlayer.Viewer.ControlABCAnalysisExplorer
        Me.PanelRepository = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.LabelNewABCAnalysis = New System.Windows.Forms.Label
        Me.STPABC.SuspendLayout()
        Me.PanelRepository.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolBandControl
        '
        Me.ToolBandControl.Location = New System.Drawing.Point(0, 0)
        Me.ToolBandControl.Name = "ToolBandControl"
        Me.ToolBandControl.Size = New System.Drawing.Size(219, 25)
        Me.ToolBandControl.TabIndex = 1
        '
        'TabMain
        '
        Me.TabMain.BackColor = System.Drawing.SystemColors.Control
        Me.TabMain.BoldSelected = False
        Me.TabMain.ControlBottomOffset = 0
        Me.TabMain.ControlLeftOffset = 0
        Me.TabMain.ControlRightOffset = 0
        Me.TabMain.ControlTopOffset = 0
        Me.TabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMain.DrawBorder = True
        Me.TabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.TabMain.DrawSeperator = True
        Me.TabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.TabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.TabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.TabMain.HideTabs = False
        Me.TabMain.ImageList = Nothing
        Me.TabMain.Location = New System.Drawing.Point(0, 25)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.PositionTop = False
        Me.TabMain.RecordFocus = True
        Me.TabMain.SelectedPageIndex = 0
        Me.TabMain.SelectedTabPage = Me.STPABC
        Me.TabMain.ShrinkPagesToFit = True
        Me.TabMain.Size = New System.Drawing.Size(219, 537)
        Me.TabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Style3
        Me.TabMain.SuperTabPages.Add(Me.STPABC)
        Me.TabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.TabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMain.TabIndex = 2
        Me.TabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Style1
        Me.TabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.TabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.TabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'STPABC
        '
        Me.STPABC.BackColor = System.Drawing.SystemColors.Control
        Me.STPABC.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPABC.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPABC.Control = Nothing
        Me.STPABC.Controls.Add(Me.ABCAnalysisExplorer)
        Me.STPABC.Controls.Add(Me.PanelRepository)
        Me.STPABC.DrawBounds = New System.Drawing.Rectangle(3, 514, 71, 19)
        Me.STPABC.Image = Nothing
        Me.STPABC.ImageList = Nothing
        Me.STPABC.Location = New System.Drawing.Point(0, 0)
        Me.STPABC.Name = "STPABC"
        Me.STPABC.Selected = True
        Me.STPABC.Size = New System.Drawing.Size(219, 514)
        Me.STPABC.StartFocus = Nothing
        Me.STPABC.TabIndex = 0
        Me.STPABC.Title = "ABC Analysis"
        Me.STPABC.ToolTip = "ABC Analysis"
        '
        'ABCAnalysisExplorer
        '
        Me.ABCAnalysisExplorer.BackColor = System.Drawing.SystemColors.Control
        Me.ABCAnalysisExplorer.ControlBottomOffset = 0
        Me.ABCAnalysisExplorer.ControlLeftOffset = 0
        Me.ABCAnalysisExplorer.ControlRightOffset = 0
        Me.ABCAnalysisExplorer.ControlTopOffset = 0
        Me.ABCAnalysisExplorer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ABCAnalysisExplorer.DrawBorder = False
        Me.ABCAnalysisExplorer.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.ABCAnalysisExplorer.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.ABCAnalysisExplorer.Location = New System.Drawing.Point(0, 0)
        Me.ABCAnalysisExplorer.Name = "ABCAnalysisExplorer"
        Me.ABCAnalysisExplorer.Size = New System.Drawing.Size(219, 484)
        Me.ABCAnalysisExplorer.TabIndex = 9
        '
        'PanelRepository
        '
        Me.PanelRepository.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PanelRepository.BackColor1 = System.Drawing.Color.AliceBlue
        Me.PanelRepository.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelRepository.Controls.Add(Me.LabelNewABCAnalysis)
        Me.PanelRepository.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelRepository.DrawBounds = New System.Drawing.Rectangle(0, 0, 219, 30)
        Me.PanelRepository.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.PanelRepository.Image = Nothing
        Me.PanelRepository.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelRepository.ImageList = Nothing
        Me.PanelRepository.ImagePositionLeft = True
        Me.PanelRepository.Location = New System.Drawing.Point(0, 484)
        Me.PanelRepository.Name = "PanelRepository"
        Me.PanelRepository.PanelBackgroundImage = Nothing
        Me.PanelRepository.PanelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.PanelRepository.PanelForeColor = System.Drawing.Color.Empty
        Me.PanelRepository.PanelText = ""
        Me.PanelRepository.Size = New System.Drawing.Size(219, 30)
        Me.PanelRepository.SuperGradientColors = Nothing
        Me.PanelRepository.TabIndex = 8
        Me.PanelRepository.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.PanelRepository.Visible = False
        '
        'LabelNewABCAnalysis
        '
        Me.LabelNewABCAnalysis.AutoSize = True
        Me.LabelNewABCAnalysis.BackColor = System.Drawing.Color.Transparent
        Me.LabelNewABCAnalysis.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelNewABCAnalysis.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelNewABCAnalysis.ForeColor = System.Drawing.Color.Black
        Me.LabelNewABCAnalysis.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelNewABCAnalysis.Location = New System.Drawing.Point(8, 8)
        Me.LabelNewABCAnalysis.Name = "LabelNewABCAnalysis"
        Me.LabelNewABCAnalysis.Size = New System.Drawing.Size(110, 13)
        Me.LabelNewABCAnalysis.TabIndex = 2
        Me.LabelNewABCAnalysis.Text = "       New Analysis..."
        Me.LabelNewABCAnalysis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormAnalysisExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(219, 562)
        Me.Controls.Add(Me.TabMain)
        Me.Controls.Add(Me.ToolBandControl)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "FormAnalysisExplorer"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockLeft
        Me.TabText = "Business Analysis"
        Me.Text = "Business Analysis"
        Me.STPABC.ResumeLayout(False)
        Me.PanelRepository.ResumeLayout(False)
        Me.PanelRepository.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolBandControl As System.Windows.Forms.ToolStrip

    Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPABC As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents PanelRepository As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents LabelNewABCAnalysis As System.Windows.Forms.Label
    Friend WithEvents ABCAnalysisExplorer As GarroTix.CubePlayer.Viewer.ControlABCAnalysisExplorer
End Class
End Namespace
