Imports GarroTix.Controls.ControlBase
Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CubePlayerGraph3DSource
    Inherits SuperHeaderControl

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CubePlayerGraph3DSource))
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.ChartControl3D = New C1.Win.C1Chart3D.C1Chart3D
        CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.SteelBlue
        Me.SHTitle.BackColor2 = System.Drawing.Color.SteelBlue
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 253, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.ShowBusy = False
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.BandText
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Graph 3D"
        Me.SHTitle.ToolTip = ""
        '
        'ChartControl3D
        '
        Me.ChartControl3D.BackColor = System.Drawing.Color.White
        Me.ChartControl3D.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ChartControl3D.ForeColor = System.Drawing.Color.Black
        Me.ChartControl3D.Location = New System.Drawing.Point(43, 34)
        Me.ChartControl3D.Name = "ChartControl3D"
        Me.ChartControl3D.PropBag = resources.GetString("ChartControl3D.PropBag")
        Me.ChartControl3D.Size = New System.Drawing.Size(162, 204)
        Me.ChartControl3D.TabIndex = 5
        '
        'CubePlayerGraph3DSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ChartControl3D)
        Me.Name = "CubePlayerGraph3DSource"
        Me.Size = New System.Drawing.Size(255, 256)
        Me.SuperHeaders.Add(Me.SHTitle)
        CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents ChartControl3D As C1.Win.C1Chart3D.C1Chart3D
End Class
End Namespace
