Namespace GarroTix.CubePlayer.Viewer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockContentDesignerData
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainPanel = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SMRowArea = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SMColumnArea = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SMFilter = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SMMeasureArea = New GarroTix.Controls.SmartPanel.SmartPanel
        CType(Me.MainPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanel.ControlBottomOffset = 0
        Me.MainPanel.ControlLeftOffset = 0
        Me.MainPanel.ControlRightOffset = 0
        Me.MainPanel.ControlTopOffset = 0
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.DrawBorder = False
        Me.MainPanel.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanel.Lag = 0
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        Me.MainPanel.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanel.ParamDisplayWidth = 599
        Me.MainPanel.Parameters = Nothing
        Me.MainPanel.Size = New System.Drawing.Size(591, 216)
        Me.MainPanel.SmartPanels.Add(Me.SMRowArea)
        Me.MainPanel.SmartPanels.Add(Me.SMColumnArea)
        Me.MainPanel.SmartPanels.Add(Me.SMFilter)
        Me.MainPanel.SmartPanels.Add(Me.SMMeasureArea)
        Me.MainPanel.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanel.SplitterbarSize = 3
        Me.MainPanel.TabIndex = 0
        '
        'SMRowArea
        '
        Me.SMRowArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SMRowArea.Lag = 0
        Me.SMRowArea.Location = New System.Drawing.Point(1, 1)
        Me.SMRowArea.Name = "SMRowArea"
        Me.SMRowArea.PanelPercent = New Decimal(New Integer() {2496, 0, 0, 131072})
        Me.SMRowArea.Size = New System.Drawing.Size(144, 214)
        Me.SMRowArea.SmartPanelViewer = Me.MainPanel
        Me.SMRowArea.TabIndex = 0
        '
        'SMColumnArea
        '
        Me.SMColumnArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SMColumnArea.Lag = 0
        Me.SMColumnArea.Location = New System.Drawing.Point(149, 1)
        Me.SMColumnArea.Name = "SMColumnArea"
        Me.SMColumnArea.PanelPercent = New Decimal(New Integer() {2496, 0, 0, 131072})
        Me.SMColumnArea.Size = New System.Drawing.Size(144, 214)
        Me.SMColumnArea.SmartPanelViewer = Me.MainPanel
        Me.SMColumnArea.TabIndex = 2
        '
        'SMFilter
        '
        Me.SMFilter.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SMFilter.Lag = 0
        Me.SMFilter.Location = New System.Drawing.Point(297, 1)
        Me.SMFilter.Name = "SMFilter"
        Me.SMFilter.PanelPercent = New Decimal(New Integer() {2496, 0, 0, 131072})
        Me.SMFilter.Size = New System.Drawing.Size(144, 214)
        Me.SMFilter.SmartPanelViewer = Me.MainPanel
        Me.SMFilter.TabIndex = 4
        '
        'SMMeasureArea
        '
        Me.SMMeasureArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SMMeasureArea.Lag = 0
        Me.SMMeasureArea.Location = New System.Drawing.Point(445, 1)
        Me.SMMeasureArea.Name = "SMMeasureArea"
        Me.SMMeasureArea.PanelPercent = New Decimal(New Integer() {2496, 0, 0, 131072})
        Me.SMMeasureArea.Size = New System.Drawing.Size(144, 214)
        Me.SMMeasureArea.SmartPanelViewer = Me.MainPanel
        Me.SMMeasureArea.TabIndex = 6
        '
        'DockContentDesignerData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(591, 216)
        Me.Controls.Add(Me.MainPanel)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentDesignerData"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Member Data"
        Me.Text = "Member Data"
        CType(Me.MainPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainPanel As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SMRowArea As GarroTix.Controls.SmartPanel.SmartPanel

    Friend WithEvents SMColumnArea As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SMFilter As GarroTix.Controls.SmartPanel.SmartPanel

    Friend WithEvents SMMeasureArea As GarroTix.Controls.SmartPanel.SmartPanel

End Class

End Namespace
