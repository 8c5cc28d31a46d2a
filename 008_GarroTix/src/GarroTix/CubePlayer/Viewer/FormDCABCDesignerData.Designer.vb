Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDCABCDesignerData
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
        Me.MainPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPMember = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPMeasure = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPFilter = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPSettings = New GarroTix.Controls.SmartPanel.SmartPanel
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanelViewer.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanelViewer
        '
        Me.MainPanelViewer.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanelViewer.ControlBottomOffset = 0
        Me.MainPanelViewer.ControlLeftOffset = 0
        Me.MainPanelViewer.ControlRightOffset = 0
        Me.MainPanelViewer.ControlTopOffset = 0
        Me.MainPanelViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelViewer.DrawBorder = False
        Me.MainPanelViewer.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelViewer.Lag = 0
        Me.MainPanelViewer.Location = New System.Drawing.Point(0, 0)
        Me.MainPanelViewer.Name = "MainPanelViewer"
        Me.MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        Me.MainPanelViewer.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanelViewer.Size = New System.Drawing.Size(754, 187)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPMember)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPMeasure)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPFilter)
        Me.MainPanelViewer.SmartPanels.Add(Me.SPSettings)
        Me.MainPanelViewer.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanelViewer.SplitterbarSize = 4
        Me.MainPanelViewer.TabIndex = 20
        '
        'SPMember
        '
        Me.SPMember.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPMember.Lag = 0
        Me.SPMember.Location = New System.Drawing.Point(1, 1)
        Me.SPMember.Name = "SPMember"
        Me.SPMember.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SPMember.Size = New System.Drawing.Size(185, 185)
        Me.SPMember.SmartPanelViewer = Me.MainPanelViewer
        Me.SPMember.TabIndex = 0
        '
        'SPMeasure
        '
        Me.SPMeasure.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPMeasure.Lag = 0
        Me.SPMeasure.Location = New System.Drawing.Point(190, 1)
        Me.SPMeasure.Name = "SPMeasure"
        Me.SPMeasure.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SPMeasure.Size = New System.Drawing.Size(185, 185)
        Me.SPMeasure.SmartPanelViewer = Me.MainPanelViewer
        Me.SPMeasure.TabIndex = 2
        '
        'SPFilter
        '
        Me.SPFilter.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPFilter.Lag = 0
        Me.SPFilter.Location = New System.Drawing.Point(379, 1)
        Me.SPFilter.Name = "SPFilter"
        Me.SPFilter.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SPFilter.Size = New System.Drawing.Size(185, 185)
        Me.SPFilter.SmartPanelViewer = Me.MainPanelViewer
        Me.SPFilter.TabIndex = 4
        '
        'SPSettings
        '
        Me.SPSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPSettings.Lag = 0
        Me.SPSettings.Location = New System.Drawing.Point(568, 1)
        Me.SPSettings.Name = "SPSettings"
        Me.SPSettings.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SPSettings.Size = New System.Drawing.Size(185, 185)
        Me.SPSettings.SmartPanelViewer = Me.MainPanelViewer
        Me.SPSettings.TabIndex = 6
        '
        'FormDCABCDesignerData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 187)
        Me.Controls.Add(Me.MainPanelViewer)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "FormDCABCDesignerData"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Data"
        Me.Text = "Data"
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanelViewer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents MainPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPMember As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPMeasure As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPFilter As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPSettings As GarroTix.Controls.SmartPanel.SmartPanel
End Class
End Namespace
