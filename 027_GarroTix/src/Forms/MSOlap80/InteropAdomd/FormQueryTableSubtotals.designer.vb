Option Strict Off
Option Explicit On

Namespace Forms.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormQueryTableSubtotals
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
        mvarSelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.English
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainPanelViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanelViewer
        '
        Me.MainPanelViewer.ControlBottomOffset = 0
        Me.MainPanelViewer.ControlLeftOffset = 0
        Me.MainPanelViewer.ControlRightOffset = 0
        Me.MainPanelViewer.ControlTopOffset = 0
        Me.MainPanelViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelViewer.DrawBorder = False
        Me.MainPanelViewer.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelViewer.Location = New System.Drawing.Point(0, 0)
        Me.MainPanelViewer.Name = "MainPanelViewer"
        Me.MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.None
        Me.MainPanelViewer.PanelPercent = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MainPanelViewer.Size = New System.Drawing.Size(644, 536)
        Me.MainPanelViewer.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanelViewer.SplitterbarSize = 4
        Me.MainPanelViewer.TabIndex = 19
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
        'FormQueryTableSubtotals
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(644, 536)
        Me.Controls.Add(Me.MainPanelViewer)
        Me.DockAreas = CType((GarroTix.DockingManager.DockAreas.Float Or GarroTix.DockingManager.DockAreas.Document), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormQueryTableSubtotals"
        Me.Text = "CubePlayer"
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
    Protected Friend WithEvents MainPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList

    Protected WithEvents QueryTableSource As Controls.MSOlap80.InteropAdomd.CubePlayerSubTotalSource
    Protected TablePanel As GarroTix.Controls.SmartPanel.SmartPanel

End Class
End Namespace
