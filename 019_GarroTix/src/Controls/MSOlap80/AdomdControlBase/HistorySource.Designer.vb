Imports GarroTix.Controls.ControlBase
Namespace Controls.MSOlap80.AdomdControlBase

    Partial Public Class HistorySource
        Inherits BaseHeaderListView

        Private components As System.ComponentModel.IContainer

#Region " Component Designer generated code "

        Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
        Friend WithEvents ImageListTreeView As System.Windows.Forms.ImageList
        Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
        Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
            Me.ImageListTreeView = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
            Me.SuspendLayout()
            '
            'ListViewControl
            '
            Me.ListViewControl.Location = New System.Drawing.Point(1, 22)
            Me.ListViewControl.Name = "ListViewControl"
            Me.ListViewControl.Size = New System.Drawing.Size(230, 193)
            '
            'SHTitle
            '
            Me.SHTitle.BackColor1 = System.Drawing.SystemColors.ControlDark
            Me.SHTitle.BackColor2 = System.Drawing.SystemColors.Control
            Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 230, 21)
            Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.ForwardDiagonal
            Me.SHTitle.Image = Nothing
            Me.SHTitle.ImageList = Nothing
            Me.SHTitle.ImagePositionLeft = True
            Me.SHTitle.Indent = 3
            Me.SHTitle.Tag = Nothing
            Me.SHTitle.Text = "History"
            Me.SHTitle.ToolTip = ""
            '
            'ImageListTreeView
            '
            Me.ImageListTreeView.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageListTreeView.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageListTreeView.TransparentColor = System.Drawing.Color.Transparent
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
            'HistorySource
            '
            Me.Name = "HistorySource"
            Me.SuperHeaders.Add(Me.SHTitle)
            Me.ResumeLayout(False)

        End Sub

#End Region

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Try
                    If Not (Me.ImageList16 Is Nothing) Then
                        If Me.ImageList16.Images.Count > 0 Then
                            Me.ImageList16.Images.Clear()
                        End If
                    End If

                    If Not (Me.ImageListTreeView Is Nothing) Then
                        If Me.ImageListTreeView.Images.Count > 0 Then
                            Me.ImageListTreeView.Images.Clear()
                        End If
                    End If

                    If Not (Me.ImageListHeader Is Nothing) Then
                        If Me.ImageListHeader.Images.Count > 0 Then
                            Me.ImageListHeader.Images.Clear()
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

    End Class
End Namespace
