Namespace Controls.MSOlap80.AdomdControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParameterSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents ImageListTreeView As System.Windows.Forms.ImageList
    Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Protected Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
    Protected Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Protected Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Protected Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Protected Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Protected Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        Me.ImageListTreeView = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'ListViewControl
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewControl.Location = New System.Drawing.Point(1, 22)
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(566, 193)
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.SystemColors.ControlDark
        Me.SHTitle.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 566, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Parameters"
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
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 120
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Default Value"
        Me.ColumnHeader2.Width = 100
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Substitution Mode"
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Data Type"
        Me.ColumnHeader4.Width = 100
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Item Type"
        Me.ColumnHeader5.Width = 100
        '
        'ParameterSource
        '
        Me.Name = "ParameterSource"
        Me.Size = New System.Drawing.Size(568, 216)
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
