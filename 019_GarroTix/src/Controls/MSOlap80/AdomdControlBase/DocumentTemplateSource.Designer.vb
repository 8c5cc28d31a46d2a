Namespace Controls.MSOlap80.AdomdControlBase
Partial Class DocumentTemplateSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader()
        Me.SuspendLayout()
        '
        'ListViewControl
        '
        Me.ListViewControl.Location = New System.Drawing.Point(1, 22)
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(230, 193)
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
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 230, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Available Templates"
        '
        'DocumentTemplateSource
        '
        Me.Name = "DocumentTemplateSource"
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
    Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader

End Class
End Namespace
