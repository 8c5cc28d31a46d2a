Namespace Controls.MSOlap80.AdomdControlBase

    Partial Class CubeSource

#Region "Form settings"

        Private components As System.ComponentModel.IContainer

#End Region

#Region "SuperHeaders"

        Protected Friend WithEvents SHServer As GarroTix.Controls.ControlBase.SuperHeader
        Protected Friend WithEvents SHDatabase As GarroTix.Controls.ControlBase.SuperHeader
        Protected Friend WithEvents SHCube As GarroTix.Controls.ControlBase.SuperHeader

#End Region

#Region "Containers for component-specific icons and bitmaps"
        'Containers for icons and bitmaps
        Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
        Protected Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList

#End Region

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.SHServer = New GarroTix.Controls.ControlBase.SuperHeader()
            Me.SHDatabase = New GarroTix.Controls.ControlBase.SuperHeader()
            Me.SHCube = New GarroTix.Controls.ControlBase.SuperHeader()
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
            Me.SuspendLayout()
            '
            'TreeViewControl
            '
            Me.TreeViewControl.Location = New System.Drawing.Point(1, 66)
            Me.TreeViewControl.Name = "TreeViewControl"
            Me.TreeViewControl.Size = New System.Drawing.Size(214, 221)
            '
            'SHServer
            '
            Me.SHServer.BackColor1 = System.Drawing.SystemColors.ControlDark
            Me.SHServer.BackColor2 = System.Drawing.SystemColors.ControlLight
            Me.SHServer.DrawBounds = New System.Drawing.Rectangle(1, 0, 214, 21)
            Me.SHServer.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.SHServer.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
            Me.SHServer.Image = Nothing
            Me.SHServer.ImageList = Nothing
            Me.SHServer.ImagePositionLeft = True
            Me.SHServer.Indent = 0
            Me.SHServer.Tag = Nothing
            Me.SHServer.Text = "(not selected)"
            Me.SHServer.ToolTip = ""
            '
            'SHDatabase
            '
            Me.SHDatabase.BackColor1 = System.Drawing.SystemColors.ControlDark
            Me.SHDatabase.BackColor2 = System.Drawing.SystemColors.ControlLight
            Me.SHDatabase.DrawBounds = New System.Drawing.Rectangle(1, 22, 214, 21)
            Me.SHDatabase.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.SHDatabase.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
            Me.SHDatabase.Image = Nothing
            Me.SHDatabase.ImageList = Nothing
            Me.SHDatabase.ImagePositionLeft = True
            Me.SHDatabase.Indent = 20
            Me.SHDatabase.Tag = Nothing
            Me.SHDatabase.Text = "(not selected)"
            Me.SHDatabase.ToolTip = ""
            '
            'SHCube
            '
            Me.SHCube.BackColor1 = System.Drawing.SystemColors.ControlDark
            Me.SHCube.BackColor2 = System.Drawing.SystemColors.ControlLight
            Me.SHCube.DrawBounds = New System.Drawing.Rectangle(1, 44, 214, 21)
            Me.SHCube.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.SHCube.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
            Me.SHCube.Image = Nothing
            Me.SHCube.ImageList = Nothing
            Me.SHCube.ImagePositionLeft = True
            Me.SHCube.Indent = 40
            Me.SHCube.Tag = Nothing
            Me.SHCube.Text = "(not selected)"
            Me.SHCube.ToolTip = ""
            '
            'ImageList16
            '
            Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
            '
            'ImageListHeader
            '
            Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageListHeader.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
            '
            'CubeSource
            '
            Me.Name = "CubeSource"
            Me.SuperHeaders.Add(Me.SHServer)
            Me.SuperHeaders.Add(Me.SHDatabase)
            Me.SuperHeaders.Add(Me.SHCube)
            Me.ResumeLayout(False)

        End Sub

        'Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Try
                    ' Clean up icon and bitmap lists
                    If Not ImageList16 Is Nothing Then
                        If ImageList16.Images.Count > 0 Then
                            ImageList16.Images.Clear()
                        End If
                    End If
                    If Not ImageListHeader Is Nothing Then
                        If ImageListHeader.Images.Count > 0 Then
                            ImageListHeader.Images.Clear()
                        End If
                    End If
                Catch ex As System.Exception
                    ' Ignore any Exceptions.
                End Try

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
