' Builds the chart series (QueryGraph2DAllMember objects) for a query result from the cells
' already laid out in a C1FlexGrid, reading each cell's Cell user data rather than walking the
' cellset again. PrepareGraphDataFast makes one series per numeric measure and fills its data
' array from the grid, oriented by MeasuresAxisPosition. It then adds an "all measures" series and
' a pair series built from the first two usable measures. PrepareGraphSomeMeasuresFastBig reaches
' the same three kinds of series through the PrepareGraph2d*Fast helpers. Both rebuild
' QueryGraph2DAllMembers from scratch on each call and give up early unless the cellset has one or
' two axes.
Imports System.Data.OleDb
Imports GarroTix.Utility
Imports GarroTix.Connectors.OlapControlBase
Imports GarroTix.Connectors.MSOlap80.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SuperDimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SolutionTranslator
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubesPlayer
Imports C1.Win.C1FlexGrid
Imports System.Collections.Generic
Imports GarroTix.Common.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MeasureMenuForGrid
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        'for QueryTableResult

        Friend Sub PrepareGraphDataFast(ByRef MyGridControl As C1FlexGrid)
            Dim col As Integer
            Dim row As Integer
            Dim RowCount2, ColCount2 As Integer
            Dim MyArrayOfDouble As System.Array
            Dim FoundFirst As Boolean
            Dim FirstR As Integer
            Dim FirstC As Integer
            Dim curcount As Integer
            Dim i As Integer
            Dim tmpQueryMeasure As QueryMeasure

            ' The list is cleared on every call, so series from an earlier grid layout never mix
            ' with the ones built here.
            If Not Me.QueryGraph2DAllMembers Is Nothing Then
                Me.QueryGraph2DAllMembers.Clear()
            End If
            ' Only 1- or 2-axis cellsets are graphed; any other axis count returns with the series
            ' list left empty.
            If CellSet.Axes.Count = 1 Or CellSet.Axes.Count = 2 Then

            Else
                Return
            End If

            'find measures and create QueryGraph2DAllMembers
            If Me.MeasureNotSpecified Then

                ' Both branches of the MeasureNotSpecified test build the same set of series: one
                ' per numeric measure, in QueryMeasures order. Non-numeric measures get no series,
                ' and an empty or missing QueryMeasures yields none.
                If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then

                    Dim tmpStr As String
                    Dim LastQueryGraph2DAllMember As QueryGraph2DAllMember
                    For Each tmpQueryMeasure In Me.QueryMeasures

                        If tmpQueryMeasure.IsNumeric Then
                            tmpStr = tmpQueryMeasure.MeasureCaption

                            ' The series is named by the measure caption, and that name is later
                            ' compared with each grid cell's measure caption, so two measures
                            ' sharing a caption would feed the same series.
                            LastQueryGraph2DAllMember = _
                            New QueryGraph2DAllMember(tmpStr)
                            LastQueryGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures
                            LastQueryGraph2DAllMember.MeasureFormat = tmpQueryMeasure.FormatStringOriginal
                            LastQueryGraph2DAllMember.MeasureFormatToUse = tmpQueryMeasure.FormatStringToUse
                            LastQueryGraph2DAllMember.IsAllMeasure = False
                            CopyIsItProperties(LastQueryGraph2DAllMember)

                            ' FillQueryGraphMember_ReferenceLine returns the member, which is
                            ' reassigned before it is added.
                            LastQueryGraph2DAllMember = FillQueryGraphMember_ReferenceLine(LastQueryGraph2DAllMember)
                            Me.QueryGraph2DAllMembers.Add(LastQueryGraph2DAllMember, True)
                        End If
                    Next

                End If

            Else

                If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then


                    Dim tmpStr As String
                    Dim LastQueryGraph2DAllMember As QueryGraph2DAllMember
                    For Each tmpQueryMeasure In Me.QueryMeasures

                        If tmpQueryMeasure.IsNumeric Then
                            tmpStr = tmpQueryMeasure.MeasureCaption

                            LastQueryGraph2DAllMember = _
                            New QueryGraph2DAllMember(tmpStr)
                            LastQueryGraph2DAllMember.IsAllMeasure = False

                            LastQueryGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures
                            LastQueryGraph2DAllMember.MeasureFormat = tmpQueryMeasure.FormatStringOriginal
                            LastQueryGraph2DAllMember.MeasureFormatToUse = tmpQueryMeasure.FormatStringToUse
                            CopyIsItProperties(LastQueryGraph2DAllMember)
                            LastQueryGraph2DAllMember = FillQueryGraphMember_ReferenceLine(LastQueryGraph2DAllMember)
                            Me.QueryGraph2DAllMembers.Add(LastQueryGraph2DAllMember, True)
                        End If
                    Next

                End If
            End If
            ' With no numeric measures there is nothing to chart, so the method ends before
            ' touching the grid.
            If Me.QueryGraph2DAllMembers Is Nothing Then
                Return
            End If
            If Not Me.QueryGraph2DAllMembers.Count > 0 Then
                Return
            End If


            Dim tmpMyQueryGraph2DAllMember As QueryGraph2DAllMember

            ' MeasuresAxisPosition picks the orientation. With 0, each measure occupies grid
            ' columns; with 1, it occupies grid rows. Any other value skips data filling but still
            ' goes on to the all-measures and pair steps below.
            Select Case Me.MeasuresAxisPosition
                Case 0 'in first column- fixed area
                    ' FirstC ends up holding the first data row index and FirstR the first data
                    ' column index, whatever their names suggest.
                    FirstC = Me.mvarFixedRowCount
                    FirstR = Me.mvarFixedColumnCount
                    With MyGridControl
                        For Each tmpMyQueryGraph2DAllMember In Me.QueryGraph2DAllMembers

                            'find data
                            RowCount2 = 0
                            ColCount2 = 0
                            ' The counting pass scans data columns: it skips the fixed columns on
                            ' the left and mvarSumColumnCount total columns on the right. It
                            ' counts those whose cell in the first data row belongs to this
                            ' series' measure, which fixes how many columns the data array needs.
                            For col = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1
                                tmpQueryMeasure = Nothing
                                If Not .GetUserData(FirstC, col) Is Nothing Then
                                    If .GetUserData(FirstC, col).GetType Is GetType(Cell) Then
                                        tmpQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, FirstC, col)
                                    End If
                                End If
                                If Not tmpQueryMeasure Is Nothing Then
                                    If tmpQueryMeasure.MeasureCaption.Equals(tmpMyQueryGraph2DAllMember.GraphName) Then
                                        ColCount2 += 1
                                    End If
                                End If
                            Next
                            ' Example: 12 rows, 2 fixed, 1 sum row gives 12 - 1 - 2 = 9. That
                            ' equals the fill loop's rows 2 to 10 when Rows.Fixed matches
                            ' mvarFixedRowCount.
                            RowCount2 = .Rows.Count - Me.mvarSumRowCount - .Rows.Fixed
                            ' PrepareDataArray sizes the series data, which is read back as a
                            ' System.Array and written through SetValue with two indices.
                            tmpMyQueryGraph2DAllMember.PrepareDataArray(RowCount2, ColCount2)
                            MyArrayOfDouble = tmpMyQueryGraph2DAllMember.Data


                            Dim MyCell As Cell
                            RowCount2 = 0
                            ColCount2 = 0
                            For col = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1
                                MyCell = Nothing
                                tmpQueryMeasure = Nothing
                                ' Each column whose first-data-row measure matches becomes the
                                ' next series column. ColCount2 is incremented before use, so the
                                ' first matching column is written at index 1.
                                tmpQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, Me.mvarFixedRowCount, col)
                                If Not tmpQueryMeasure Is Nothing Then
                                    If tmpQueryMeasure.MeasureCaption.Equals(tmpMyQueryGraph2DAllMember.GraphName) _
                                     AndAlso tmpQueryMeasure.IsNumeric Then
                                        ColCount2 += 1
                                        RowCount2 = 0

                                        ' Every data row of a matching column is written.
                                        ' RowCount2 is also pre-incremented from 0 (first row at
                                        ' index 1), and each slot is zeroed first so that a failed
                                        ' read below leaves 0.
                                        For row = Me.mvarFixedRowCount To .Rows.Count - Me.mvarSumRowCount - 1
                                            RowCount2 += 1
                                            MyArrayOfDouble.SetValue(CType(0, Double), RowCount2, ColCount2)
                                            MyCell = Nothing

                                            If Not .GetUserData(row, col) Is Nothing Then
                                                If .GetUserData(row, col).GetType Is GetType(Cell) Then
                                                    MyCell = CType(.GetUserData(row, col), Cell)
                                                End If
                                            End If

                                            ' A missing Cell (MyCell is Nothing) or a value that
                                            ' cannot convert to Double throws here, and the
                                            ' exception is swallowed, leaving the zero. Values at
                                            ' or beyond plus or minus 1.0E+308 are also stored as
                                            ' 0, keeping near-infinite numbers out of the chart.
                                            Try
                                                If Not MyCell.Value Is Nothing Then
                                                    If CType(MyCell.Value, Double) <= -1.0E+308 Then
                                                        MyArrayOfDouble.SetValue(CType(0, Double), RowCount2, ColCount2)
                                                    ElseIf CType(MyCell.Value, Double) >= 1.0E+308 Then
                                                        MyArrayOfDouble.SetValue(CType(0, Double), RowCount2, ColCount2)
                                                    Else
                                                        MyArrayOfDouble.SetValue(CType(MyCell.Value, Double), RowCount2, ColCount2)
                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try

                                            ' Labels are gathered cell by cell with orientation 0,
                                            ' using the grid position of the value just stored.
                                            tmpMyQueryGraph2DAllMember.PrepareGraphLabels(MyGridControl, row, col, 0, Nothing, SelectedCube, Me.FixedColumnCount)

                                        Next row
                                    End If
                                End If

                            Next col

                            ' The filled array is handed back to the series only after all its
                            ' columns are done.
                            tmpMyQueryGraph2DAllMember.UpdateDataArray(MyArrayOfDouble)

                        Next
                    End With

                Case 1 'in first row- fixed area

                    FirstC = Me.mvarFixedRowCount
                    FirstR = Me.mvarFixedColumnCount

                    With MyGridControl
                        For Each tmpMyQueryGraph2DAllMember In Me.QueryGraph2DAllMembers

                            'find data 
                            RowCount2 = 0
                            ColCount2 = 0
                            ' The counting pass for orientation 1 scans data rows and counts those
                            ' whose cell in the first data column belongs to this measure. That
                            ' count is the number of array rows.
                            For row = Me.mvarFixedRowCount To .Rows.Count - Me.mvarSumRowCount - 1
                                tmpQueryMeasure = Nothing
                                If Not .GetUserData(row, FirstR) Is Nothing Then
                                    If .GetUserData(row, FirstR).GetType Is GetType(Cell) Then
                                        tmpQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, row, FirstR)
                                    End If
                                End If
                                If Not tmpQueryMeasure Is Nothing Then
                                    If tmpQueryMeasure.MeasureCaption.Equals(tmpMyQueryGraph2DAllMember.GraphName) Then
                                        RowCount2 += 1
                                    End If
                                End If
                            Next
                            ' Width is every data column. Example: 8 columns, 1 fixed, 1 sum
                            ' column gives 6, the same count the inner column loop walks.
                            ColCount2 = .Cols.Count - Me.mvarSumColumnCount - Me.mvarFixedColumnCount
                            tmpMyQueryGraph2DAllMember.PrepareDataArray(RowCount2, ColCount2)
                            MyArrayOfDouble = tmpMyQueryGraph2DAllMember.Data

                            Dim MyCell As Cell
                            RowCount2 = 0
                            ColCount2 = 0

                            ' Rows are scanned top to bottom; ColCount2 restarts at 0 for each
                            ' row, so every row's values start at column index 1.
                            For row = Me.mvarFixedRowCount To .Rows.Count - Me.mvarSumRowCount - 1
                                ColCount2 = 0
                                ' FoundFirst makes RowCount2 advance once per row that has at
                                ' least one matching cell, so rows of other measures leave no
                                ' empty array rows.
                                FoundFirst = False
                                For col = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1
                                    MyCell = Nothing

                                    tmpQueryMeasure = Nothing
                                    If Not .GetUserData(row, col) Is Nothing Then
                                        If .GetUserData(row, col).GetType Is GetType(Cell) Then
                                            MyCell = CType(.GetUserData(row, col), Cell)
                                        End If
                                    End If
                                    If Not MyCell Is Nothing Then
                                        tmpQueryMeasure = Me.GetFastQueryMeasure(MyGridControl, row, col)
                                    End If

                                    ' A cell is used only if it holds a Cell, resolves to a
                                    ' measure, has this series' caption and is numeric.
                                    If Not tmpQueryMeasure Is Nothing _
                                     AndAlso tmpQueryMeasure.MeasureCaption.Equals(tmpMyQueryGraph2DAllMember.GraphName) _
                                     AndAlso tmpQueryMeasure.IsNumeric Then

                                        If FoundFirst = False Then
                                            FoundFirst = True
                                            RowCount2 += 1
                                        End If
                                        ColCount2 += 1
                                        MyArrayOfDouble.SetValue(CType(0, Double), RowCount2, ColCount2)

                                        ' As in the column case, conversion failures are swallowed
                                        ' and extreme values become 0, so those slots stay at 0.
                                        Try
                                            If tmpQueryMeasure.IsNumeric AndAlso Not MyCell.Value Is Nothing Then
                                                If CType(MyCell.Value, Double) <= -1.0E+308 Then
                                                    MyArrayOfDouble.SetValue(CType(0, Double), RowCount2, ColCount2)
                                                ElseIf CType(MyCell.Value, Double) >= 1.0E+308 Then
                                                    MyArrayOfDouble.SetValue(CType(0, Double), RowCount2, ColCount2)
                                                Else
                                                    MyArrayOfDouble.SetValue(CType(MyCell.Value, Double), RowCount2, ColCount2)
                                                End If
                                            End If
                                        Catch ex As Exception

                                        End Try

                                        ' Labels use orientation 1 for the measures-in-rows
                                        ' layout.
                                        tmpMyQueryGraph2DAllMember.PrepareGraphLabels(MyGridControl, row, col, 1, Nothing, SelectedCube, Me.FixedColumnCount)

                                    Else
                                        ' The column scan stops at the first cell that does not
                                        ' match. Only the leading run of matching cells in a row
                                        ' is read, and a row whose first data cell is empty or
                                        ' belongs to another measure contributes nothing.
                                        Exit For
                                    End If
                                Next
                            Next

                            tmpMyQueryGraph2DAllMember.UpdateDataArray(MyArrayOfDouble)
                        Next
                    End With
            End Select

            ' The all-measures series is built from the grid by PrepareGraph2dAllFast and is kept
            ' only if that call leaves MyGraph2DAllMember set. It is flagged IsAllMeasure and
            ' appended after the per-measure series. Any exception here is ignored, so the
            ' per-measure series survive.
            Try

                If Me.QueryGraph2DAllMembers.Count > 0 Then
                    'add all measures
                    Dim MyGraph2DAllMember As QueryGraph2DAllMember = Nothing
                    Me.PrepareGraph2dAllFast(MyGridControl, MyGraph2DAllMember)
                    If Not MyGraph2DAllMember Is Nothing Then
                        MyGraph2DAllMember.IsAllMeasure = True
                        MyGraph2DAllMember.IsPairMeasure = False
                        MyGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures
                        CopyIsItProperties(MyGraph2DAllMember)
                        MyGraph2DAllMember = FillQueryGraphMember_ReferenceLine(MyGraph2DAllMember)
                        Me.QueryGraph2DAllMembers.Add(MyGraph2DAllMember, False)
                    End If
                End If

            Catch ex As Exception

            End Try

            ' The pair series combines the first two usable measures; errors anywhere in this
            ' block are swallowed and leave the series built so far.
            Try
                'find measures and create QueryGraph2DAllMembers
                If Me.QueryGraph2DAllMembers.Count > 0 Then

                    'find first two measure 
                    Dim FoundFirstMeasure As Boolean = False
                    ' Counts measures that are numeric and not failed; with fewer than two the
                    ' method returns without a pair series.
                    Dim Counter As Integer = 0
                    For Each tmpQueryMeasure In Me.QueryMeasures
                        If tmpQueryMeasure.IsNumeric AndAlso Not tmpQueryMeasure.IsFailedMeasure Then
                            Counter = Counter + 1
                        End If
                    Next
                    If Counter < 2 Then
                        Return
                    End If

                    ' tmpQueryMeasures keeps the numeric, non-failed measures in QueryMeasures
                    ' order; its first two items define the pair.
                    Dim tmpQueryMeasures As QueryMeasures
                    tmpQueryMeasures = New QueryMeasures()
                    Dim tmpQueryGraph2DAllMember As QueryGraph2DAllMember
                    tmpQueryGraph2DAllMember = Nothing


                    If Me.QueryMeasures.Count > 1 Then
                        For Each tmpQueryMeasure In Me.QueryMeasures
                            If Not tmpQueryMeasure.IsFailedMeasure AndAlso tmpQueryMeasure.IsNumeric Then
                                tmpQueryMeasures.Add(tmpQueryMeasure)
                            End If
                        Next
                    Else
                        Exit Sub
                    End If


                    ' Example: first two usable captions "Sales" and "Cost" give the name "P -
                    ' Sales,Cost".
                    tmpQueryGraph2DAllMember = New QueryGraph2DAllMember("P - " & tmpQueryMeasures.Item(0).MeasureCaption & "," & tmpQueryMeasures.Item(1).MeasureCaption)
                    Try
                        ' Only the first IsAllMeasure series is copied from (Exit For after it).
                        ' If the all-measures step produced none, the pair series keeps no data,
                        ' labels or groups but is still added below.
                        For Each tmpMyQueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            If tmpMyQueryGraph2DAllMember.IsAllMeasure Then
                                tmpQueryGraph2DAllMember.IQueryGraph2DStyle = tmpMyQueryGraph2DAllMember.IQueryGraph2DStyle
                                For i = 0 To tmpMyQueryGraph2DAllMember.LegendLabels.Count - 1
                                    tmpQueryGraph2DAllMember.LegendLabels.Add(tmpMyQueryGraph2DAllMember.LegendLabels.Item(i))
                                Next

                                For i = 0 To tmpMyQueryGraph2DAllMember.DataLabels.Count - 1
                                    tmpQueryGraph2DAllMember.DataLabels.Add(tmpMyQueryGraph2DAllMember.DataLabels.Item(i))
                                Next

                                For i = 0 To tmpMyQueryGraph2DAllMember.Groups.Count - 1
                                    tmpQueryGraph2DAllMember.Groups.Add(tmpMyQueryGraph2DAllMember.Groups.Item(i))
                                Next
                                For i = 0 To tmpMyQueryGraph2DAllMember.GroupSetters.Count - 1
                                    tmpQueryGraph2DAllMember.GroupSetters.Add(tmpMyQueryGraph2DAllMember.GroupSetters.Item(i))
                                Next

                                ' The pair series reuses the all-measures data array and labels
                                ' instead of reading the grid again.
                                tmpQueryGraph2DAllMember.UpdateDataArray(tmpMyQueryGraph2DAllMember.Data)

                                tmpQueryGraph2DAllMember.DoWeHaveAverage = tmpMyQueryGraph2DAllMember.DoWeHaveAverage

                                tmpQueryGraph2DAllMember.DoWeHaveMax = tmpMyQueryGraph2DAllMember.DoWeHaveMax
                                tmpQueryGraph2DAllMember.DoWeHaveMin = tmpMyQueryGraph2DAllMember.DoWeHaveMin
                                tmpQueryGraph2DAllMember.DoWeHaveTrends = tmpMyQueryGraph2DAllMember.DoWeHaveTrends
                                tmpQueryGraph2DAllMember.IsItScatter = Me.ScatterGraph
                                tmpQueryGraph2DAllMember.ForecastPeriod = tmpMyQueryGraph2DAllMember.ForecastPeriod
                                tmpQueryGraph2DAllMember.ForecastType = tmpMyQueryGraph2DAllMember.ForecastType
                                tmpQueryGraph2DAllMember = FillQueryGraphMember_ReferenceLine(tmpQueryGraph2DAllMember)

                                ' All three branches end the same way: QueryMeasuresInMDX holds
                                ' exactly the numeric measures of QueryMeasures, failed ones
                                ' included, unlike tmpQueryMeasures.
                                If tmpQueryGraph2DAllMember.QueryMeasuresInMDX Is Nothing Then
                                    tmpQueryGraph2DAllMember.QueryMeasuresInMDX = New QueryMeasures()
                                    For Each tmpQueryMeasure In Me.QueryMeasures
                                        If tmpQueryMeasure.IsNumeric Then
                                            tmpQueryGraph2DAllMember.QueryMeasuresInMDX.Add(tmpQueryMeasure)
                                        End If
                                    Next
                                ElseIf tmpQueryGraph2DAllMember.QueryMeasuresInMDX.Count < 1 Then
                                    For Each tmpQueryMeasure In Me.QueryMeasures
                                        If tmpQueryMeasure.IsNumeric Then
                                            tmpQueryGraph2DAllMember.QueryMeasuresInMDX.Add(tmpQueryMeasure)
                                        End If
                                    Next
                                Else

                                    tmpQueryGraph2DAllMember.QueryMeasuresInMDX.Clear()
                                    For Each tmpQueryMeasure In Me.QueryMeasures
                                        If tmpQueryMeasure.IsNumeric Then
                                            tmpQueryGraph2DAllMember.QueryMeasuresInMDX.Add(tmpQueryMeasure)
                                        End If
                                    Next
                                End If

                                Exit For
                            End If
                        Next
                        tmpQueryGraph2DAllMember.IsAllMeasure = False
                        tmpQueryGraph2DAllMember.IsPairMeasure = True

                        tmpQueryGraph2DAllMember.IsItScatter = Me.ScatterGraph
                        tmpQueryGraph2DAllMember.IsMeasureAsLabel = Me.MeasureAsLabel
                        tmpQueryGraph2DAllMember.Measure1Format = tmpQueryMeasures.Item(0).FormatStringOriginal
                        tmpQueryGraph2DAllMember.Measure2Format = tmpQueryMeasures.Item(1).FormatStringOriginal
                        tmpQueryGraph2DAllMember.Measure1UniqueName = tmpQueryMeasures.Item(0).MeasureName
                        tmpQueryGraph2DAllMember.Measure2UniqueName = tmpQueryMeasures.Item(1).MeasureName
                        ' PairMeasureNames joins the two captions with "||||", for example
                        ' "Sales||||Cost".
                        tmpQueryGraph2DAllMember.PairMeasureNames = tmpQueryMeasures.Item(0).MeasureCaption & "||||" & _
                          tmpQueryMeasures.Item(1).MeasureCaption

                        Dim tmpIntI As Integer = -1
                        Dim tmpIntJ As Integer = -1
                        Dim tmpIntK As Integer = 0
                        ' The indexes are positions in the full QueryMeasures list, non-numeric
                        ' and failed measures included, found by MeasureName with the first match
                        ' winning. Example: [Label, Sales, Cost] with Label non-numeric gives 1
                        ' and 2.
                        For i = 0 To Me.QueryMeasures.Count - 1

                            If tmpQueryMeasures.Item(0).MeasureName = Me.QueryMeasures(i).MeasureName Then
                                tmpIntI = i
                                Exit For
                            End If
                        Next
                        For i = 0 To Me.QueryMeasures.Count - 1

                            If tmpQueryMeasures.Item(1).MeasureName = Me.QueryMeasures(i).MeasureName Then
                                tmpIntJ = i
                                Exit For
                            End If
                        Next

                        tmpQueryGraph2DAllMember.Measure1index = tmpIntI
                        tmpQueryGraph2DAllMember.Measure2index = tmpIntJ
                        ' If either measure cannot be located by name, the pair series is dropped
                        ' and the method returns.
                        If tmpIntI = -1 Or tmpIntJ = -1 Then
                            Return
                        End If

                        ' At most one existing pair series is removed; leaving the loop right
                        ' after Remove keeps the enumeration from continuing over the changed
                        ' collection.
                        For Each tmpMyQueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            If tmpMyQueryGraph2DAllMember.IsPairMeasure Then
                                Me.QueryGraph2DAllMembers.Remove(tmpMyQueryGraph2DAllMember)
                                Exit For
                            End If
                        Next

                        Me.QueryGraph2DAllMembers.Add(tmpQueryGraph2DAllMember, True)

                    Catch ex As Exception

                    End Try
                End If


            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Rebuilds the series list through the grid-reading helpers: one per numeric measure via
        ''' PrepareGraph2dAllFastBig, then an all-measures series, then a pair series from the first
        ''' two measures.
        ''' </summary>
        Private Sub PrepareGraphSomeMeasuresFastBig(ByRef MyGridControl As C1FlexGrid)

            If Not Me.QueryGraph2DAllMembers Is Nothing Then
                Me.QueryGraph2DAllMembers.Clear()
            End If
            If CellSet.Axes.Count = 1 Or CellSet.Axes.Count = 2 Then

            Else
                Return
            End If

            'find measures and create QueryGraph2DAllMembers

            If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then

                Dim tmpQueryMeasure As QueryMeasure
                ' Each numeric measure is passed by name and caption to PrepareGraph2dAllFastBig;
                ' a measure for which no series comes back is skipped.
                For Each tmpQueryMeasure In Me.QueryMeasures

                    If tmpQueryMeasure.IsNumeric Then

                        Dim LastQueryGraph2DAllMember As QueryGraph2DAllMember
                        LastQueryGraph2DAllMember = Nothing
                        Me.PrepareGraph2dAllFastBig(MyGridControl, LastQueryGraph2DAllMember, tmpQueryMeasure.MeasureName, tmpQueryMeasure.MeasureCaption)
                        If Not LastQueryGraph2DAllMember Is Nothing Then

                            LastQueryGraph2DAllMember.IsAllMeasure = False

                            LastQueryGraph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures
                            LastQueryGraph2DAllMember.MeasureFormat = tmpQueryMeasure.FormatStringOriginal
                            LastQueryGraph2DAllMember.MeasureFormatToUse = tmpQueryMeasure.FormatStringToUse

                            CopyIsItProperties(LastQueryGraph2DAllMember)
                            ' IsItScatter is set after CopyIsItProperties, so the member ends with
                            ' the ScatterGraph value.
                            LastQueryGraph2DAllMember.IsItScatter = Me.ScatterGraph
                            LastQueryGraph2DAllMember = FillQueryGraphMember_ReferenceLine(LastQueryGraph2DAllMember)
                            Me.QueryGraph2DAllMembers.Add(LastQueryGraph2DAllMember, False)
                        End If
                    End If
                Next

                ' The all-measures series is added only when at least two per-measure series were
                ' produced; failures here are ignored.
                Try
                    'add all measures
                    If Me.QueryGraph2DAllMembers.Count > 1 Then
                        Dim MyGraph2DAllMember As QueryGraph2DAllMember = Nothing
                        Me.PrepareGraph2dAllFast(MyGridControl, MyGraph2DAllMember)
                        If Not MyGraph2DAllMember Is Nothing Then
                            MyGraph2DAllMember.IsAllMeasure = True
                            MyGraph2DAllMember.IsPairMeasure = False
                            CopyIsItProperties(MyGraph2DAllMember)
                            MyGraph2DAllMember.IsItScatter = Me.ScatterGraph
                            MyGraph2DAllMember = FillQueryGraphMember_ReferenceLine(MyGraph2DAllMember)
                            Me.QueryGraph2DAllMembers.Add(MyGraph2DAllMember, False)
                        End If
                    End If

                Catch ex As Exception

                End Try

                Try
                    'find measures and create QueryGraph2DAllMembers
                    If Me.QueryGraph2DAllMembers.Count > 1 Then
                        ' The pair step likewise needs at least two series and at least two
                        ' measures.
                        If Me.QueryMeasures.Count > 1 Then
                            Dim tmpQueryMeasures As QueryMeasures
                            tmpQueryMeasures = New QueryMeasures()
                            Dim count As Integer = 0
                            Dim tmpText As String = ""

                            Try
                                ' The first two measures in QueryMeasures order form the pair,
                                ' with no numeric or failed check. tmpText joins the names of all
                                ' measures with "||", e.g. A, B, C give "A||B||C".
                                For Each tmpQueryMeasure In Me.QueryMeasures

                                    If count = 0 Or count = 1 Then
                                        tmpQueryMeasures.Add(tmpQueryMeasure)
                                    End If
                                    If count = 0 Then
                                        tmpText = tmpQueryMeasure.MeasureName
                                    Else
                                        tmpText = tmpText & "||" & tmpQueryMeasure.MeasureName
                                    End If
                                    count += 1
                                Next

                            Catch ex As Exception

                            End Try


                            Dim tmpQueryGraph2DAllMember As QueryGraph2DAllMember
                            tmpQueryGraph2DAllMember = Nothing
                            ' PrepareGraph2dSomeMeasuresFast builds the pair from the grid; it is
                            ' flagged and added only if a member comes back. Its PairMeasureNames
                            ' uses measure names and "||", unlike the captions and "||||" used in
                            ' PrepareGraphDataFast.
                            Me.PrepareGraph2dSomeMeasuresFast(MyGridControl, tmpQueryGraph2DAllMember, tmpQueryMeasures)
                            If Not tmpQueryGraph2DAllMember Is Nothing Then
                                tmpQueryGraph2DAllMember.IsPairMeasure = True
                                tmpQueryGraph2DAllMember.PairMeasureNames = tmpText
                                tmpQueryGraph2DAllMember.IsItScatter = Me.ScatterGraph
                                tmpQueryGraph2DAllMember.IsMeasureAsLabel = Me.MeasureAsLabel
                                Me.QueryGraph2DAllMembers.Add(tmpQueryGraph2DAllMember, False)
                            End If

                        End If

                    End If
                Catch ex As Exception

                End Try

            End If

        End Sub


    End Class
End Namespace
