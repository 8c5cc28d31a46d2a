Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    Public WithEvents GridQueryResults_MULTI As GarroTix.WinForms.MultiSelectFlexGrid
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try
                If Not mvarTooltip Is Nothing Then
                    mvarTooltip = Nothing
                End If

                If Not mvarQueryTableResult Is Nothing Then
                    mvarQueryTableResult.Dispose()
                    mvarQueryTableResult = Nothing
                End If

                If Not mvarCPAsynQuery Is Nothing Then
                    Try
                        mvarCPAsynQuery.Dispose()
                        mvarCPAsynQuery = Nothing
                    Catch ex As Exception
                    End Try
                End If

                If Not Me.GridQueryResults Is Nothing Then
                    Try
                        GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(Me.GridQueryResults)
                        GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGridStyles(Me.GridQueryResults)
                        Me.GridQueryResults_MULTI.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
                        Me.GridQueryResults_MULTI.Styles.EmptyArea.BackColor = System.Drawing.SystemColors.ControlLight
                        Me.GridQueryResults_MULTI.Dispose()
                        Me.GridQueryResults_MULTI = Nothing
                    Catch ex As Exception
                    End Try
                End If
                ClearTableStyles()
            Catch ex As Exception
            End Try
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CubePlayerTableSource))
        Me.GridQueryResults_MULTI = New GarroTix.WinForms.MultiSelectFlexGrid
        Me.lblInfo = New System.Windows.Forms.Label
        Me.pnlInfo = New System.Windows.Forms.Panel
        Me.DropZone1 = New GarroTix.WinForms.DropZone
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 227, 21)
        '
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowFiltering = True
        Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridQueryResults.Location = New System.Drawing.Point(13, 35)
        Me.GridQueryResults.Name = "GridQueryResults"
        Me.GridQueryResults.Rows.Count = 0
        Me.GridQueryResults.Rows.DefaultSize = 18
        Me.GridQueryResults.Rows.Fixed = 0
        Me.GridQueryResults.ShowSort = False
        Me.GridQueryResults.Size = New System.Drawing.Size(200, 184)
        Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
        Me.GridQueryResults.TabIndex = 16
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(14, 70)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(200, 73)
        Me.lblInfo.TabIndex = 17
        Me.lblInfo.Text = "Please wait..."
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlInfo
        '
        Me.pnlInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlInfo.BackColor = System.Drawing.Color.White
        Me.pnlInfo.Controls.Add(Me.lblInfo)
        Me.pnlInfo.Location = New System.Drawing.Point(0, 21)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(229, 213)
        Me.pnlInfo.TabIndex = 18
        Me.pnlInfo.Visible = False
        '
        'DropZone1
        '
        Me.DropZone1.C1FlexGrid = Me.GridQueryResults
        '
        'CubePlayerTableSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlInfo)
        Me.Controls.Add(Me.GridQueryResults)
        Me.Name = "CubePlayerTableSource"
        Me.Size = New System.Drawing.Size(229, 234)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

#Region " Variables - Enumerators - Form Controls "

    Friend WithEvents DropZone1 As GarroTix.WinForms.DropZone

    ' local variable(s) to hold property value(s)

    ' result set as separate tables - for Table and PivotTable
    Protected mvarResultsMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum 'shema prikaza rezultata
    Protected mvarIQueryTableStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle   ' local instance of IQueryStyle interface
    Protected mvarIsDesignerQuery As Boolean
    Protected mvarIsNewWindow As Boolean

    Public CPUseNonFormatedValues1 As Boolean
    Public varMiniGraph As GarroTix.MiniGraph.MiniGraphEngine

    Protected mvarQueryTableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableExtraRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableExtraColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableDataStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableEmptyAreaStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySumsRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySumsBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySumsRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSetRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSetBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSetRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSeriesRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSeriesBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryPercentInSeriesRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryMaxStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryMinStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryAverageRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryAverageBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryAverageRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryRankRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryRankBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryRankRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryDifferenceRightStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryDifferenceBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryDifferenceRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQuerySubTotalStyle As C1.Win.C1FlexGrid.CellStyle
    Protected mvarQueryTableRowHeaderLength As Integer
    Protected mvarQueryTableColumnHeaderLength As Integer
    Protected mvarmvarMouseRow As Integer
    Protected mvarmvarMouseCol As Integer

    ' Holds additional configs for current query

#End Region

#Region " hidden Events and Controllers "

    Private mvarExceptionMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

    '******************************************************************************

    Private SenderAddFilter As Object

    Private MGd As MGDefinition
    Private MGPredefined As GarroTix.Strings.CPStrings

    Private ToolTipHierarchies() As String
    Private MPselected() As String
    Private MPselectedString As String


#Region " Non public Variables "

    Private PasteExternalHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

    Private menuHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
    Private menuFastMember As Microsoft.AnalysisServices.AdomdClient.Member
    Private menuFullMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember

    Private WithEvents mvarCPAsynQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery
    Private mvarIntenalQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
    Private mvarIntenalQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
    Private mvarIsDisplayAvailable As Boolean
    Public Event OnTableDrop As GarroTix.WinForms.DropZoneDrop
    Private mDel As GarroTix.WinForms.DropZoneDrop
    Private _tip As ToolTip

#End Region


#Region " Private ( hidden ) controls "

#End Region

#End Region
End Class
End Namespace
