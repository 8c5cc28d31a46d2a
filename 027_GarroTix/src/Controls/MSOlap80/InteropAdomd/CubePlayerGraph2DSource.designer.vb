Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CubePlayerGraph2DSource
    Inherits CubePlayerBaseSource

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not (Me.GraphControl) Is Nothing) Then
                    ClearGraph()
                End If
                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CubePlayerGraph2DSource))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GraphControl = New C1.Win.C1Chart.C1Chart()
        Me.GraphControl3D = New C1.Win.C1Chart3D.C1Chart3D()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel1.SuspendLayout()
        CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GraphControl3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 292, 21)
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel1.Controls.Add(Me.GraphControl)
        Me.Panel1.Location = New System.Drawing.Point(70, 55)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(148, 157)
        Me.Panel1.TabIndex = 20
        '
        'GraphControl
        '
        Me.GraphControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GraphControl.Dock = System.Windows.Forms.DockStyle.Left
        Me.GraphControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.GraphControl.Location = New System.Drawing.Point(0, 0)
        Me.GraphControl.Name = "GraphControl"
        Me.GraphControl.PropBag = resources.GetString("GraphControl.PropBag")
        Me.GraphControl.Size = New System.Drawing.Size(72, 157)
        Me.GraphControl.TabIndex = 20
        '
        'GraphControl3D
        '
        Me.GraphControl3D.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GraphControl3D.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.GraphControl3D.Location = New System.Drawing.Point(123, 38)
        Me.GraphControl3D.Name = "GraphControl3D"
        Me.GraphControl3D.PropBag = resources.GetString("GraphControl3D.PropBag")
        Me.GraphControl3D.Size = New System.Drawing.Size(0, 0)
        Me.GraphControl3D.TabIndex = 26
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.Color.SteelBlue
        Me.Splitter1.Location = New System.Drawing.Point(97, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 194)
        Me.Splitter1.TabIndex = 29
        Me.Splitter1.TabStop = False
        '
        'CubePlayerGraph2DSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CubePlayerGraph2DSource"
        Me.Size = New System.Drawing.Size(294, 289)
        Me.Panel1.ResumeLayout(False)
        CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GraphControl3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Protected Friend WithEvents GraphControl As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents GraphControl3D As C1.Win.C1Chart3D.C1Chart3D
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter

End Class
End Namespace
