Namespace Controls.MSOlap80.AdomdControlBase
Partial Class QueryEditorSource
    Inherits BaseHeaderRichTextBox

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try
                If Not ImageList16 Is Nothing Then
                    If ImageList16.Images.Count > 0 Then ImageList16.Images.Clear()
                End If
                If Not ImageListHeader Is Nothing Then
                    If ImageListHeader.Images.Count > 0 Then ImageListHeader.Images.Clear()
                End If
            Catch ex As Exception
            End Try
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuspendLayout()
        '
        'MdxQueryEditor
        '
        Me.MdxQueryEditor.Location = New System.Drawing.Point(1, 22)
        Me.MdxQueryEditor.Size = New System.Drawing.Size(214, 209)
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
        Me.SHTitle.BackColor1 = System.Drawing.SystemColors.Control
        Me.SHTitle.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHTitle.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.All
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 214, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Popup
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "MDX"
        Me.SHTitle.ToolTip = ""
        '
        'QueryEditorSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "QueryEditorSource"
        Me.Size = New System.Drawing.Size(216, 232)
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
