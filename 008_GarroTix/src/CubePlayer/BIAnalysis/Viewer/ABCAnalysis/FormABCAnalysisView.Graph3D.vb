' Builds a 3D bar chart of the ABC measure's values and links it to the results grid, so hovering
' shows a tooltip and clicking fills the secondary X-axis views. PrepareGraph3D titles the X and Y
' axes from the non-measure row and column hierarchies and copies ABCAnalysisMeasure.Array into
' the chart's data grid. Both mouse handlers share one lookup: the chart pixel becomes a data
' index, the index is shifted by the grid's fixed rows and columns, and the cell style of that
' GridQueryResults cell gives the segment letter. The click handler stores the hit cell in
' mvarGraph3DMouseRow and mvarGraph3DMouseColumn, then passes the cells of that segment to
' PrepareAxisXGraph and PrepareAxisXGrid.
Imports CubePlayer.BIAnalysis.Viewer
Imports GarroTix.BIAnalysis.ABC

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class FormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Graph3D"

    ''' <summary>
    ''' Drawing is suspended while the axes, header, elevation style and data grid are set, and
    ''' switched back on at the end. On any exception the error goes only to debug output, and
    ''' Repaint is restored so the chart is not left frozen half-configured.
    ''' </summary>
    Private Sub PrepareGraph3D()

        Try

            With ChartControl3D

                Dim i As Integer
                Dim j As Integer
                Dim CoordsXString As String
                Dim CoordsYString As String

                ' Repaint stays False until every property and data point below is set, so the
                ' chart redraws once instead of after each change.
                .Repaint = False

                .ChartArea.AxisX.Visible = True
                .ChartArea.AxisY.Visible = True

                .ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoRotated = True

                ' Each axis title joins the captions of the non-measure hierarchies with "|". For
                ' example, row hierarchies Year, Measures and Region give the X title
                ' "Year|Region". The separator goes in only once the string is non-empty, so there
                ' is no leading pipe.
                CoordsXString = ""
                CoordsYString = ""
                ' A null or empty row hierarchy collection leaves the X title as an empty string.
                If Not Me.QueryTableResult.CPRowQueryHierarchies Is Nothing AndAlso Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                    For i = 0 To Me.QueryTableResult.CPRowQueryHierarchies.Count - 1
                        If Not Me.QueryTableResult.CPRowQueryHierarchies(i).IsMeasureHierarchy Then
                            If CoordsXString <> "" Then
                                CoordsXString = CoordsXString & "|"
                            End If
                            CoordsXString = CoordsXString & Me.QueryTableResult.CPRowQueryHierarchies(i).Caption
                        End If
                    Next
                End If
                ' Column hierarchies give the Y title in the same way. The X axis matches grid
                ' rows and the Y axis matches grid columns, which is the mapping the mouse
                ' handlers rely on.
                If Not Me.QueryTableResult.CPColumnQueryHierarchies Is Nothing AndAlso Me.QueryTableResult.CPColumnQueryHierarchies.Count > 0 Then
                    For i = 0 To Me.QueryTableResult.CPColumnQueryHierarchies.Count - 1
                        If Not Me.QueryTableResult.CPColumnQueryHierarchies(i).IsMeasureHierarchy Then
                            If CoordsYString <> "" Then
                                CoordsYString = CoordsYString & "|"
                            End If
                            CoordsYString = CoordsYString & Me.QueryTableResult.CPColumnQueryHierarchies(i).Caption
                        End If
                    Next
                End If

                .ChartArea.AxisX.Title = CoordsXString
                .ChartArea.AxisY.Title = CoordsYString

                With .ChartArea.AxisZ
                    .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                    .Title = ABCAnalysisMeasure.Caption
                    ' The Z maximum is fixed to the measure's statistical maximum, so the tallest
                    ' bar reaches the top of the axis. No minimum is set here.
                    .Max = ABCAnalysisMeasure.DescriptiveStatistics.Max
                End With

                With .Header
                    .Text = "ABC : " & ABCAnalysisMeasure.Caption
                End With

                With .ChartGroups.Group0
                    .Elevation.MeshTopColor = Color.Gainsboro
                    .Elevation.IsShaded = True
                    .Elevation.IsMeshed = True
                    ' A byte value of 200 makes the elevation surface partly see-through over the
                    ' mesh.
                    .Elevation.Transparency = CByte(200)
                End With

                With .ChartGroups.Group0.Bar
                    ' Bar colors are cleared before row and column formats are set to Cluster, so
                    ' no palette from an earlier run is kept.
                    .Colors.Clear()
                    .RowFormat = C1.Win.C1Chart3D.BarFormatEnum.Cluster
                    .ColumnFormat = C1.Win.C1Chart3D.BarFormatEnum.Cluster
                End With

                Dim SetGrid As C1.Win.C1Chart3D.Chart3DDataSetGrid
                SetGrid = .ChartGroups.Group0.ChartData.Set
                ' The chart's row count comes from dimension 1 of the array and its column count
                ' from dimension 0. For example, an array with bounds (1 To 4, 1 To 3) gives
                ' RowCount 3 and ColumnCount 4.
                SetGrid.RowCount = ABCAnalysisMeasure.Array.GetUpperBound(1) - ABCAnalysisMeasure.Array.GetLowerBound(1) + 1
                SetGrid.ColumnCount = ABCAnalysisMeasure.Array.GetUpperBound(0) - ABCAnalysisMeasure.Array.GetLowerBound(0) + 1
                ' With origin 0 and delta 1, a chart data index equals its zero-based array
                ' position. The mouse handlers add this index straight to the fixed row and column
                ' counts.
                SetGrid.RowOrigin = 0
                SetGrid.ColumnOrigin = 0
                SetGrid.RowDelta = 1
                SetGrid.ColumnDelta = 1
                ' The loop subtracts 1 from each array index, so it expects a 1-based array. With
                ' bounds (1 To 4, 1 To 3), values land in SetGrid(0..3, 0..2). Each value is
                ' converted with CDbl, so a non-numeric element throws and ends the fill in the
                ' Catch.
                For i = ABCAnalysisMeasure.Array.GetLowerBound(0) To ABCAnalysisMeasure.Array.GetUpperBound(0)
                    For j = ABCAnalysisMeasure.Array.GetLowerBound(1) To ABCAnalysisMeasure.Array.GetUpperBound(1)
                        SetGrid(i - 1, j - 1) = CDbl(ABCAnalysisMeasure.Array.GetValue(i, j))
                    Next
                Next

                .Repaint = True

            End With

        Catch ex As Exception
            ' The error is only logged. The chart keeps whatever settings were applied before the
            ' failure.
            System.Diagnostics.Debug.WriteLine(ex.ToString())
            Me.ChartControl3D.Repaint = True
        End Try

    End Sub


    ''' <summary>
    ''' Handles a click on the chart. It finds the grid cell under the pointer and reads its segment
    ''' from the cell style name. It then collects every ABC cell in that segment, judged by
    ''' whichever analysis ribbon button is pressed, and shows them in the secondary graph and grid.
    ''' The secondary views are cleared on every click, even when nothing is hit.
    ''' </summary>
    Private Sub OnChartControl3DMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseUp
        Dim FoundCell As Boolean
        Dim nXCoord As Integer
        Dim nYCoord As Integer
        Dim GridColumnStyle As C1.Win.C1FlexGrid.CellStyle
        Dim StrCellStyleName As String

        ' The click position fields are reset to 0 first, so a click that hits no data leaves them
        ' at 0 instead of the previous click's cell.
        FoundCell = False
        nXCoord = -1
        nYCoord = -1
        mvarGraph3DMouseRow = 0
        mvarGraph3DMouseColumn = 0
        GridColumnStyle = Nothing

        ' MicrosoftCellAdomd
        Dim AdomdCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
        Dim AdomdMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        ' GarroTixQueryTableCell
        Dim QueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = Nothing
        Dim GarroTixMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing

        Try

            With Me.ChartControl3D

                ' nXCoord and nYCoord are passed by reference and start at -1. If they are still
                ' negative afterwards, no grid cell is looked up.
                .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, nXCoord, nYCoord)

                If nXCoord >= 0 AndAlso nYCoord >= 0 Then

                    ' Only the three display modes listed below are handled. Any other mode leaves
                    ' FoundCell False, so the click only clears the secondary views.
                    Select Case Me.QueryTableResult.DisplayMode
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.AdomdValues, _
                             GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.BothAdomdValuesAndGarroTixFormattedValues

                            ' The grid row is the fixed row count plus the chart X index, and the
                            ' grid column is the fixed column count plus the chart Y index. For
                            ' example, with FixedRowCount 2, FixedColumnCount 1 and chart point
                            ' (3, 0), the grid cell is (5, 1).
                            mvarGraph3DMouseRow += Me.QueryTableResult.FixedRowCount
                            mvarGraph3DMouseColumn += Me.QueryTableResult.FixedColumnCount

                            mvarGraph3DMouseRow += nXCoord
                            mvarGraph3DMouseColumn += nYCoord

                            With Me.GridQueryResults

                                ' se la casella e' coinvolta
                                ' in almeno una delle misure
                                ' non trasversali

                                AdomdCell = Nothing
                                AdomdMeasure = Nothing

                                ' The cell is used only when its user data is not Nothing and its
                                ' exact type is ADOMD Cell. A subclass or any other object is
                                ' rejected, so the DirectCast below cannot fail.
                                If Not (.GetUserData(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn) Is Nothing OrElse _
                                        Not .GetUserData(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then

                                    AdomdCell = DirectCast(.GetUserData(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn), Microsoft.AnalysisServices.AdomdClient.Cell)

                                End If

                                ' A cell whose Value is Nothing counts as empty. Its style is not
                                ' read, so no segment is chosen.
                                If Not AdomdCell Is Nothing AndAlso Not AdomdCell.Value Is Nothing Then
                                    FoundCell = True
                                    GridColumnStyle = .GetCellStyle(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn)
                                End If

                            End With

                        ' In original-values mode the grid stores QueryTableCell objects instead
                        ' of ADOMD cells, and ValueOriginal decides whether the cell is filled.
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.GarroTixOriginalValues

                            mvarGraph3DMouseRow += Me.QueryTableResult.FixedRowCount
                            mvarGraph3DMouseColumn += Me.QueryTableResult.FixedColumnCount

                            mvarGraph3DMouseRow += nXCoord
                            mvarGraph3DMouseColumn += nYCoord

                            With Me.GridQueryResults

                                ' se la casella e' coinvolta
                                ' in almeno una delle misure
                                ' non trasversali

                                QueryTableCell = Nothing
                                GarroTixMeasure = Nothing

                                ' Same exact-type test as in the ADOMD branch, here for
                                ' QueryTableCell.
                                If Not (.GetUserData(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn) Is Nothing OrElse _
                                        Not .GetUserData(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)) Then

                                    QueryTableCell = DirectCast(.GetUserData(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)

                                End If

                                If Not QueryTableCell Is Nothing AndAlso Not QueryTableCell.ValueOriginal Is Nothing Then
                                    FoundCell = True
                                    GridColumnStyle = .GetCellStyle(Me.mvarGraph3DMouseRow, Me.mvarGraph3DMouseColumn)
                                End If

                            End With

                    End Select
                End If

            End With

        Catch ex As Exception
            ' Any failure during the lookup counts as a miss. The code below still runs and clears
            ' the secondary views.
            FoundCell = False
        End Try

        ' Runs on every click before the hit result is used, so clicking empty space or an
        ' unstyled cell leaves both secondary views empty.
        ClearAxisControls(True, True)

        If FoundCell AndAlso Not GridColumnStyle Is Nothing Then

            Dim TempABCAnalysisCells As New ABCAnalysisCells
            Dim StrAxisXBarTitle As String

            StrAxisXBarTitle = ""

            ' The segment is read from the grid cell's style name ("AStyle" to "FStyle"), not from
            ' the ABC cell itself, so it matches what the grid currently shows.
            StrCellStyleName = GridColumnStyle.Name
            Select Case StrCellStyleName
                Case "AStyle"

                    StrAxisXBarTitle = "A Segment"

                    ' Select Case True takes the first pressed button in this order: primary,
                    ' expected, found. The matching field is SegmentType, ExpectedSegmentType or
                    ' FoundSegmentType. If no button is pressed the list stays empty and nothing
                    ' is shown.
                    Select Case True
                        ' pulsanter primario
                        Case Me.RTBAnalysisABC.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.A Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsantesecondario
                        Case Me.RTBAnalysisABCExpected.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.A Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsanteterziario
                        Case Me.RTBAnalysisABCFound.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.A Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                    End Select

                ' Same filtering as segment A, on segment B.
                Case "BStyle"

                    StrAxisXBarTitle = "B Segment"

                    Select Case True
                        ' pulsanter primario
                        Case Me.RTBAnalysisABC.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.B Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsantesecondario
                        Case Me.RTBAnalysisABCExpected.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.B Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsanteterziario
                        Case Me.RTBAnalysisABCFound.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.B Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                    End Select

                ' Same filtering as segment A, on segment C.
                Case "CStyle"

                    StrAxisXBarTitle = "C Segment"

                    Select Case True
                        ' pulsanter primario
                        Case Me.RTBAnalysisABC.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.C Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsantesecondario
                        Case Me.RTBAnalysisABCExpected.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.C Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsanteterziario
                        Case Me.RTBAnalysisABCFound.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.C Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                    End Select

                ' Segments D, E and F are handled only under the expected and found buttons. With
                ' the primary button pressed, a D, E or F style collects no cells.
                Case "DStyle"

                    StrAxisXBarTitle = "D Segment"

                    Select Case True
                        ' pulsantesecondario
                        Case Me.RTBAnalysisABCExpected.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.D Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsanteterziario
                        Case Me.RTBAnalysisABCFound.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.D Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                    End Select

                ' Same as segment D, on segment E.
                Case "EStyle"

                    StrAxisXBarTitle = "E Segment"

                    Select Case True
                        ' pulsantesecondario
                        Case Me.RTBAnalysisABCExpected.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.E Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsanteterziario
                        Case Me.RTBAnalysisABCFound.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.E Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                    End Select

                ' Same as segment D, on segment F.
                Case "FStyle"

                    StrAxisXBarTitle = "F Segment"

                    Select Case True
                        ' pulsantesecondario
                        Case Me.RTBAnalysisABCExpected.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.ExpectedSegmentType = ABCSegmentTypeEnum.F Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                        ' pulsanteterziario
                        Case Me.RTBAnalysisABCFound.Pressed
                            For Each ABCAnalysisCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
                                If ABCAnalysisCell.FoundSegmentType = ABCSegmentTypeEnum.F Then
                                    TempABCAnalysisCells.Add(ABCAnalysisCell)
                                End If
                            Next
                    End Select

                ' An unrecognised style name leaves the list empty, so the secondary views stay
                ' cleared.
                Case Else
            End Select

            ' The secondary graph and grid are filled only when at least one cell matched, and
            ' both get the same cell list and title.
            If TempABCAnalysisCells.Count > 0 Then
                PrepareAxisXGraph(TempABCAnalysisCells, StrAxisXBarTitle)
                PrepareAxisXGrid(TempABCAnalysisCells, StrAxisXBarTitle)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the chart tooltip from the grid cell under the pointer. It uses the same
    ''' pixel-to-grid lookup as the click handler, but with local indices, so the stored click
    ''' position is not touched. It shows the ABC cell's caption, value, percentage and, for known
    ''' styles, the segment letter.
    ''' </summary>
    Private Sub ChartControl3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseMove
        Dim nXCoord As Integer
        Dim nYCoord As Integer
        Dim i As Integer
        Dim j As Integer
        Dim StrToolTipText As String
        Dim GridColumnStyle As C1.Win.C1FlexGrid.CellStyle
        Dim FoundCell As Boolean

        ' When tooltips are turned off globally, the text is cleared and no hit test is done.
        If GarroTix.CubePlayer.Viewer.FormMain.MainForm.ShowToolTip = False Then
            mvarChart3DTooltips.ToolTipText = ""
            Exit Sub
        End If

        FoundCell = False

        ' MicrosoftCellAdomd
        Dim AdomdCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
        Dim AdomdMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
        ' GarroTixQueryTableCell
        Dim QueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = Nothing
        Dim GarroTixMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing


        ' AnalysisCell
        Dim ABCAnalysisCell As ABCAnalysisCell

        StrToolTipText = ""
        nXCoord = -1
        nYCoord = -1
        i = 0
        j = 0
        GridColumnStyle = Nothing
        FoundCell = False

        Try

            With Me.ChartControl3D

                .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, nXCoord, nYCoord)

                If nXCoord >= 0 AndAlso nYCoord >= 0 Then

                    Select Case Me.QueryTableResult.DisplayMode
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.AdomdValues, _
                             GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.BothAdomdValuesAndGarroTixFormattedValues

                            ' Same offset arithmetic as the click handler: grid row =
                            ' FixedRowCount + X index, grid column = FixedColumnCount + Y index.
                            i += Me.QueryTableResult.FixedRowCount
                            j += Me.QueryTableResult.FixedColumnCount

                            i += nXCoord
                            j += nYCoord

                            With Me.GridQueryResults

                                ' se la casella e' coinvolta
                                ' in almeno una delle misure
                                ' non trasversali

                                AdomdCell = Nothing
                                AdomdMeasure = Nothing

                                ' Exact-type check on the ADOMD cell, as in the click handler.
                                If Not (.GetUserData(i, j) Is Nothing OrElse _
                                        Not .GetUserData(i, j).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then

                                    AdomdCell = DirectCast(.GetUserData(i, j), Microsoft.AnalysisServices.AdomdClient.Cell)

                                End If

                                If Not AdomdCell Is Nothing AndAlso Not AdomdCell.Value Is Nothing Then
                                    FoundCell = True
                                    GridColumnStyle = .GetCellStyle(i, j)
                                End If

                            End With

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.GarroTixOriginalValues

                            i += Me.QueryTableResult.FixedRowCount
                            j += Me.QueryTableResult.FixedColumnCount

                            i += nXCoord
                            j += nYCoord

                            With Me.GridQueryResults

                                ' se la casella e' coinvolta
                                ' in almeno una delle misure
                                ' non trasversali

                                QueryTableCell = Nothing
                                GarroTixMeasure = Nothing

                                ' Exact-type check on QueryTableCell, as in the click handler.
                                If Not (.GetUserData(i, j) Is Nothing OrElse _
                                        Not .GetUserData(i, j).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)) Then

                                    QueryTableCell = DirectCast(.GetUserData(i, j), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)

                                End If

                                If Not QueryTableCell Is Nothing AndAlso Not QueryTableCell.ValueOriginal Is Nothing Then
                                    FoundCell = True
                                    GridColumnStyle = .GetCellStyle(i, j)
                                End If

                            End With

                    End Select
                End If

            End With

            ' When no filled, styled cell is under the pointer, the tooltip is cleared and the
            ' method leaves before the change check at the end.
            If FoundCell AndAlso Not GridColumnStyle Is Nothing Then

                ' The lookup is skipped when there is no measure or it has no cells. The tooltip
                ' then ends up empty.
                If Not (Me.ABCAnalysisMeasure Is Nothing OrElse Me.ABCAnalysisMeasure.ABCAnalysisCells.Count <= 0) Then

                    ' ABCAnalysisCells is indexed here with grid coordinates, fixed rows and
                    ' columns included, not with the chart's zero-based data index.
                    ABCAnalysisCell = Me.ABCAnalysisMeasure.ABCAnalysisCells(i, j)

                    If Not ABCAnalysisCell Is Nothing Then

                        ' The lines are joined with CrLf, and the padding in each label lines up
                        ' the colons in the tooltip.
                        StrToolTipText = StrToolTipText & "Caption       : " & ABCAnalysisCell.Caption & ControlChars.CrLf
                        StrToolTipText = StrToolTipText & "Value          : " & ABCAnalysisCell.FormattedValue & ControlChars.CrLf
                        StrToolTipText = StrToolTipText & "Percentage  : " & ABCAnalysisCell.FormattedPercentage

                        ' The segment line is added only for the six known style names. Any other
                        ' style shows caption, value and percentage only.
                        Select Case GridColumnStyle.Name
                            Case "AStyle"
                                StrToolTipText = StrToolTipText & ControlChars.CrLf
                                StrToolTipText = StrToolTipText & "Segment     : A"
                            Case "BStyle"
                                StrToolTipText = StrToolTipText & ControlChars.CrLf
                                StrToolTipText = StrToolTipText & "Segment     : B"
                            Case "CStyle"
                                StrToolTipText = StrToolTipText & ControlChars.CrLf
                                StrToolTipText = StrToolTipText & "Segment     : C"
                            Case "DStyle"
                                StrToolTipText = StrToolTipText & ControlChars.CrLf
                                StrToolTipText = StrToolTipText & "Segment     : D"
                            Case "EStyle"
                                StrToolTipText = StrToolTipText & ControlChars.CrLf
                                StrToolTipText = StrToolTipText & "Segment     : E"
                            Case "FStyle"
                                StrToolTipText = StrToolTipText & ControlChars.CrLf
                                StrToolTipText = StrToolTipText & "Segment     : F"
                            Case Else
                        End Select

                    End If

                End If

            Else
                mvarChart3DTooltips.ToolTipText = ""
                Exit Sub
            End If

        Catch ex As Exception

        End Try

        ' The tooltip is reassigned only when the text changes, so moving within one bar does not
        ' reset it on every mouse move. Errors are swallowed above, so any text built before a
        ' failure is still shown.
        If Not StrToolTipText = mvarChart3DTooltips.ToolTipText Then
            mvarChart3DTooltips.ToolTipText = StrToolTipText
        End If
    End Sub
#End Region

End Class
End Namespace
