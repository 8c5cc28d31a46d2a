' Runs the static distribution analysis on a form that already holds query results, and supports
' the related range selection, 3D chart, tooltip, chart-type and Excel export actions. A run
' rebuilds one grid style per range of StaticDistributionMeasure, restyles each data cell of
' GridQueryResults through the measure, writes per-range cell counts into GridRange and passes
' every 3D chart value to the measure. It then rebuilds the range graph, analysis grid and
' analysis graph. The run reads whatever grid data the 3D chart already holds, and PrepareGraph3D
' is the code here that fills that data from the measure's Array. Range selection lives in column
' 2 of GridRange and is copied into each range's IsSelected by CheckValues.
Imports CubePlayer.BIAnalysis.Viewer.DistributionAnalysis

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "#Task Handling"


#End Region

    ''' <summary>
    ''' The run has four stages, each in its own Try, so a failure in one still lets the later ones
    ''' run. The grid and chart catches only end the pending BeginUpdate or restore Repaint, so the
    ''' control is not left frozen. The cursor and status panel are reset at the end whatever
    ''' happened.
    ''' </summary>
    Private Sub OnRBRun(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBRun.Click

        Me.Cursor = Cursors.WaitCursor

        SetPanelStatus(My.Resources.CubePlayerLocalization.Z00102_RA_VIEW & " ...")

        Dim myStyleDataStyle As C1.Win.C1FlexGrid.CellStyle

        Try

            ' Holds the grid's "DataStyle" when one is defined. If it stays Nothing, the range
            ' styles keep the regular font and right alignment set below, and data cells keep
            ' their current style.
            myStyleDataStyle = Nothing
            With Me.GridQueryResults
                If Not .Styles("DataStyle") Is Nothing Then
                    myStyleDataStyle = .Styles("DataStyle")
                End If
                .BeginUpdate()
                If Not Me.StaticDistributionMeasure Is Nothing Then
                    ' The first loop removes every old range style and resets IsFound and
                    ' StaticCells for all ranges before any style is re-added. The GridRange
                    ' counts written later therefore reflect only what the lists hold after this
                    ' run's styling.
                    If Not Me.StaticDistributionMeasure.RangeData Is Nothing AndAlso Me.StaticDistributionMeasure.StaticRanges.Count > 0 Then
                        For Each RangeItem As StaticDistributionRange In Me.StaticDistributionMeasure.StaticRanges
                            If Not .Styles(RangeItem.Style.Name) Is Nothing Then
                                .Styles.Remove(RangeItem.Style.Name)
                            End If
                            RangeItem.IsFound = False
                            RangeItem.StaticCells.Clear()
                        Next
                        For Each RangeItem As StaticDistributionRange In Me.StaticDistributionMeasure.StaticRanges
                            ' Each range gets a fresh style under its own style name. Back and
                            ' fore colours always come from the range. Font and alignment default
                            ' to regular and right-centred, but are replaced by DataStyle's when
                            ' that style exists.
                            Dim NewStyle As C1.Win.C1FlexGrid.CellStyle = .Styles.Add(RangeItem.Style.Name)

                            NewStyle.Font = New System.Drawing.Font(.Font, FontStyle.Regular)

                            NewStyle.BackColor = RangeItem.Style.BackColor
                            NewStyle.ForeColor = RangeItem.Style.ForeColor

                            NewStyle.TextAlign = Global.C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

                            NewStyle.Format = Me.StaticDistributionMeasure.QueryMeasure.FormatString

                            If Not myStyleDataStyle Is Nothing Then
                                NewStyle.TextAlign = myStyleDataStyle.TextAlign
                                NewStyle.Font = myStyleDataStyle.Font
                                ' DataStyle also takes the measure's FormatString, so plain data
                                ' cells and range-coloured cells show numbers the same way.
                                myStyleDataStyle.Format = Me.StaticDistributionMeasure.QueryMeasure.FormatString
                            End If

                        Next
                    End If
                End If

                Dim Row As Integer
                Dim Col As Integer
                ' Every cell is visited, fixed rows and columns included. Only cells whose
                ' UserData is exactly one of the three tested types are touched: they first get
                ' DataStyle and then the measure's SetStyle. Because GetType Is is an exact match,
                ' subclasses and cells with no UserData are left alone.
                For Row = 0 To .Rows.Count - 1
                    For Col = 0 To .Cols.Count - 1
                        If Not .GetUserData(Row, Col) Is Nothing Then
                            If .GetUserData(Row, Col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                                If Not myStyleDataStyle Is Nothing Then
                                    .SetCellStyle(Row, Col, myStyleDataStyle)
                                End If

                                Me.StaticDistributionMeasure.SetStyle(Me.GridQueryResults, Row, Col, .GetUserData(Row, Col))
                            ElseIf .GetUserData(Row, Col).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                If Not myStyleDataStyle Is Nothing Then
                                    .SetCellStyle(Row, Col, myStyleDataStyle)
                                End If

                                Me.StaticDistributionMeasure.SetStyle(Me.GridQueryResults, Row, Col, .GetUserData(Row, Col))
                            ElseIf .GetUserData(Row, Col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                If Not myStyleDataStyle Is Nothing Then
                                    .SetCellStyle(Row, Col, myStyleDataStyle)
                                End If

                                Me.StaticDistributionMeasure.SetStyle(Me.GridQueryResults, Row, Col, .GetUserData(Row, Col))

                            End If
                        End If
                    Next
                Next

                .EndUpdate()

            End With
        Catch exp As Exception
            Me.GridQueryResults.EndUpdate()
        End Try

        Try
            With Me.GridRange
                .BeginUpdate()

                ' Row 0 is the header row. Column 4 shows the cell count of the row's
                ' StaticDistributionRange, and rows without one show 0.
                For RowIndex As Integer = 1 To .Rows.Count - 1
                    .Item(RowIndex, 4) = 0
                    If Not (.Rows(RowIndex).UserData Is Nothing) _
                        AndAlso (.Rows(RowIndex).UserData.GetType Is GetType(StaticDistributionRange)) Then

                        Dim MyRange As StaticDistributionRange = CType(.Rows(RowIndex).UserData, StaticDistributionRange)
                        .Item(RowIndex, 4) = MyRange.StaticCells.Count
                    End If
                Next
                ' The column is autosized only after every row has its count, so the width fits
                ' the largest number.
                .AutoSizeCol(4)
                .EndUpdate()
            End With
        Catch exp As Exception
            Me.GridRange.EndUpdate()
        End Try


        Try

            ' Repaint stays off while the values are processed. Bar colours are cleared and both
            ' bar formats set to Single before SetStyle runs for each value.
            With Me.ChartControl3D
                .Repaint = False
                With .ChartGroups.Group0.Bar
                    .Colors.Clear()
                    .RowFormat = C1.Win.C1Chart3D.BarFormatEnum.Single

                    .ColumnFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
                End With

                Dim Set3D As C1.Win.C1Chart3D.Chart3DDataSetGrid = .ChartGroups.Group0.ChartData.Set

                ' Array2D is the chart's current grid data, sized and filled by PrepareGraph3D.
                ' Each value goes to SetStyle with its own row and column index, unchanged.
                Dim Array2D(,) As Double = Set3D.GridData

                For RowIndex As Integer = Array2D.GetLowerBound(0) To Array2D.GetUpperBound(0)
                    For ColumnIndex As Integer = Array2D.GetLowerBound(1) To Array2D.GetUpperBound(1)
                        Me.StaticDistributionMeasure.SetStyle(Me.ChartControl3D, RowIndex, ColumnIndex, Array2D(RowIndex, ColumnIndex))
                    Next
                Next

                .Repaint = True

            End With

        Catch exp As Exception
            Me.ChartControl3D.Repaint = True
        End Try

        ' The three builders run in this order, and any exception they throw is swallowed so the
        ' status and cursor are still reset.
        Try
            Call PrepareRangeGraph()
            Call PrepareRangeAnalysisGrid()
            Call PrepareRangeAnalysisGraph()
        Catch exp As Exception
        End Try


        SetPanelStatus("")

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' The mouse row and column are read before CheckValues runs. The header row, column 0 and
    ''' clicks outside the grid (index -1) are ignored. Example: clicking row 3, column 2 while it
    ''' holds True writes False, and the second CheckValues then sets IsSelected False on that row's
    ''' range.
    ''' </summary>
    Private Sub OnGridRangeMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridRange.MouseUp
        Dim MouseRow As Integer = Me.GridRange.MouseRow
        Dim MouseColumn As Integer = Me.GridRange.MouseCol

        Call CheckValues()

        If MouseRow <= 0 Then Exit Sub
        If MouseColumn <= 0 Then Exit Sub

        If MouseColumn = 2 Then
            Me.GridRange.Select(MouseRow, MouseColumn)

            Dim MyInfo As Boolean = CBool(Me.GridRange.Item(MouseRow, 2))

            Me.GridRange.Item(MouseRow, 2) = Not MyInfo

        End If

        Call CheckValues()

    End Sub

    ''' <summary>
    ''' Copies the boolean in column 2 of each data row into the IsSelected of the row's
    ''' StaticDistributionRange, starting at row 1 to skip the header. mvarIsPreparingRangeGrid is
    ''' raised for the loop and lowered afterwards, even after an error, because the Catch swallows
    ''' it.
    ''' </summary>
    Private Sub CheckValues()

        mvarIsPreparingRangeGrid = True

        Try
            Dim RowIndex As Integer
            For RowIndex = 1 To Me.GridRange.Rows.Count - 1

                If Not Me.GridRange.Rows(RowIndex).UserData Is Nothing Then
                    If Me.GridRange.Rows(RowIndex).UserData.GetType Is GetType(StaticDistributionRange) Then
                        Dim MyRange As StaticDistributionRange = CType(Me.GridRange.Rows(RowIndex).UserData, StaticDistributionRange)
                        MyRange.IsSelected = CBool(Me.GridRange.Item(RowIndex, 2))
                    End If
                End If

            Next
        Catch exp As Exception
        End Try

        mvarIsPreparingRangeGrid = False

    End Sub


    ''' <summary>
    ''' Sets up the 3D chart's axes, titles, Z range, header and shading, then sizes and fills its
    ''' grid dataset from StaticDistributionMeasure.Array. Any error restores Repaint and is shown
    ''' to the user.
    ''' </summary>
    Private Sub PrepareGraph3D()

        With Me.ChartControl3D

            Try

                .Repaint = False


                .ChartArea.AxisX.Visible = True


                .ChartArea.AxisY.Visible = True

                .ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels

                .ChartArea.AxisY.AnnoRotated = True

                Dim AxisXTitle As String = ""
                Dim AxisYTitle As String = ""
                ' Non-measure hierarchy names are joined with "|". Example: row hierarchies Date,
                ' Measures and Product, where Measures is the measure hierarchy, give the X title
                ' "Date|Product". With no qualifying hierarchy, the title is empty.
                If Not Me.QueryTableResult.RowHeirarchies Is Nothing AndAlso Me.QueryTableResult.RowHeirarchies.Count > 0 Then
                    For RowHeirarchyIndex As Integer = 0 To Me.QueryTableResult.RowHeirarchies.Count - 1
                        If Not Me.QueryTableResult.RowHeirarchies.Item(RowHeirarchyIndex).IsMeasureHeirarchy Then
                            If AxisXTitle <> "" Then
                                AxisXTitle = AxisXTitle & "|"
                            End If
                            AxisXTitle = AxisXTitle & Me.QueryTableResult.RowHeirarchies.Item(RowHeirarchyIndex).HierarchyName
                        End If

                    Next
                End If
                If Not Me.QueryTableResult.ColumnHeirarchies Is Nothing AndAlso Me.QueryTableResult.ColumnHeirarchies.Count > 0 Then
                    For ColumnHeirarchyIndex As Integer = 0 To Me.QueryTableResult.ColumnHeirarchies.Count - 1
                        If Not Me.QueryTableResult.ColumnHeirarchies.Item(ColumnHeirarchyIndex).IsMeasureHeirarchy Then
                            If AxisYTitle <> "" Then
                                AxisYTitle = AxisYTitle & "|"
                            End If
                            AxisYTitle = AxisYTitle & Me.QueryTableResult.ColumnHeirarchies.Item(ColumnHeirarchyIndex).HierarchyName
                        End If
                    Next
                End If
                .ChartArea.AxisX.Title = AxisXTitle
                .ChartArea.AxisY.Title = AxisYTitle

                With .ChartArea.AxisZ
                    .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                    .Title = Me.StaticDistributionMeasure.Caption
                    ' Capping the Z axis at the measure's statistical Max lets the tallest value
                    ' reach the top of the axis.
                    .Max = Me.StaticDistributionMeasure.DescriptiveStatistics.Max
                End With

                With .Header
                    .Text = "Distribution Graph : " & Me.StaticDistributionMeasure.Caption
                End With

                With .ChartGroups.Group0
                    .Elevation.MeshTopColor = Color.Gainsboro
                    .Elevation.IsShaded = True
                    .Elevation.IsMeshed = True
                    .Elevation.Transparency = 200
                End With


                With .ChartGroups.Group0.Bar
                    .Colors.Clear()
                    .RowFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
                    .ColumnFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
                End With


                Dim Set3D As C1.Win.C1Chart3D.Chart3DDataSetGrid = .ChartGroups.Group0.ChartData.Set


                ' Array dimension 1 becomes chart rows and dimension 0 becomes chart columns.
                ' Example: bounds 1..4 on dimension 0 and 1..3 on dimension 1 give ColumnCount 4
                ' and RowCount 3.
                Set3D.RowCount = Me.StaticDistributionMeasure.Array.GetUpperBound(1) - Me.StaticDistributionMeasure.Array.GetLowerBound(1) + 1
                Set3D.ColumnCount = Me.StaticDistributionMeasure.Array.GetUpperBound(0) - Me.StaticDistributionMeasure.Array.GetLowerBound(0) + 1
                Set3D.RowOrigin = 0
                Set3D.ColumnOrigin = 0
                Set3D.RowDelta = 1
                Set3D.ColumnDelta = 1

                For ColumnIndex As Integer = Me.StaticDistributionMeasure.Array.GetLowerBound(0) To Me.StaticDistributionMeasure.Array.GetUpperBound(0)
                    For RowIndex As Integer = Me.StaticDistributionMeasure.Array.GetLowerBound(1) To Me.StaticDistributionMeasure.Array.GetUpperBound(1)
                        ' The -1 shift maps an Array lower bound of 1 to dataset index 0, so
                        ' bounds 1..4 fill indices 0..3.
                        Set3D(ColumnIndex - 1, RowIndex - 1) = Me.StaticDistributionMeasure.Array.GetValue(ColumnIndex, RowIndex)
                    Next
                Next

                .Repaint = True

            Catch exp As Exception
                .Repaint = True
                MessageBox.Show(Me, exp.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End With


    End Sub


    ''' <summary>
    ''' Removes only the chart's labels; data and settings stay, and any error is ignored.
    ''' </summary>
    Private Sub ClearGraph3D()
        With Me.ChartControl3D

            Try
                .ChartLabels.LabelsCollection.Clear()
            Catch exp As Exception
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Shows details for the bar under the mouse, or clears the tooltip when the global ShowToolTip
    ''' option is off.
    ''' </summary>
    Private Sub ChartControl3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseMove
        If GarroTix.CubePlayer.Viewer.FormMain.MainForm.ShowToolTip = False Then
            Me.mvarChart3DTooltips.ToolTipText = ""
            Exit Sub
        End If

        Dim IsSelected As Boolean = False
        Dim MyTooltip As String = ""

        Dim Column As Integer = -1
        Dim Row As Integer = -1
        Dim FinalRow As Integer = 0
        Dim FinalColumn As Integer = 0

        IsSelected = False

        Try
            Dim Grph As C1.Win.C1Chart3D.C1Chart3D = Me.ChartControl3D
            ' Column and Row start at -1 and stay negative when the point misses the data, which
            ' suppresses the tooltip.
            Grph.ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, Column, Row)

            If Column >= 0 AndAlso Row >= 0 Then
                Select Case Me.QueryTableResult.DisplayMode
                    ' Only the TwoWay display mode maps a chart point back to a grid cell; every
                    ' other mode clears the tooltip. The chart column is added to the fixed row
                    ' count and the chart row to the fixed column count, mirroring the dimension
                    ' swap in PrepareGraph3D. Example: FixedRowCount 2, FixedColumnCount 1 and
                    ' chart point column 3, row 0 give grid cell (5, 1).
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.TwoWay           'EXCEL STYLE
                        FinalRow += Me.QueryTableResult.FixedRowCount
                        FinalColumn += Me.QueryTableResult.FixedColumnCount
                        FinalRow += Column
                        FinalColumn += Row

                        With Me.GridQueryResults
                            Dim MyQueryStaticCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                            Dim MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                            If Not .GetUserData(FinalRow, FinalColumn) Is Nothing AndAlso _
                                .GetUserData(FinalRow, FinalColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                                MyQueryStaticCell = .GetUserData(FinalRow, FinalColumn)
                            End If

                            ' A tooltip is built only when that grid cell carries a
                            ' QueryStaticReportCell that is not null.
                            If Not MyQueryStaticCell Is Nothing AndAlso Not MyQueryStaticCell.CellIsNull Then
                                IsSelected = True
                            End If

                        End With


                End Select
            End If

            If IsSelected = True AndAlso Not Me.StaticDistributionMeasure Is Nothing _
                                    AndAlso Me.StaticDistributionMeasure.Cells > 0 Then

                Dim MyDistributionCell As StaticDistributionCell = Me.StaticDistributionMeasure.Cell(FinalRow, FinalColumn)

                If Not MyDistributionCell Is Nothing Then

                    MyTooltip &= "Range       : " & MyDistributionCell.StaticRange.Caption & ControlChars.NewLine
                    MyTooltip &= "Caption       : " & MyDistributionCell.Caption & ControlChars.NewLine
                    MyTooltip &= "Value          : " & MyDistributionCell.FormattedValue & ControlChars.NewLine
                    ' The percentage is taken relative to the measure's total Sum, while the
                    ' series percentage comes from the cell itself.
                    MyTooltip &= "Percentage  : " & MyDistributionCell.FormattedPercentage(Me.StaticDistributionMeasure.DescriptiveStatistics.Sum) & ControlChars.NewLine
                    MyTooltip &= "Percentage (series)  : " & MyDistributionCell.FormmatedPercentInSeries

                End If
            Else

                Me.mvarChart3DTooltips.ToolTipText = ""

                Exit Sub
            End If
        Catch exp As Exception
        End Try

        ' The text is assigned only when it changes, so moving within one bar does not reset the
        ' tooltip each time.
        If MyTooltip <> Me.mvarChart3DTooltips.ToolTipText Then
            Me.mvarChart3DTooltips.ToolTipText = MyTooltip
        End If
    End Sub

    ''' <summary>
    ''' Keeps at least one of the three chart-type toggles pressed. If the click left all of them
    ''' up, the sender is pressed again, or Bar when the sender is not a RibbonToggleButton.
    ''' </summary>
    Private Sub RBChartBarX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBGraph2DBarX.Click, RTBGraph2DLineX.Click, RTBGraph2DAreaX.Click

        Dim NewGraphType As C1.Win.C1Chart.Chart2DTypeEnum = Me.Graph2DRangeAnalysis.ChartGroups(0).ChartType

        If Me.RTBGraph2DBarX.Pressed = False AndAlso _
            Me.RTBGraph2DLineX.Pressed = False AndAlso _
            Me.RTBGraph2DAreaX.Pressed = False Then

            If sender.GetType Is GetType(C1.Win.C1Ribbon.RibbonToggleButton) Then
                Dim MyCommand As C1.Win.C1Ribbon.RibbonToggleButton = CType(sender, C1.Win.C1Ribbon.RibbonToggleButton)
                MyCommand.Pressed = True

            Else
                Me.RTBGraph2DBarX.Pressed = True

            End If

        End If

        ' The first pressed toggle in the order Bar, Line, Area decides the type, and Line maps to
        ' an XY plot.
        Select Case True
            Case Me.RTBGraph2DBarX.Pressed
                NewGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar

            Case Me.RTBGraph2DLineX.Pressed
                NewGraphType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot

            Case Me.RTBGraph2DAreaX.Pressed
                NewGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Area

        End Select

        ' The graph is rebuilt only when the type actually changes. Series in groups 0 and 1 are
        ' cleared, the header is hidden and stacking is turned off before
        ' PrepareRangeAnalysisGraph refills it.
        If Me.Graph2DRangeAnalysis.ChartGroups(0).ChartType <> NewGraphType Then
            Try
                Me.Graph2DRangeAnalysis.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.Graph2DRangeAnalysis.ChartGroups(1).ChartData.SeriesList.Clear()

                Me.Graph2DRangeAnalysis.Header.Text = ""
                Me.Graph2DRangeAnalysis.Header.Visible = False

                Me.Graph2DRangeAnalysis.ChartGroups(0).ChartType = NewGraphType
                Graph2DRangeAnalysis.ChartGroups(0).Stacked = False
            Catch exp As Exception
            End Try

            Call PrepareRangeAnalysisGraph()

        End If

    End Sub


#Region "Export/Import"


    ''' <summary>
    ''' Does nothing when the results grid has no rows, or when the dialog returns no file name (not
    ''' confirmed or no file chosen). Otherwise it writes the results sheet, adds a "Selected
    ''' Ranges" sheet only when GridRangeAnalysis has rows, saves, and opens the file through the
    ''' shell if the user asked.
    ''' </summary>
    Private Sub OnRBExportExcel(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBExportExcel.Click
        Dim ItemFileName As String = ""
        Dim ItemName As String = ""

        Try
            If Me.GridQueryResults.Rows.Count <= 0 Then Exit Sub

            ItemName = "Distibution Analysis - " & Me.StaticDistributionMeasure.Caption
            Dim FileForm As New GarroTix.CubePlayer.Viewer.DialogFileLocation(GarroTix.CubePlayer.Viewer.DialogFileLocation.FileTypeEnum.Excel, Nothing)
            FileForm.AllowReplacing = True
            If Not ItemName = "" Then
                FileForm.txtItemName.Text = ItemName
            End If
            Dim openDocument As Boolean = False
            FileForm.ShowDialog(Me)
            If FileForm.DialogOk = True Then
                ItemFileName = FileForm.ItemFile
                openDocument = FileForm.OpenDocument
            End If
            ' The dialog's values are read first, then it is detached from the form and disposed.
            Me.RemoveOwnedForm(FileForm)
            FileForm.Dispose()
            If ItemFileName = "" Then
                Exit Sub
            End If

            SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)
            Dim MyQueryContextExcelBook As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextExcelBook

            MyQueryContextExcelBook.SaveSheet(Me.GridQueryResults, "Distibution Analysis", False, Nothing)

            If Not Me.GridRangeAnalysis.Rows Is Nothing AndAlso Me.GridRangeAnalysis.Rows.Count > 0 Then
                MyQueryContextExcelBook.SaveSheetForDistibutionAnalysis(Me.GridRangeAnalysis, "Selected Ranges")
            End If

            MyQueryContextExcelBook.Save(ItemFileName)

            If openDocument = True Then
                System.Diagnostics.Process.Start(ItemFileName)
            End If
        Catch exp As Exception
            ' On failure the status is cleared before the error message is shown. The trailing
            ' SetPanelStatus clears it again in both paths.
            SetPanelStatus("")
            MessageBox.Show(Me, exp.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        SetPanelStatus("")
    End Sub



#End Region


    ''' <summary>
    ''' The progress bar is only a busy marker: 50 while any status text is shown and 0 once the
    ''' text is empty. Refresh repaints the status bar at once, because the callers keep the UI
    ''' thread busy right after setting the text.
    ''' </summary>
    Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")

        SBPanelStatus.Text = MyText

        If SBPanelStatus.Text = "" Then
            SBPanelProgressBar.Value = 0
        Else
            SBPanelProgressBar.Value = 50

        End If

        Me.CPStatusbar.Refresh()

    End Sub


End Class
End Namespace
