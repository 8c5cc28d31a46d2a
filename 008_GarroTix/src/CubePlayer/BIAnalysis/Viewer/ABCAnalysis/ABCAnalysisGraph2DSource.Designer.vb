Imports GarroTix.Controls.ControlBase

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ABCAnalysisGraph2DSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    'UserControl 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ABCAnalysisGraph2DSource))
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.GraphControl = New C1.Win.C1Chart.C1Chart()
        CType(Me.GraphControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.SteelBlue
        Me.SHTitle.BackColor2 = System.Drawing.Color.SteelBlue
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 256, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.ShowBusy = False
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Header2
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

End Namespace
