Option Strict Off
Option Explicit On

Namespace Forms.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormQueryResultsSource
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(components)
        Me.ImageList16KPI = New System.Windows.Forms.ImageList(components)
        Me.ImageList32KPI = New System.Windows.Forms.ImageList(components)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.HorizontalSplitter
        Me.MainPanelViewer.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanelViewer.ParamDisplayWidth = 300
        Me.MainPanelViewer.Parameters = Nothing
        Me.MainPanelViewer.Size = New System.Drawing.Size(292, 266)
        Me.MainPanelViewer.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanelViewer.SplitterbarSize = 6
        Me.MainPanelViewer.TabIndex = 19
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16KPI
        '
        Me.ImageList16KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16KPI.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16KPI.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList32KPI
        '
        Me.ImageList32KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32KPI.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32KPI.TransparentColor = System.Drawing.Color.Transparent
        '
        'FormQueryResultsSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.MainPanelViewer)
        Me.DockAreas = GarroTix.DockingManager.DockAreas.Float Or GarroTix.DockingManager.DockAreas.Document
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormQueryResultsSource"
        Me.TabText = "CubePlayer"
        Me.Text = "CubePlayer"
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents MainPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
	Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
	Public WithEvents ImageList16 As System.Windows.Forms.ImageList
	Public WithEvents ImageList16KPI As System.Windows.Forms.ImageList
	Public WithEvents ImageList32KPI As System.Windows.Forms.ImageList
#End Region
End Class
End Namespace
