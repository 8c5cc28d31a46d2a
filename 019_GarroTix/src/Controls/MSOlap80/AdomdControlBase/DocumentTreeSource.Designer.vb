Imports GarroTix.Controls.ControlBase
Namespace Controls.MSOlap80.AdomdControlBase

    Partial Public Class DocumentTreeSource
        Inherits BaseHeaderTree

        Private components As System.ComponentModel.IContainer

#Region " Component Designer generated code "

        Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
        Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
        Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
            Me.SuspendLayout()
            '
            'TreeViewControl
            '
            Me.TreeViewControl.Location = New System.Drawing.Point(1, 22)
            Me.TreeViewControl.Name = "TreeViewControl"
            Me.TreeViewControl.Size = New System.Drawing.Size(214, 265)
            '
            'ImageListHeader
            '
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
            Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.ForwardDiagonal
            Me.SHTitle.Image = Nothing
            Me.SHTitle.ImageList = Nothing
            Me.SHTitle.ImagePositionLeft = True
            Me.SHTitle.Indent = 3
            Me.SHTitle.Tag = Nothing
            Me.SHTitle.Text = "Document Structure"
            '
            'DocumentTreeSource
            '
            Me.Name = "DocumentTreeSource"
            Me.SuperHeaders.Add(Me.SHTitle)
            Me.ResumeLayout(False)

        End Sub

#End Region

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class
End Namespace
