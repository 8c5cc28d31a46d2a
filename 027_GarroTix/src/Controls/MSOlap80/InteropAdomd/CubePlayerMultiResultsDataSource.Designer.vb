Namespace Controls.MSOlap80.InteropAdomd
    Partial Class CubePlayerMultiResultsDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTab

        'Overrides
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not (QueryTableSource Is Nothing) Then
                        QueryTableSource.Dispose()
                        QueryTableSource = Nothing
                    End If
                    If Not (QueryGraph2DSource Is Nothing) Then
                        QueryGraph2DSource.Dispose()
                        QueryGraph2DSource = Nothing
                    End If
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Catch ex As Exception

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
            Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
            Me.tpGrid = New GarroTix.Controls.ControlBase.SuperTabPage
            Me.tpGraph2D = New GarroTix.Controls.ControlBase.SuperTabPage
            Me.ImageList16KPI = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList32KPI = New System.Windows.Forms.ImageList(Me.components)
            Me.SuspendLayout()
            '
            'TabMainControl
            '
            Me.TabMainControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.TabMainControl.DrawSeperator = False
            Me.TabMainControl.Location = New System.Drawing.Point(1, 25)
            Me.TabMainControl.SelectedPageIndex = 1
            Me.TabMainControl.SelectedTabPage = Me.tpGraph2D
            Me.TabMainControl.Size = New System.Drawing.Size(367, 325)
            Me.TabMainControl.SuperTabPages.Add(Me.tpGrid)
            Me.TabMainControl.SuperTabPages.Add(Me.tpGraph2D)
            Me.TabMainControl.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(255, Byte), Integer))
            '
            'SHTitle
            '
            Me.SHTitle.BackColor1 = System.Drawing.Color.LightSteelBlue
            Me.SHTitle.BackColor2 = System.Drawing.Color.AliceBlue
            Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 315, 21)
            Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
            Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
            Me.SHTitle.Image = Nothing
            Me.SHTitle.ImageList = Nothing
            Me.SHTitle.ImagePositionLeft = True
            Me.SHTitle.Indent = 3
            Me.SHTitle.ShowBusy = False
            Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.none
            Me.SHTitle.Tag = Nothing
            Me.SHTitle.Text = "CubePlayer"
            Me.SHTitle.ToolTip = ""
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
            'tpGrid
            '
            Me.tpGrid.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.tpGrid.BackColor1 = System.Drawing.SystemColors.Control
            Me.tpGrid.BackColor2 = System.Drawing.SystemColors.Control
            Me.tpGrid.Control = Nothing
            Me.tpGrid.DrawBounds = New System.Drawing.Rectangle(3, 302, 28, 23)
            Me.tpGrid.Image = Nothing
            Me.tpGrid.ImageList = Nothing
            Me.tpGrid.Location = New System.Drawing.Point(0, 0)
            Me.tpGrid.Name = "tpGrid"
            Me.tpGrid.Selected = False
            Me.tpGrid.Size = New System.Drawing.Size(365, 300)
            Me.tpGrid.StartFocus = Nothing
            Me.tpGrid.TabIndex = 0
            Me.tpGrid.Title = "Grid"
            Me.tpGrid.ToolTip = ""
            '
            'tpGraph2D
            '
            Me.tpGraph2D.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.tpGraph2D.BackColor1 = System.Drawing.SystemColors.Control
            Me.tpGraph2D.BackColor2 = System.Drawing.SystemColors.Control
            Me.tpGraph2D.Control = Nothing
            Me.tpGraph2D.DrawBounds = New System.Drawing.Rectangle(32, 302, 38, 23)
            Me.tpGraph2D.Image = Nothing
            Me.tpGraph2D.ImageList = Nothing
            Me.tpGraph2D.Location = New System.Drawing.Point(0, 0)
            Me.tpGraph2D.Name = "tpGraph2D"
            Me.tpGraph2D.Selected = True
            Me.tpGraph2D.Size = New System.Drawing.Size(365, 300)
            Me.tpGraph2D.StartFocus = Nothing
            Me.tpGraph2D.TabIndex = 1
            Me.tpGraph2D.Title = "Graph"
            Me.tpGraph2D.ToolTip = ""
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
            'CubePlayerMultiResultsDataSource
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Name = "CubePlayerMultiResultsDataSource"
            Me.Size = New System.Drawing.Size(317, 305)
            Me.SuperHeaders.Add(Me.SHTitle)
            Me.ResumeLayout(False)

        End Sub

        'Components
        Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader

        'OrionImageLists
        Public WithEvents ImageList16 As System.Windows.Forms.ImageList
        Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList

        'TabPages
        Protected Friend WithEvents tpGrid As GarroTix.Controls.ControlBase.SuperTabPage
        Protected Friend WithEvents tpGraph2D As GarroTix.Controls.ControlBase.SuperTabPage
        Public WithEvents ImageList16KPI As System.Windows.Forms.ImageList
        Public WithEvents ImageList32KPI As System.Windows.Forms.ImageList
    End Class
End Namespace
