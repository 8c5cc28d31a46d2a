Namespace Controls.MSOlap80.AdomdControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DimensionSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.SHServer = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SHDatabase = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SHCube = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.SuspendLayout()
        '
        'TreeViewControl
        '
        Me.TreeViewControl.Location = New System.Drawing.Point(1, 66)
        Me.TreeViewControl.Size = New System.Drawing.Size(198, 165)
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
        'SHServer
        '
        Me.SHServer.BackColor1 = System.Drawing.SystemColors.Control
        Me.SHServer.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHServer.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.NoCurve
        Me.SHServer.DrawBounds = New System.Drawing.Rectangle(1, 0, 198, 21)
        Me.SHServer.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHServer.Image = Nothing
        Me.SHServer.ImageList = Nothing
        Me.SHServer.ImagePositionLeft = True
        Me.SHServer.Indent = 3
        Me.SHServer.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Standard
        Me.SHServer.Tag = Nothing
        Me.SHServer.Text = "(not selected)"
        Me.SHServer.ToolTip = ""
        '
        'SHDatabase
        '
        Me.SHDatabase.BackColor1 = System.Drawing.SystemColors.Control
        Me.SHDatabase.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHDatabase.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.NoCurve
        Me.SHDatabase.DrawBounds = New System.Drawing.Rectangle(1, 22, 198, 21)
        Me.SHDatabase.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHDatabase.Image = Nothing
        Me.SHDatabase.ImageList = Nothing
        Me.SHDatabase.ImagePositionLeft = True
        Me.SHDatabase.Indent = 20
        Me.SHDatabase.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Standard
        Me.SHDatabase.Tag = Nothing
        Me.SHDatabase.Text = "(not selected) "
        Me.SHDatabase.ToolTip = ""
        '
        'SHCube
        '
        Me.SHCube.BackColor1 = System.Drawing.SystemColors.Control
        Me.SHCube.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHCube.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.NoCurve
        Me.SHCube.DrawBounds = New System.Drawing.Rectangle(1, 44, 198, 21)
        Me.SHCube.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHCube.Image = Nothing
        Me.SHCube.ImageList = Nothing
        Me.SHCube.ImagePositionLeft = True
        Me.SHCube.Indent = 40
        Me.SHCube.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Standard
        Me.SHCube.Tag = Nothing
        Me.SHCube.Text = "(not selected)"
        Me.SHCube.ToolTip = ""
        '
        'DimensionSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "DimensionSource"
        Me.SuperHeaders.Add(Me.SHServer)
        Me.SuperHeaders.Add(Me.SHDatabase)
        Me.SuperHeaders.Add(Me.SHCube)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Protected Friend WithEvents SHServer As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents SHDatabase As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents SHCube As GarroTix.Controls.ControlBase.SuperHeader

End Class
End Namespace
