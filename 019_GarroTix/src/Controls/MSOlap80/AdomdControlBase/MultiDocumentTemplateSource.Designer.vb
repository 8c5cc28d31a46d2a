Namespace Controls.MSOlap80.AdomdControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiDocumentTemplateSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderPanel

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

    Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        Me.SuspendLayout()
        '
        'PanelControl
        '
        Me.PanelControl.Location = New System.Drawing.Point(1, 22)
        Me.PanelControl.Name = "PanelControl"
        Me.PanelControl.Size = New System.Drawing.Size(286, 273)
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.SystemColors.ControlDarkDark
        Me.SHTitle.BackColor2 = System.Drawing.SystemColors.ControlDark
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 286, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SHTitle.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Templates"
        '
        'MultiDocumentTemplateSource
        '
        Me.Name = "MultiDocumentTemplateSource"
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
