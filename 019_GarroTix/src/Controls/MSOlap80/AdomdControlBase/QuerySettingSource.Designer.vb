Namespace Controls.MSOlap80.AdomdControlBase
Partial Class QuerySettingSource
    Inherits BaseHeaderPanel

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        '
        'PanelControl
        '
        Me.PanelControl.Location = New System.Drawing.Point(1, 22)
        Me.PanelControl.Name = "PanelControl"
        Me.PanelControl.Size = New System.Drawing.Size(286, 273)
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.SystemColors.ControlDark
        Me.SHTitle.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 286, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Query Settings"
        '
        'QuerySettingSource
        '
        Me.Name = "QuerySettingSource"
        Me.SuperHeaders.Add(Me.SHTitle)

    End Sub

End Class
End Namespace
