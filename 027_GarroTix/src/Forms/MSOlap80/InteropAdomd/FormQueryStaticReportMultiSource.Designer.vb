Namespace Forms.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormQueryStaticReportMultiSource
    Inherits GarroTix.DockingManager.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception
            'suppress any errors - form is not loaded so can't display errors
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainPanelGroup = New GarroTix.Controls.SmartPanel.SmartPanelGrouper
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32KPI = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanelGroup
        '
        Me.MainPanelGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.MainPanelGroup.ControlBottomOffset = 0
        Me.MainPanelGroup.ControlLeftOffset = 0
        Me.MainPanelGroup.ControlRightOffset = 0
        Me.MainPanelGroup.ControlTopOffset = 0
        Me.MainPanelGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelGroup.DrawBorder = False
        Me.MainPanelGroup.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainPanelGroup.Name = "MainPanelGroup"
        Me.MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.LeftToRight
        Me.MainPanelGroup.Size = New System.Drawing.Size(384, 364)
        Me.MainPanelGroup.SplitterBackColor = System.Drawing.SystemColors.Highlight
        Me.MainPanelGroup.SplitterbarSize = 6
        Me.MainPanelGroup.TabIndex = 3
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
        'FormQueryStaticReportMultiSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 364)
        Me.Controls.Add(Me.MainPanelGroup)
        Me.Name = "FormQueryStaticReportMultiSource"
        Me.TabText = "CubePlayer"
        Me.Text = "CubePlayer"
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents MainPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16KPI As System.Windows.Forms.ImageList
    Public WithEvents ImageList32KPI As System.Windows.Forms.ImageList
End Class
End Namespace
