' Draws the ABC analysis measure as a 3D chart and answers mouse clicks and hovers over its bars.
' PrepareGraph3D copies StaticABCAnalysisMeasure.Array into the chart's grid dataset and titles
' the axes from the query's non-measure hierarchies. Both mouse handlers turn the chart data index
' under the cursor into a GridQueryResults cell by adding QueryTableResult.FixedRowCount and
' FixedColumnCount. They read that cell's user data and style, and take the style name, AStyle to
' FStyle, as the segment. A click collects every ABC cell of that segment, filtered by whichever
' ribbon toggle is pressed, and passes them to PrepareAxisXGraph and PrepareAxisXGrid; a hover
' builds a tooltip instead.
Imports c3D = C1.Win.C1Chart3D

Imports GarroTix.Common

Imports GarroTix.Connectors.MSOlap80

Imports GarroTix.BIAnalysis.ABC

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
    Partial Public Class StaticFormABCAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Declaration"

#End Region

#Region "Methods ABC Graph 3D"

        ''' <summary>
        ''' Fills the 3D chart from StaticABCAnalysisMeasure.Array and sets the axis titles from the
        ''' query's non-measure hierarchies. Any exception is swallowed, leaving the chart partly
        ''' set up but painting again.
        ''' </summary>
        Private Sub PrepareGraph3D()

            ' Everything below runs inside one Try whose Catch only turns painting back on, so an
            ' exception (for example a Nothing measure, or a non-numeric array element in CDbl)
            ' leaves the properties already set in place and reports nothing.
            Try
                With ChartControl3D
                    ' Painting stays suspended while the chart properties and every data point are
                    ' changed, and is restored either at the end of the block or in the Catch.
                    .Repaint = False

                    '.ChartArea is not Nothing, because are executed the PrepareChartControlBase() which sets ChartArea instance

                    .ChartArea.AxisX.Visible = True
                    .ChartArea.AxisY.Visible = True

                    .ChartArea.AxisX.AnnoMethod = c3D.AnnotationMethodEnum.ValueLabels
                    .ChartArea.AxisY.AnnoMethod = c3D.AnnotationMethodEnum.ValueLabels

                    .ChartArea.AxisY.AnnoRotated = True

                    'YAxis is used for Columns Join
                    Dim masterColumnAxe As String = ""
                    'XAxis is user for Rows Join
                    Dim masterRowAxe As String = ""

                    Dim Idx As Integer
                    ' Builds the X-axis title by joining the names of the non-measure row
                    ' hierarchies with "|". The separator is added only before the second and
                    ' later names, so rows Product and Region give "Product|Region", and a single
                    ' hierarchy gives just its name. No hierarchies, or only measure hierarchies,
                    ' leave the title empty.
                    If QueryTableResult.RowHeirarchies IsNot Nothing AndAlso QueryTableResult.RowHeirarchies.Count > 0 Then
                        For Idx = 0 To QueryTableResult.RowHeirarchies.Count - 1
                            If Not QueryTableResult.RowHeirarchies(Idx).IsMeasureHeirarchy Then
                                If masterRowAxe <> "" Then masterRowAxe += "|"
                                masterRowAxe += QueryTableResult.RowHeirarchies(Idx).HierarchyName
                            End If
                        Next Idx
                    End If

                    ' Builds the Y-axis title from the column hierarchies in the same way; a
                    ' Nothing or empty collection is skipped by the guard rather than throwing.
                    If QueryTableResult.ColumnHeirarchies IsNot Nothing AndAlso QueryTableResult.ColumnHeirarchies.Count > 0 Then
                        For Idx = 0 To QueryTableResult.ColumnHeirarchies.Count - 1
                            If Not QueryTableResult.ColumnHeirarchies(Idx).IsMeasureHeirarchy Then
                                If masterColumnAxe <> "" Then masterColumnAxe += "|"
                                masterColumnAxe += QueryTableResult.ColumnHeirarchies(Idx).HierarchyName
                            End If
                        Next Idx
                    End If

                    .ChartArea.AxisX.Title = masterRowAxe
                    .ChartArea.AxisY.Title = masterColumnAxe

                    With .ChartArea.AxisZ
                        .AnnoMethod = c3D.AnnotationMethodEnum.ValueLabels

                        .Title = StaticABCAnalysisMeasure.Caption

                        ' The value axis ceiling is taken from the measure's
                        ' descriptive-statistics maximum instead of being left to automatic
                        ' scaling; no minimum is set here.
                        .Max = StaticABCAnalysisMeasure.DescriptiveStatistics.Max
                    End With

                    'Graph Title
                    With .Header
                        ' The header is "ABC : " followed by the measure caption, e.g. "ABC :
                        ' Sales" for a measure captioned Sales.
                        .Text = "ABC : " & StaticABCAnalysisMeasure.Caption
                    End With

                    'Graph Background Color and Watermark Options
                    With .ChartGroups.Group0
                        .Elevation.MeshTopColor = System.Drawing.Color.Gainsboro
                        .Elevation.IsShaded = True
                        .Elevation.IsMeshed = True
                        .Elevation.Transparency = 200
                    End With

                    'Graph Background Color and Watermark Options
                    With .ChartGroups.Group0.Bar
                        .Colors.Clear()

                        .RowFormat = c3D.BarFormatEnum.SingleColor
                        .ColumnFormat = c3D.BarFormatEnum.SingleColor
                    End With

                    ' The cast requires Group0 to already hold a grid dataset; any other kind
                    ' makes CType throw, and the Catch ends the method with no data written.
                    Dim ds As c3D.Chart3DDataSetGrid = CType(.ChartGroups.Group0.ChartData.Set, c3D.Chart3DDataSetGrid)

                    ' Dimension 1 of the array sizes the dataset rows and dimension 0 sizes its
                    ' columns; an array with bounds (1 To 4, 1 To 12) gives RowCount 12 and
                    ' ColumnCount 4.
                    ds.RowCount = StaticABCAnalysisMeasure.Array.GetUpperBound(1) - StaticABCAnalysisMeasure.Array.GetLowerBound(1) + 1
                    ds.ColumnCount = StaticABCAnalysisMeasure.Array.GetUpperBound(0) - StaticABCAnalysisMeasure.Array.GetLowerBound(0) + 1

                    ' Origin 0 and delta 1 put data point k at coordinate k on both axes, so the
                    ' indexes CoordToDataIndex returns are plain zero-based positions that the
                    ' mouse handlers below add directly to the grid's fixed counts.
                    ds.RowOrigin = 0
                    ds.ColumnOrigin = 0
                    ds.RowDelta = 1
                    ds.ColumnDelta = 1

                    Dim i, j As Integer
                    ' Copies every element as a Double. The -1 on both indexes expects lower
                    ' bounds of 1: with bounds (1 To 4, 1 To 12), element (1,1) lands at ds(0,0)
                    ' and (4,12) at ds(3,11). A Nothing element becomes 0 through CDbl, while
                    ' non-numeric text throws and stops the fill partway.
                    For i = StaticABCAnalysisMeasure.Array.GetLowerBound(0) To StaticABCAnalysisMeasure.Array.GetUpperBound(0)
                        For j = StaticABCAnalysisMeasure.Array.GetLowerBound(1) To StaticABCAnalysisMeasure.Array.GetUpperBound(1)
                            ds(i - 1, j - 1) = CDbl(StaticABCAnalysisMeasure.Array.GetValue(i, j))
                        Next j
                    Next i

                    ' Painting resumes only after the whole dataset has been written, so the
                    ' redraw sees complete data.
                    .Repaint = True

                End With

            Catch ex As Exception
                ' Painting is turned back on even after a failure; the exception itself is
                ' discarded.
                Me.ChartControl3D.Repaint = True
            End Try

        End Sub

        '//SD003('Seleziono il Segmento A')
        Private Sub OnChartControl3DMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseUp

            ' A click only rebuilds the segment views when both bIsDataValue and mvarSelectedStyle
            ' have been set by the hit test below. Either flag left unset means the views are only
            ' cleared.
            Dim bIsDataValue As Boolean = False
            Dim mvarSelectedStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

            ' Starting at -1 means that if the hit test leaves these unchanged, the check below
            ' treats the click as a miss.
            Dim rowChart As Integer = -1
            '//SS003(Si prende la colonna del grafico)
            Dim colChart As Integer = -1

            ' These fields are reset on every click. A click off the data, or in an unhandled
            ' display mode, therefore leaves them at 0 rather than at the previous click's cell.
            mvarGraph3DMouseRow = 0
            mvarGraph3DMouseColumn = 0

            Try
                '.ChartArea is not Nothing, because are executed the PrepareChartControlBase() which sets ChartArea instance
                With ChartControl3D
                    '2.GetThe Current Node
                    .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, rowChart, colChart)
                    ' Only the Normalized, Original and NoFilters display modes are handled; any
                    ' other mode leaves bIsDataValue False, so nothing is rebuilt.
                    If (rowChart >= 0) AndAlso (colChart >= 0) Then
                        Select Case QueryTableResult.DisplayMode
                            Case AdomdInterop.QueryContext.DisplayModeEnum.DisplayModeNormalized,
                                 AdomdInterop.QueryContext.DisplayModeEnum.DisplayModeOriginal
                                '2.1.The user cannot changes the Measures Options for First Column Tables in ABC Analysis Reports
                                '2.2.GetThe Current Queried Cell
                                mvarGraph3DMouseRow += QueryTableResult.FixedRowCount
                                ' The grid cell is the chart index shifted past the fixed rows and
                                ' columns. With FixedRowCount 2 and FixedColumnCount 1, chart
                                ' index (3, 0) becomes grid cell (5, 1).
                                mvarGraph3DMouseColumn += QueryTableResult.FixedColumnCount

                                mvarGraph3DMouseRow += rowChart
                                mvarGraph3DMouseColumn += colChart

                                With GridQueryResults

                                    Dim mvarReportCell As AdomdInterop.Solutions.QueryStaticReportCell = Nothing

                                    ' The user data must be exactly a QueryStaticReportCell:
                                    ' GetType Is compares the runtime type, so a derived type is
                                    ' rejected. Anything else leaves mvarReportCell Nothing.
                                    If .GetUserData(mvarGraph3DMouseRow, mvarGraph3DMouseColumn) IsNot Nothing AndAlso _
                                    .GetUserData(mvarGraph3DMouseRow, mvarGraph3DMouseColumn).GetType Is GetType(AdomdInterop.Solutions.QueryStaticReportCell) Then
                                        mvarReportCell = CType(.GetUserData(mvarGraph3DMouseRow, mvarGraph3DMouseColumn),  _
                                            AdomdInterop.Solutions.QueryStaticReportCell)
                                    End If

                                    ' A cell flagged CellIsNull counts as no data, so clicking an
                                    ' empty bar clears the segment views without rebuilding them.
                                    If (mvarReportCell IsNot Nothing) AndAlso (mvarReportCell.CellIsNull = False) Then
                                        bIsDataValue = True

                                        mvarSelectedStyle = .GetCellStyle(mvarGraph3DMouseRow, mvarGraph3DMouseColumn)

                                    End If
                                End With

                            ' In this mode the grid holds QueryTableCell objects instead, and a
                            ' cell counts as data when its ValueOriginal is set. The offset
                            ' arithmetic is the same as in the modes above.
                            Case AdomdInterop.QueryContext.DisplayModeEnum.DisplayModeNoFilters
                                '2.GetThe Current Queried Cell
                                mvarGraph3DMouseRow += QueryTableResult.FixedRowCount
                                mvarGraph3DMouseColumn += QueryTableResult.FixedColumnCount

                                mvarGraph3DMouseRow += rowChart
                                mvarGraph3DMouseColumn += colChart

                                With GridQueryResults

                                    Dim mvarQueryCell As AdomdInterop.QueryContext.QueryTableCell = Nothing

                                    If .GetUserData(mvarGraph3DMouseRow, mvarGraph3DMouseColumn) IsNot Nothing AndAlso _
                                    .GetUserData(mvarGraph3DMouseRow, mvarGraph3DMouseColumn).GetType Is GetType(AdomdInterop.QueryContext.QueryTableCell) Then
                                        mvarQueryCell = CType(.GetUserData(mvarGraph3DMouseRow, mvarGraph3DMouseColumn),  _
                                            AdomdInterop.QueryContext.QueryTableCell)
                                    End If

                                    If (mvarQueryCell IsNot Nothing) AndAlso (mvarQueryCell.ValueOriginal IsNot Nothing) Then
                                        bIsDataValue = True

                                        mvarSelectedStyle = .GetCellStyle(mvarGraph3DMouseRow, mvarGraph3DMouseColumn)

                                    End If
                                End With

                        End Select

                    End If

                End With
            Catch ex As Exception
                ' Any failure in the hit test or grid lookup is treated as a miss. The
                ' mvarGraph3DMouseRow and mvarGraph3DMouseColumn fields may by then already hold a
                ' partly or fully computed cell.
                bIsDataValue = False
            End Try

            '3.ClearAxisX and AxisY and Legend of Graph and Grids in ABC Analysis Reports
            ClearAxisControls(True, True)

            ' The clearing call above runs on every click, even a miss, so clicking outside the
            ' data empties the segment graph and grid and leaves them empty.
            If bIsDataValue AndAlso mvarSelectedStyle IsNot Nothing Then
                Dim mvarStaticABCAnalysisCells As New StaticABCAnalysisCells
                Dim m_LegendTitle As String = ""

                ' The segment is read from the grid cell's style name, not from the cell object. A
                ' style outside AStyle to FStyle leaves the list empty and the title blank, so
                ' nothing is drawn.
                Select Case mvarSelectedStyle.Name
                    Case "AStyle"
                        m_LegendTitle = "A Segment"
                        '7.Add the Selected Column to ABC Analysis Series
                        Select Case True
                            ' Select Case True picks the first pressed toggle in the order ABC,
                            ' Expected, Found. A cell is kept when its SegmentType,
                            ' ExpectedSegmentType or FoundSegmentType, respectively, equals the
                            ' clicked segment. With no toggle pressed the list stays empty.
                            Case RTBAnalysisABC.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.AType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCExpected.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.AType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCFound.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.AType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                        End Select

                    ' The B segment uses the same toggle order and the same three segment
                    ' properties, matched against BType.
                    Case "BStyle"
                        m_LegendTitle = "B Segment"

                        '7.Add the Selected Column to ABC Analysis Series
                        Select Case True
                            Case RTBAnalysisABC.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.BType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCExpected.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.BType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCFound.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.BType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                        End Select

                    Case "CStyle"
                        m_LegendTitle = "C Segment"

                        '7.Add the Selected Column to ABC Analysis Series
                        Select Case True
                            Case RTBAnalysisABC.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    ' The brackets let the enum member named CType be used even
                                    ' though CType is a Visual Basic keyword.
                                    If mvarStaticABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.[CType] Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCExpected.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.[CType] Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCFound.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.[CType] Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                        End Select

                    Case "DStyle"
                        m_LegendTitle = "D Segment"

                        '7.Add the Selected Column to ABC Analysis Series
                        Select Case True
                            ' Only the Expected and Found toggles are checked for D. With only
                            ' RTBAnalysisABC pressed, no D cells are collected and nothing is
                            ' drawn; E and F below follow the same rule.
                            Case RTBAnalysisABCExpected.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.DType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCFound.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.DType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                        End Select

                    Case "EStyle"

                        m_LegendTitle = "E Segment"

                        '7.Add the Selected Column to ABC Analysis Series
                        Select Case True
                            Case RTBAnalysisABCExpected.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.EType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCFound.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.EType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                        End Select

                    Case "FStyle"

                        m_LegendTitle = "F Segment"

                        '7.Add the Selected Column to ABC Analysis Series
                        Select Case True
                            Case RTBAnalysisABCExpected.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.FType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                            Case RTBAnalysisABCFound.Pressed
                                For Each mvarStaticABCAnalysisCell As StaticABCAnalysisCell In StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                    If mvarStaticABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.FType Then
                                        '7.1.Add to ABC Analysis Series
                                        mvarStaticABCAnalysisCells.Add(mvarStaticABCAnalysisCell)
                                    End If
                                Next
                        End Select

                End Select

                ' The graph and grid are rebuilt only when at least one cell matched. Both receive
                ' the same list and the same legend title, e.g. "A Segment".
                If mvarStaticABCAnalysisCells.Count > 0 Then
                    '8.Prepare ABC Graph
                    Me.PrepareAxisXGraph(mvarStaticABCAnalysisCells, m_LegendTitle)
                    '8.Prepare ABC Grid
                    Me.PrepareAxisXGrid(mvarStaticABCAnalysisCells, m_LegendTitle)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds the tooltip for the bar under the cursor with the same chart-to-grid mapping as
        ''' the click handler. It uses local coordinates, so the click handler's fields are left
        ''' untouched. The ABC cell is looked up by grid row and column, and the segment is named
        ''' from the grid cell's style.
        ''' </summary>
        Private Sub ChartControl3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseMove

            ' When the main form has tooltips switched off, the text is just blanked and nothing
            ' else is computed.
            If Not GarroTix.CubePlayer.Viewer.FormMain.MainForm.ShowToolTip Then
                mvarChart3DTooltips.ToolTipText = ""
            Else
                Dim mvarTooltipsText As String = ""
                Dim IsDataValue As Boolean = False

                Dim rowChart As Integer = -1
                Dim colChart As Integer = -1

                ' Grid coordinates start at 0, so adding the fixed counts and then the chart index
                ' yields the grid cell, exactly as in the click handler.
                Dim rowGrid As Integer = 0
                Dim colGrid As Integer = 0
                Dim mSelectedStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

                IsDataValue = False
                Try
                    With ChartControl3D
                        .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, rowChart, colChart)
                        If (rowChart >= 0) AndAlso (colChart >= 0) Then
                            ' Only the Normalized and Original modes are handled here. In
                            ' NoFilters mode IsDataValue stays False and the tooltip is blanked
                            ' below.
                            Select Case QueryTableResult.DisplayMode
                                Case AdomdInterop.QueryContext.DisplayModeEnum.DisplayModeNormalized,
                                     AdomdInterop.QueryContext.DisplayModeEnum.DisplayModeOriginal

                                    rowGrid += QueryTableResult.FixedRowCount
                                    colGrid += QueryTableResult.FixedColumnCount

                                    rowGrid += rowChart
                                    colGrid += colChart

                                    With GridQueryResults
                                        Dim mvarReportCell As AdomdInterop.Solutions.QueryStaticReportCell = Nothing

                                        If .GetUserData(rowGrid, colGrid) IsNot Nothing AndAlso _
                                        .GetUserData(rowGrid, colGrid).GetType Is GetType(AdomdInterop.Solutions.QueryStaticReportCell) Then
                                            mvarReportCell = CType(.GetUserData(rowGrid, colGrid),  _
                                                AdomdInterop.Solutions.QueryStaticReportCell)
                                        End If

                                        If (mvarReportCell IsNot Nothing) AndAlso (mvarReportCell.CellIsNull = False) Then
                                            IsDataValue = True

                                            mSelectedStyle = .GetCellStyle(rowGrid, colGrid)

                                        End If
                                    End With

                            End Select
                        End If
                    End With

                    If IsDataValue AndAlso mSelectedStyle IsNot Nothing Then
                        ' A Nothing measure or an empty cell collection leaves the text empty, and
                        ' the change check at the end then clears the tooltip.
                        If StaticABCAnalysisMeasure IsNot Nothing AndAlso StaticABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then

                            ' The ABC cell collection is indexed with the same grid row and column
                            ' used for GetUserData, not with the chart index; a Nothing result
                            ' leaves the text empty.
                            Dim mvarStaticABCAnalysisCell As StaticABCAnalysisCell =
                            StaticABCAnalysisMeasure.StaticABCAnalysisCells(rowGrid, colGrid)

                            If mvarStaticABCAnalysisCell IsNot Nothing Then
                                ' The tooltip holds three lines: caption, formatted value and
                                ' formatted percentage. A fourth line naming the segment is added
                                ' only for styles AStyle to FStyle.
                                mvarTooltipsText += "Caption       : " & mvarStaticABCAnalysisCell.Caption & vbCrLf
                                mvarTooltipsText += "Value          : " & mvarStaticABCAnalysisCell.FormattedValue & vbCrLf
                                mvarTooltipsText += "Percentage  : " & mvarStaticABCAnalysisCell.FormattedPercentage

                                Select Case mSelectedStyle.Name

                                    Case "AStyle"
                                        mvarTooltipsText += vbCrLf
                                        mvarTooltipsText += "Segment     : A"

                                    Case "BStyle"
                                        mvarTooltipsText += vbCrLf
                                        mvarTooltipsText += "Segment     : B"

                                    Case "CStyle"
                                        mvarTooltipsText += vbCrLf
                                        mvarTooltipsText += "Segment     : C"

                                    Case "DStyle"

                                        mvarTooltipsText += vbCrLf
                                        mvarTooltipsText += "Segment     : D"

                                    Case "EStyle"

                                        mvarTooltipsText += vbCrLf
                                        mvarTooltipsText += "Segment     : E"

                                    Case "FStyle"

                                        mvarTooltipsText += vbCrLf
                                        mvarTooltipsText += "Segment     : F"

                                End Select
                            End If

                        End If
                    Else
                        ' A miss, a null cell or a missing style blanks the tooltip and returns at
                        ' once, skipping the change check below.
                        mvarChart3DTooltips.ToolTipText = ""
                        Exit Sub
                    End If
                Catch ex As Exception

                End Try

                ' Exceptions above are swallowed, so any text built before a failure is still
                ' shown. The tooltip is assigned only when the text differs, so moving within the
                ' same bar does not reassign it.
                If mvarTooltipsText <> mvarChart3DTooltips.ToolTipText Then
                    mvarChart3DTooltips.ToolTipText = mvarTooltipsText
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
