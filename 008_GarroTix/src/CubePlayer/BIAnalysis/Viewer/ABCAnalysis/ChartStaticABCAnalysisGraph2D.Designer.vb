Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class StaticABCAnalysisGraph2DSource
        Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StaticABCAnalysisGraph2DSource))
            Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
            Me.GraphControl = New C1.Win.C1Chart.C1Chart
            CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'SHTitle
            '
            Me.SHTitle.BackColor1 = System.Drawing.Color.SteelBlue
            Me.SHTitle.BackColor2 = System.Drawing.Color.SteelBlue
            Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 256, 21)
            Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
            Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
            Me.SHTitle.Image = Nothing
            Me.SHTitle.ImageList = Nothing
            Me.SHTitle.ImagePositionLeft = True
            Me.SHTitle.Indent = 3
            Me.SHTitle.ShowBusy = False
            Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Normal
            Me.SHTitle.Tag = Nothing
            Me.SHTitle.Text = "Graph"
            Me.SHTitle.ToolTip = ""
            '
            'GraphControl
            '
            Me.GraphControl.BackColor = System.Drawing.SystemColors.HighlightText
            Me.GraphControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
            Me.GraphControl.Location = New System.Drawing.Point(8, 35)
            Me.GraphControl.Name = "GraphControl"
            Me.GraphControl.PropBag = resources.GetString("GraphControl.PropBag")
            Me.GraphControl.Size = New System.Drawing.Size(233, 212)
            Me.GraphControl.TabIndex = 19
            '
            'ABCAnalysisGraph2DSource
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.GraphControl)
            Me.Name = "ABCAnalysisGraph2DSource"
            Me.Size = New System.Drawing.Size(258, 255)
            Me.SuperHeaders.Add(Me.SHTitle)
            CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
        Protected Friend WithEvents GraphControl As C1.Win.C1Chart.C1Chart

    End Class

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class StaticABCAnalysisGraph2DSourceSegments
        Inherits StaticABCAnalysisGraph2DSource

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            '
            'StaticABCAnalysisGraph2DSourceSegments
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        End Sub

    End Class

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class StaticABCAnalysisGraph2DSourceSegmentsExpected
        Inherits StaticABCAnalysisGraph2DSource

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            '
            'StaticABCAnalysisGraph2DSourceSegmentsExpected
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        End Sub

    End Class

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class StaticABCAnalysisGraph2DSourceSegmentsFound
        Inherits StaticABCAnalysisGraph2DSource

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            '
            'StaticABCAnalysisGraph2DSourceSegmentsFound
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        End Sub

    End Class

End Namespace
