Namespace Controls.MSOlap80.AdomdControlBase

    Partial Class DataAreaSource

#Region "Form settings"

        Private components As System.ComponentModel.IContainer

#End Region

#Region " SuperHeaders "
        Protected Friend WithEvents DataHeader As System.Windows.Forms.ColumnHeader
        Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader

#End Region

#Region "Containers for component-specific icons and bitmaps"
        'Containers for icons and bitmaps
        Public WithEvents ImageList16 As System.Windows.Forms.ImageList
        Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList

#End Region

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
            Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
            Me.DataHeader = New System.Windows.Forms.ColumnHeader
            Me.SuspendLayout()
            '
            'ListViewControl
            '
            Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DataHeader})
            Me.ListViewControl.Location = New System.Drawing.Point(1, 22)
            Me.ListViewControl.Name = "ListViewControl"
            Me.ListViewControl.Size = New System.Drawing.Size(230, 193)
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
            'SHTitle
            '
            Me.SHTitle.BackColor1 = System.Drawing.SystemColors.Control
            Me.SHTitle.BackColor2 = System.Drawing.SystemColors.ControlDark
            Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 230, 21)
            Me.SHTitle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
            Me.SHTitle.Image = Nothing
            Me.SHTitle.ImageList = Nothing
            Me.SHTitle.ImagePositionLeft = True
            Me.SHTitle.Indent = 3
            Me.SHTitle.Tag = Nothing
            Me.SHTitle.Text = "Column Area"
            Me.SHTitle.ToolTip = ""
            '
            'DataAreaSource
            '
            Me.Name = "DataAreaSource"
            Me.SuperHeaders.Add(Me.SHTitle)
            Me.ResumeLayout(False)

        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                'Cleanup Icons
                Try
                    If Not SHTitle Is Nothing Then SHTitle.CleanupAll()
                Catch ex As Exception

                End Try


                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
