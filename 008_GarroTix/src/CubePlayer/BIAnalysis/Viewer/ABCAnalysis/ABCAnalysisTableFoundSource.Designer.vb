' The table of FormABCAnalysisView (query results), as StaticABCAnalysisTableFoundSource.designer.vb is the table of
' StaticFormABCAnalysisView (static reports); it reads the query view's ABCAnalysisMeasure.
Imports GarroTix.Controls.ControlBase

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ABCAnalysisTableFoundSource
    Inherits SuperHeaderControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StaticABCAnalysisTableFoundSource)) ' same layout, same resources
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.Gold
        Me.SHTitle.BackColor2 = System.Drawing.Color.Goldenrod
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 259, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Diagonal
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.ShowBusy = False
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Windows_XP
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "ABC+ Found"
        Me.SHTitle.ToolTip = ""
        '
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowFiltering = True
        Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,100,Columns:"
        Me.GridQueryResults.Location = New System.Drawing.Point(14, 38)
        Me.GridQueryResults.Name = "GridQueryResults"
        Me.GridQueryResults.Rows.Count = 0
        Me.GridQueryResults.Rows.DefaultSize = 20
        Me.GridQueryResults.Rows.Fixed = 0
        Me.GridQueryResults.ShowSort = False
        Me.GridQueryResults.Size = New System.Drawing.Size(233, 212)
        Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
        Me.GridQueryResults.TabIndex = 18
        '
        'ABCAnalysisTableFoundSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridQueryResults)
        Me.Name = "ABCAnalysisTableFoundSource"
        Me.Size = New System.Drawing.Size(261, 268)
        Me.SuperHeaders.Add(Me.SHTitle)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid

End Class
End Namespace
