Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CubePlayerStaticReportMultiDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTab

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not Me.QueryTableSource Is Nothing Then
                    Me.QueryTableSource.Dispose()
                    Me.QueryTableSource = Nothing
                End If

                If Not Me.QueryGraph2DSource Is Nothing Then
                    Me.QueryGraph2DSource.Dispose()
                    Me.QueryGraph2DSource = Nothing
                End If

                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception
            ' Do nothing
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
        Me.components = New System.ComponentModel.Container()
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader()
        Me.tpGrid = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.tpGraph2D = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'TabMainControl
        '
        Me.TabMainControl.DrawSeperator = False
        Me.TabMainControl.Location = New System.Drawing.Point(1, 22)
        Me.TabMainControl.SelectedPageIndex = 0
        Me.TabMainControl.SelectedTabPage = Me.tpGrid
        Me.TabMainControl.Size = New System.Drawing.Size(270, 241)
        Me.TabMainControl.SuperTabPages.Add(Me.tpGrid)
        Me.TabMainControl.SuperTabPages.Add(Me.tpGraph2D)
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.DarkSeaGreen
        Me.SHTitle.BackColor2 = System.Drawing.Color.Green
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 270, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Main
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "CubePlayer"
        Me.SHTitle.ToolTip = ""
        '
        'tpGrid
        '
        Me.tpGrid.BackColor = System.Drawing.SystemColors.Control
        Me.tpGrid.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGrid.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGrid.Control = Nothing
        Me.tpGrid.DrawBounds = New System.Drawing.Rectangle(3, 218, 28, 23)
        Me.tpGrid.Image = Nothing
        Me.tpGrid.ImageList = Nothing
        Me.tpGrid.Location = New System.Drawing.Point(0, 0)
        Me.tpGrid.Name = "tpGrid"
        Me.tpGrid.Selected = True
        Me.tpGrid.Size = New System.Drawing.Size(268, 216)
        Me.tpGrid.StartFocus = Nothing
        Me.tpGrid.TabIndex = 0
        Me.tpGrid.Title = "Grid"
        Me.tpGrid.ToolTip = ""
        '
        'tpGraph2D
        '
        Me.tpGraph2D.BackColor = System.Drawing.SystemColors.Control
        Me.tpGraph2D.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGraph2D.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGraph2D.Control = Nothing
        Me.tpGraph2D.DrawBounds = New System.Drawing.Rectangle(32, 218, 52, 23)
        Me.tpGraph2D.Image = Nothing
        Me.tpGraph2D.ImageList = Nothing
        Me.tpGraph2D.Location = New System.Drawing.Point(0, 0)
        Me.tpGraph2D.Name = "tpGraph2D"
        Me.tpGraph2D.Selected = False
        Me.tpGraph2D.Size = New System.Drawing.Size(268, 216)
        Me.tpGraph2D.StartFocus = Nothing
        Me.tpGraph2D.TabIndex = 1
        Me.tpGraph2D.Title = "Graph2D"
        Me.tpGraph2D.ToolTip = ""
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
        'CubePlayerStaticReportMultiDataSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "CubePlayerStaticReportMultiDataSource"
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Protected Friend WithEvents tpGrid As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents tpGraph2D As GarroTix.Controls.ControlBase.SuperTabPage
    Public WithEvents ImageList16KPI As System.Windows.Forms.ImageList
    Public WithEvents ImageList32KPI As System.Windows.Forms.ImageList

End Class
End Namespace
