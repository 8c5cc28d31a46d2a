<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ABCAnalysisGraph2DSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ABCAnalysisGraph2DSource))
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        Me.GraphControl = New C1.Win.C1Chart.C1Chart
        CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.Gold
        Me.SHTitle.BackColor2 = System.Drawing.Color.Goldenrod
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 219, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Graph"
        Me.SHTitle.ToolTip = ""
        '
        'GraphControl
        '
        Me.GraphControl.DataSource = Nothing
        Me.GraphControl.Location = New System.Drawing.Point(7, 30)
        Me.GraphControl.Name = "GraphControl"
        Me.GraphControl.PropBag = resources.GetString("GraphControl.PropBag")
        Me.GraphControl.Size = New System.Drawing.Size(200, 184)
        Me.GraphControl.TabIndex = 19
        '
        'ABCAnalysisGraph2DSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GraphControl)
        Me.Name = "ABCAnalysisGraph2DSource"
        Me.Size = New System.Drawing.Size(221, 221)
        Me.SuperHeaders.Add(Me.SHTitle)
        CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents GraphControl As C1.Win.C1Chart.C1Chart
End Class
