Namespace Controls.MSOlap80.AdomdControlBase

    Partial Public Class QueryContextSource
        Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

#Region " Windows Form Designer generated code "

        Protected Friend WithEvents ImageListTreeView As ImageList
        Protected Friend WithEvents ImageListHeader As ImageList
        Protected Friend WithEvents ImageList16 As ImageList
        Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
        Protected Friend WithEvents ImageListGraph As ImageList
        Private components As System.ComponentModel.IContainer

        ''' <summary>Overrides dispose so that you can clean up the component list.</summary>
        Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                Try
                    If ImageList16 IsNot Nothing Then
                        If ImageList16.Images.Count > 0 Then ImageList16.Images.Clear()
                    End If
                    '
                    If ImageListTreeView IsNot Nothing Then
                        If ImageListTreeView.Images.Count > 0 Then ImageListTreeView.Images.Clear()
                    End If
                    '
                    If SHTitle IsNot Nothing Then
                        If SHTitle.PopupMenu IsNot Nothing Then
                            If SHTitle.PopupMenu.Items.Count > 0 Then SHTitle.PopupMenu.Items.Clear()
                        End If
                    End If
                Catch ex As Exception
                End Try

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.ImageListTreeView = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader()
            Me.ImageListGraph = New System.Windows.Forms.ImageList(Me.components)
            '
            'ImageListTreeView
            '
            Me.ImageListTreeView.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageListTreeView.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageListTreeView.TransparentColor = System.Drawing.Color.Transparent
            '
            'ImageListHeader
            '
            Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageListHeader.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
            '
            'ImageList16
            '
            Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
            '
            'SHTitle
            '
            Me.SHTitle.BackColor1 = System.Drawing.SystemColors.ControlDark
            Me.SHTitle.BackColor2 = System.Drawing.SystemColors.Control
            Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 214, 21)
            Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
            Me.SHTitle.Image = Nothing
            Me.SHTitle.ImageList = Nothing
            Me.SHTitle.ImagePositionLeft = True
            Me.SHTitle.Indent = 3
            Me.SHTitle.Tag = Nothing
            Me.SHTitle.Text = "Query Results"
            Me.SHTitle.ToolTip = ""
            '
            'ImageListGraph
            '
            Me.ImageListGraph.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageListGraph.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageListGraph.TransparentColor = System.Drawing.Color.Transparent
            '
            'QueryContextSource
            '
            Me.Name = "QueryContextSource"
            Me.Size = New System.Drawing.Size(216, 232)
            Me.SuperHeaders.Add(Me.SHTitle)

        End Sub

#End Region

    End Class

End Namespace
