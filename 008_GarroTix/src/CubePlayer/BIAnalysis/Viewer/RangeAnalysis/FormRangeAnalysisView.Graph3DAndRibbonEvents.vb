' Handles user actions on the range analysis form. Users can edit the selected range, sort the
' query results by clicking a measure header, open a range from the results grid or the 3D chart,
' see chart tooltips, and rebuild the analysis when ribbon toggles change the segment counts or
' the balance parameter. A click on the grid or the chart calls ClearAxisControls. If the click
' found a range with rows, it then calls PrepareAxisXGrid and PrepareAxisXGraph. Chart columns map
' onto the current measure's selected, non-empty ranges in collection order. Chart rows map onto
' RangeMeasures in reverse order. The ribbon handlers do nothing while mvarFirstPass is True.
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports CubePlayer.BIAnalysis.Viewer.KPIAnalysis.FormFactor
Imports C1.C1Excel
Imports CubePlayer.BIAnalysis.Viewer.CoreUnstructured
Imports System.Xml.XPath
Imports CubePlayer.BIAnalysis.Viewer.KPIAnalysis

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Range Analysis Control Events"

    ''' <summary>
    ''' Writes the editor fields back into the Range stored as UserData on the current GridRange
    ''' row, then refreshes that row. Any exception is caught and discarded, so the user gets no
    ''' message for a failure after validation.
    ''' </summary>
    Private Sub OnButtonApplyRange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApplyRange.Click
        Try
            ' Reads as "UserData is not Nothing and is exactly a Range". A row with no UserData,
            ' or with another type, falls through and nothing happens.
            If Not ((CType(GridRange.Rows(GridRange.Row), C1.Win.C1FlexGrid.Row).UserData Is Nothing) OrElse Not (CType(GridRange.Rows(GridRange.Row), C1.Win.C1FlexGrid.Row).UserData.GetType() Is GetType(Range))) Then
                Dim RangeFine As Range = Nothing
                Dim k As Integer, NewMessage As String = ""

                ' This check runs before anything is written, so a rejected edit leaves the range
                ' untouched. Equal limits pass. An empty or non-numeric value is reported before
                ' CDbl runs.
                If Not IsNumeric(C1MinimumValue.Value) OrElse Not IsNumeric(C1MaximumValue.Value) Then
                    MessageBox.Show(Me, "Please enter both a minimum and a maximum value.", "Range Violation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                ' Compares the two values as Double, so for example 10 and 9.5 are rejected while
                ' 10 and 10 are accepted.
                If CDbl(C1MaximumValue.Value) < CDbl(C1MinimumValue.Value) Then
                    NewMessage = ""
                    NewMessage = "In the selected range " & vbCrLf
                    NewMessage = NewMessage & "Maximum value is less then mimimum value." & vbCrLf
                    NewMessage = NewMessage & "Please enter correct values (Maximum>Minimum)"
                    MessageBox.Show(Me, NewMessage, "Range Violation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                ' The type test above ensures this DirectCast succeeds. From here on the range
                ' object held by the grid row is changed in place.
                RangeFine = DirectCast(CType(GridRange.Rows(GridRange.Row), C1.Win.C1FlexGrid.Row).UserData, Range)

                RangeFine.Name = txtGroupName.Text.Trim
                RangeFine.Style.Font = TextBoxMinimumFontHeader.Font
                RangeFine.Style.BackColor = TextBoxMinimumBackColorHeader.BackColor
                ' The chosen fore color is kept in the BackColor of the fore-color text box (see
                ' OnLabelSelectMinimumForeColorHeader), which is why BackColor is read here rather
                ' than ForeColor.
                RangeFine.Style.ForeColor = TextBoxMinimumForeColorHeader.BackColor
                ' LowValue and HighValue take the raw control values, not the Double conversions
                ' used in the check above.
                RangeFine.LowValue = C1MinimumValue.Value
                RangeFine.HighValue = C1MaximumValue.Value

                ' Redraw is turned off so the three cell updates and every column resize paint
                ' once, when Redraw is set back to True.
                With GridRange
                    .Redraw = False
                    'Set Grid Adattamento Colonne
                    .Item(GridRange.Row, 1) = RangeFine.LowValue
                    .Item(GridRange.Row, 3) = RangeFine.HighValue
                    .Item(GridRange.Row, 2) = RangeFine.IsSelected
                    ' Resizes every column, fixed ones included, so the new limit values are not
                    ' clipped.
                    For k = 0 To .Cols.Count - 1
                        .AutoSizeCol(k)
                    Next
                    .Redraw = True
                End With

                ' Gives the same group name to every range of the current measure, not only the
                ' edited one. This loop reuses RangeFine, so after it the variable no longer
                ' refers to the edited range.
                For Each RangeFine In Me.RangeMeasure.Ranges
                    RangeFine.Name = txtGroupName.Text.Trim
                Next

            End If

        Catch Ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The dialog opens on the current header font. Any result other than Cancel copies the chosen
    ''' font into the preview text box, which is where OnButtonApplyRange reads it.
    ''' </summary>
    Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectFont.Click
        DialogSelectFont.Font = TextBoxMinimumFontHeader.Font
        If DialogSelectFont.ShowDialog() <> DialogResult.Cancel Then
            ' Shows the family name as text, while the Font property holds the full font including
            ' size and style.
            TextBoxMinimumFontHeader.Text = DialogSelectFont.Font.FontFamily.Name
            TextBoxMinimumFontHeader.Font = DialogSelectFont.Font
        End If
    End Sub
    ''' <summary>
    ''' The preview text box's BackColor is the stored back color. The dialog opens on it, and the
    ''' value changes only when the user presses OK.
    ''' </summary>
    Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumBackColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then TextBoxMinimumBackColorHeader.BackColor = DialogSelectColor.Color
    End Sub
    ''' <summary>
    ''' Stores the chosen fore color in the BackColor of its preview text box, so the user sees a
    ''' swatch instead of coloured text.
    ''' </summary>
    Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumForeColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then TextBoxMinimumForeColorHeader.BackColor = DialogSelectColor.Color
    End Sub

#End Region
#Region "Grid Events"

    ''' <summary>
    ''' A click on header row 0 sorts RangeRows by the measure under that column. A click on a data
    ''' row picks the Range stored in that row's UserData. The grid used is GridQueryResults, the
    ''' same control as the sender.
    ''' </summary>
    Private Sub OnGridQueryResultsMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults.MouseUp
        Dim bIdentified As Boolean
        bIdentified = False
        Dim gGrid As C1.Win.C1FlexGrid.C1FlexGrid, rRangeFound As Range = Nothing
        Dim ir As Integer = -1, ic As Integer = -1
        Dim LastSortMode As QueryContext.SortModeEnum
        gGrid = sender

        If gGrid Is Nothing Then Exit Sub

        'Return the hit point coords
        ir = gGrid.MouseRow
        ic = gGrid.MouseCol

        ' A negative MouseRow or MouseCol means the click was outside any cell, so nothing is
        ' cleared or redrawn.
        If ir < 0 Then Return
        If Not (ic >= 0) Then Return

        ' This local variable hides the form's RangeMeasure property inside this method. Every
        ' Me.RangeMeasure elsewhere still refers to the form member.
        Dim RangeMeasure As RangeMeasure = Nothing
        Try
            With GridQueryResults
                Select Case ir
                    Case 0
                        ' Column 0 and an empty RangeRows are ignored. Only columns whose UserData
                        ' is a QueryMeasure can be sorted, and the lookup in RangeMeasures uses
                        ' its MeasureName.
                        If ic > 0 AndAlso Me.RangeRows.Count > 0 Then
                            If (Not CType(.Cols(ic), C1.Win.C1FlexGrid.Column).UserData Is Nothing) AndAlso CType(.Cols(ic), C1.Win.C1FlexGrid.Column).UserData.GetType() Is GetType(QueryContext.QueryMeasure) Then
                                RangeMeasure = Me.RangeMeasures(CType(CType(.Cols(ic), C1.Win.C1FlexGrid.Column).UserData, QueryContext.QueryMeasure).MeasureName)
                                If Not RangeMeasure Is Nothing Then
                                    'Try to Resort Data
                                    If Me.RangeRows.LastSortedCol = ic Then
                                        If mvarSortMode = QueryContext.SortModeEnum.Desc Then
                                            mvarSortMode = QueryContext.SortModeEnum.Asc
                                        Else
                                            mvarSortMode = QueryContext.SortModeEnum.Desc
                                        End If
                                    Else
                                        mvarSortMode = QueryContext.SortModeEnum.Asc
                                    End If
                                    Me.RangeRows.LastSortedCol = ic
                                    Select Case mvarSortMode
                                        Case QueryContext.SortModeEnum.Asc
                                            Me.RangeRows.Sort(New RangRowGenericComparerAsc(RangeMeasure))
                                            ' When column 0 is visible, the whole analysis is
                                            ' re-run through OnRBRun, and Exit Sub skips the axis
                                            ' refresh below. Otherwise only
                                            ' PrepareRangeAnalysisGrid rebuilds the grid from the
                                            ' sorted rows.
                                            If CType(.Cols(0), C1.Win.C1FlexGrid.Column).Visible Then
                                                OnRBRun(Nothing, EventArgs.Empty)
                                                Exit Sub
                                            Else
                                                Me.PrepareRangeAnalysisGrid()
                                            End If

                                        Case QueryContext.SortModeEnum.Desc
                                            Me.RangeRows.Sort(New RangRowGenericComparerDesc(RangeMeasure))
                                            If CType(.Cols(0), C1.Win.C1FlexGrid.Column).Visible Then
                                                OnRBRun(Nothing, EventArgs.Empty)
                                                Exit Sub
                                            Else
                                                Me.PrepareRangeAnalysisGrid()
                                            End If

                                    End Select
                                End If
                            End If
                        End If
                    Case Is > 0

                        ' The row's UserData must be exactly a Range. Rows carrying any other
                        ' object leave rRangeFound as Nothing.
                        If (Not CType(.Rows(ir), C1.Win.C1FlexGrid.Row).UserData Is Nothing) AndAlso CType(.Rows(ir), C1.Win.C1FlexGrid.Row).UserData.GetType() Is GetType(Range) Then
                            rRangeFound = CType(CType(.Rows(ir), C1.Win.C1FlexGrid.Row).UserData, Range)
                        End If
                End Select
            End With
        Catch Ex As Exception

        End Try

        ' Runs after every hit that reaches this point, including a header sort that did not exit.
        ' In that case no range is found, so the axis controls are only cleared.
        ClearAxisControls(True, True)
        If Not rRangeFound Is Nothing AndAlso rRangeFound.RangeRows.Count > 0 Then
            ' The text in column 0 of the clicked row is passed as the caption for the detail grid
            ' and graph.
            PrepareAxisXGrid(rRangeFound, GridQueryResults(ir, 0))
            PrepareAxisXGraph(rRangeFound, GridQueryResults(ir, 0))
        End If

    End Sub
    ''' <summary>
    ''' Resets ChartControl3D to a titled, empty surface. Each axis shows value labels, the header
    ''' lists the measures, and the data grid is cut down to a single cell holding 0 until real data
    ''' is loaded.
    ''' </summary>
    Private Sub PrepareGraph3D()
        'Pulisce i Grafici e l'Header

        Try
            With ChartControl3D
                ' Repaint is off while axes, header, shading and data are changed, and is turned
                ' back on at the end, so the chart redraws once.
                .Repaint = False
                .ChartArea.AxisX.Visible = True
                .ChartArea.AxisY.Visible = True
                .ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels

                .ChartArea.AxisY.AnnoRotated = True

                Dim RowDescription As String = "", ColumnDescription As String = ""
                Dim i As Integer

                If Not QueryTableResult.CPRowQueryHierarchies Is Nothing AndAlso QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                    For i = 0 To QueryTableResult.CPRowQueryHierarchies.Count - 1
                        If Not QueryTableResult.CPRowQueryHierarchies(i).IsMeasureHierarchy Then
                            If RowDescription <> "" Then RowDescription += "|"
                            RowDescription += CType(QueryTableResult.CPRowQueryHierarchies(i), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseOlapElement).Caption
                        End If
                    Next i
                End If

                If Not QueryTableResult.CPColumnQueryHierarchies Is Nothing AndAlso QueryTableResult.CPColumnQueryHierarchies.Count > 0 Then
                    For i = 0 To QueryTableResult.CPColumnQueryHierarchies.Count - 1
                        If Not QueryTableResult.CPColumnQueryHierarchies(i).IsMeasureHierarchy Then
                            If RowDescription <> "" Then RowDescription += "|"
                            RowDescription += CType(QueryTableResult.CPColumnQueryHierarchies(i), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseOlapElement).Caption
                        End If
                    Next i
                End If

                ' Joins the measure captions with "|". For measures Sales and Cost this gives the
                ' Y-axis title "Sales|Cost" and the header "Range Analysis : Sales,Cost".
                If RangeMeasures.Count > 0 Then
                    For Each QueryMeasure As RangeMeasure In Me.RangeMeasures
                        If ColumnDescription <> "" Then ColumnDescription += "|"
                        ColumnDescription += QueryMeasure.Caption
                    Next
                End If

                .ChartArea.AxisX.Title = "Ranges"

                .ChartArea.AxisY.Title = ColumnDescription

                With .ChartArea.AxisZ
                    .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                End With

                With .Header
                    .Text = "Range Analysis : " + Replace(ColumnDescription, "|", ",")
                End With

                With .ChartGroups.Group0
                    .Elevation.MeshTopColor = Color.Gainsboro
                    .Elevation.IsShaded = True
                    .Elevation.IsMeshed = True
                    ' Partial transparency on the shaded, meshed surface, with MeshTopColor set to
                    ' Gainsboro above.
                    .Elevation.Transparency = 200
                End With

                With .ChartGroups.Group0.Bar
                    ' Clears the bar colours and sets single row and column formats, so no colour
                    ' or format from an earlier run is carried over.
                    .Colors.Clear()
                    .RowFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
                    .ColumnFormat = C1.Win.C1Chart3D.BarFormatEnum.Single
                End With

                ' A 1×1 grid starting at origin 0 with step 1 gives the chart a valid data set
                ' that holds one zero value.
                With CType(.ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid)
                    .RowCount = 1
                    .ColumnCount = 1
                    .RowOrigin = 0
                    .ColumnOrigin = 0
                    .RowDelta = 1
                    .ColumnDelta = 1
                    .Item(0, 0) = 0
                End With

                .Repaint = True
            End With

        Catch Ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Turns a click on the 3D chart into a range and shows that range's detail grid and graph. The
    ''' axis controls are cleared even when the click hits no range.
    ''' </summary>
    Private Sub ChartControl3D_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseDown
        Dim bIdentified As Boolean = False
        Dim RangeInCorso As Range = Nothing
        Dim ir As Integer = -1, ic As Integer = -1

        Try
            With ChartControl3D
                ' CoordToDataIndex fills ic (data column) and ir (data row) from the pixel
                ' position. They stay -1 when the point is not on the data, and the check below
                ' then skips the search.
                .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, ic, ir)

                Dim i As Integer = 0

                If ic >= 0 AndAlso ir >= 0 Then
                    If Not Me.RangeMeasure Is Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then
                        ' Chart columns count only ranges that are selected and have rows. With
                        ' ranges A (selected, rows), B (not selected) and C (selected, rows), ic =
                        ' 1 selects C because B is not counted.
                        For Each _Range As Range In Me.RangeMeasure.Ranges
                            If _Range.IsSelected AndAlso _Range.RangeRows.Count > 0 Then
                                If i = ic Then
                                    bIdentified = True
                                    RangeInCorso = _Range
                                    Exit For
                                End If
                                i += 1
                            End If
                        Next

                    End If
                End If
            End With

        Catch Ex As Exception

        End Try

        ClearAxisControls(True, True)
        If bIdentified AndAlso Not RangeInCorso Is Nothing AndAlso RangeInCorso.RangeRows.Count > 0 Then
            ' The range's own Caption titles the detail views, where the grid click uses the row's
            ' column-0 text.
            PrepareAxisXGrid(RangeInCorso, RangeInCorso.Caption)
            PrepareAxisXGraph(RangeInCorso, RangeInCorso.Caption)
        End If

    End Sub
    ''' <summary>
    ''' Builds a multi-line tooltip for the chart cell under the pointer, using the same
    ''' column-to-range mapping as ChartControl3D_MouseDown. It runs only when the main form's
    ''' ShowToolTip flag is on and clears the tooltip otherwise.
    ''' </summary>
    Private Sub ChartControl3D_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartControl3D.MouseMove
        If GarroTix.CubePlayer.Viewer.FormMain.MainForm.ShowToolTip Then
            Dim Identified As Boolean = False
            Dim tooltipString As String = ""

            Dim RangeInCorso As Range = Nothing
            Dim ir As Integer = -1, ic As Integer = -1

            Try
                With ChartControl3D
                    .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, ic, ir)

                    Dim i As Integer = 0

                    If ic >= 0 AndAlso ir >= 0 Then
                        If Not Me.RangeMeasure Is Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then
                            For Each _Range As Range In Me.RangeMeasure.Ranges
                                If _Range.IsSelected AndAlso _Range.RangeRows.Count > 0 Then
                                    If i = ic Then
                                        Identified = True
                                        RangeInCorso = _Range
                                        Exit For
                                    End If
                                    i += 1
                                End If
                            Next
                        End If
                    End If
                End With

                If Identified AndAlso Not RangeInCorso Is Nothing AndAlso RangeInCorso.RangeRows.Count > 0 Then
                    tooltipString += "Name     : " + RangeInCorso.Caption + vbCrLf
                    tooltipString += "Rows     : " + RangeInCorso.RangeRows.Count.ToString() + vbCrLf
                    tooltipString += "From      : " + RangeInCorso.FormatedLowValue() + vbCrLf
                    tooltipString += "To         : " + RangeInCorso.FormatedHighValue() + vbCrLf
                    ' Chart rows run in reverse order to RangeMeasures. With three measures, ir =
                    ' 0 gives index 2 (the last measure) and ir = 2 gives index 0.
                    Dim rflagMeasure As RangeMeasure = Me.RangeMeasures(Me.RangeMeasures.Count - 1 - ir)
                    If Not rflagMeasure Is Nothing Then
                        tooltipString += "Measure : " + rflagMeasure.Caption + vbCrLf
                    End If
                    ' Reads the plotted value at (ic, ir) and formats it with 2 decimals, a
                    ' leading zero, no parentheses for negatives, and digit grouping.
                    tooltipString += "Value     : " + FormatNumber(DirectCast(ChartControl3D.ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid).Item(ic, ir), 2, TriState.True, TriState.False, TriState.True)
                Else
                    ' Clears the tooltip and exits when the pointer is not over a listed range, so
                    ' the old text does not stay.
                    mvarChart3DTooltips.ToolTipText = ""
                    Exit Sub
                End If
            Catch Ex As Exception

            End Try

            ' The tooltip is assigned only when its text changes, so moving within one cell does
            ' not reset it on every mouse event.
            If tooltipString <> mvarChart3DTooltips.ToolTipText Then
                mvarChart3DTooltips.ToolTipText = tooltipString
            End If
        Else
            mvarChart3DTooltips.ToolTipText = ""
        End If

    End Sub
    ''' <summary>
    ''' Handles the five low-segment toggles (5 to 25). Select Case True takes the first pressed
    ''' button in listed order. If none is pressed, nothing happens.
    ''' </summary>
    Private Sub OnLowSegmentsPressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RTBLASegments_5.PressedChanged, RTBLASegments_10.PressedChanged, RTBLASegments_15.PressedChanged, RTBLASegments_20.PressedChanged, RTBLASegments_25.PressedChanged
        If mvarFirstPass Then Exit Sub
        Dim PressedChanged As Boolean = False
        Dim NewSegmentValue As Integer = 5

        Select Case True
            Case RTBLASegments_5.Pressed
                PressedChanged = True
                NewSegmentValue = 5
            Case RTBLASegments_10.Pressed
                PressedChanged = True
                NewSegmentValue = 10
            Case RTBLASegments_15.Pressed
                PressedChanged = True
                NewSegmentValue = 15
            Case RTBLASegments_20.Pressed
                PressedChanged = True
                NewSegmentValue = 20
            Case RTBLASegments_25.Pressed
                PressedChanged = True
                NewSegmentValue = 25
        End Select

        If PressedChanged Then
            If Not Me.RangeMeasure Is Nothing Then
                ' The new count is not passed on. It only decides whether to rebuild: a rebuild
                ' happens when the count differs from the current measure's LowSegments, or when
                ' no RangeMeasure exists yet.
                If Me.RangeMeasure.LowSegments <> NewSegmentValue Then
                    InitialiseRangeAnalysis(False)
                End If
            Else
                InitialiseRangeAnalysis(False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Does the same for the high-segment toggles, compared against HighSegments. With no button
    ''' pressed, it does nothing.
    ''' </summary>
    Private Sub OnHighSegmentsPressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RTBHASegments_5.PressedChanged, RTBHASegments_10.PressedChanged, RTBHASegments_15.PressedChanged, RTBHASegments_20.PressedChanged, RTBHASegments_25.PressedChanged
        If mvarFirstPass Then Exit Sub
        Dim PressedChanged As Boolean = False
        Dim NewSegmentValue As Integer = 5

        Select Case True
            Case RTBHASegments_5.Pressed
                PressedChanged = True
                NewSegmentValue = 5
            Case RTBHASegments_10.Pressed
                PressedChanged = True
                NewSegmentValue = 10
            Case RTBHASegments_15.Pressed
                PressedChanged = True
                NewSegmentValue = 15
            Case RTBHASegments_20.Pressed
                PressedChanged = True
                NewSegmentValue = 20
            Case RTBHASegments_25.Pressed
                PressedChanged = True
                NewSegmentValue = 25
        End Select

        If PressedChanged Then
            If Not Me.RangeMeasure Is Nothing Then
                If Me.RangeMeasure.HighSegments <> NewSegmentValue Then
                    InitialiseRangeAnalysis(False)
                End If
            Else
                InitialiseRangeAnalysis(False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Maps the fourteen balance toggles to a BalanceValueTypeEnum member. Select Case True takes
    ''' the first pressed button in the order listed.
    ''' </summary>
    Private Sub OnParametersChanged(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) _
                                    Handles RBParameters_Mean.PressedChanged, RBParameters_Median.PressedChanged, RBParameters_0315_Average.PressedChanged, RBParameters_1685_Average.PressedChanged, RBParameters_005_Average.PressedChanged, RBParameters_195Average.PressedChanged, RBParameters_Average_STdDev.PressedChanged, RBParameters_Average_And_StdDev.PressedChanged, RBParameters_Average_3_StdDev.PressedChanged, RBParameters_Average_And_3_StdDev.PressedChanged, RBParameters_20_Maximum.PressedChanged, RBParameters_40_Maximum.PressedChanged, RBParameters_60_Maximum.PressedChanged, RBParameters_80_Maximum.PressedChanged
        If mvarFirstPass Then Exit Sub
        Dim PressedChanged As Boolean = False
        Dim NewValue As RangeMeasure.BalanceValueTypeEnum = RangeMeasure.BalanceValueTypeEnum.Mean

        Select Case True
            Case RBParameters_Mean.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Mean
                PressedChanged = True
            Case RBParameters_Median.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Median
                PressedChanged = True
            Case RBParameters_0315_Average.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Average_68_LOW
                PressedChanged = True
            Case RBParameters_1685_Average.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Average_68_HIGH
                PressedChanged = True
            Case RBParameters_005_Average.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Average_95_LOW
                PressedChanged = True
            Case RBParameters_195Average.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Average_95_HIGH
                PressedChanged = True
            Case RBParameters_Average_STdDev.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.StdDev_1_LOW
                PressedChanged = True
            Case RBParameters_Average_And_StdDev.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.StdDev_1_HIGH
                PressedChanged = True
            Case RBParameters_Average_3_StdDev.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.StdDev_3_LOW
                PressedChanged = True
            Case RBParameters_Average_And_3_StdDev.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.StdDev_3_HIGH
                PressedChanged = True
            Case RBParameters_20_Maximum.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Max_20
                PressedChanged = True
            Case RBParameters_40_Maximum.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Max_40
                PressedChanged = True
            Case RBParameters_60_Maximum.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Max_60
                PressedChanged = True
            Case RBParameters_80_Maximum.Pressed
                NewValue = RangeMeasure.BalanceValueTypeEnum.Max_80
                PressedChanged = True
        End Select

        If PressedChanged Then
            If Not Me.RangeMeasure Is Nothing Then
                ' The analysis is rebuilt only when the chosen type differs from the measure's
                ' current BalanceValueType, or when there is no RangeMeasure. Pressing the active
                ' button again triggers no rebuild.
                If Me.RangeMeasure.BalanceValueType <> NewValue Then
                    InitialiseRangeAnalysis(False)
                End If
            Else
                InitialiseRangeAnalysis(False)
            End If
        End If

    End Sub

#End Region
#Region "Grid Utility"

#End Region

End Class
End Namespace
