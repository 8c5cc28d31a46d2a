' Turns the static report's cell array into chart data: one graph member per query measure, filled
' with clamped numeric values from the cells whose measure caption matches that member. After that
' it can add an all-measures graph and a pair graph built from the first two numeric, non-failed
' measures. PrepareGraphData drives the whole process. It reads the report's hierarchies, its data
' array and the panel's fixed row and column counts, and MeasureAxisPosition picks the fill
' direction. Each member's array is sized with PrepareDataArray, filled, and then passed back
' through UpdateDataArray.
#Region "Imports"

Imports C1.Win.C1FlexGrid

Imports GarroTix.CP3.Expressions
Imports GarroTix.CommonRoutines

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

	Partial Public Class QueryStaticResult
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

#Region "Param Declaration"

#End Region

#Region "Methods"

#Region "Properties"

        ''' <summary>
        ''' Copies the class-level reference line, label angle, line thickness and point size
        ''' settings onto the given member. The member is passed ByRef and is also returned, so the
        ''' caller gets the same object back with its settings overwritten.
        ''' </summary>
        Private Function FillQueryGraphMember_ReferenceLine(ByRef myAllMember As QueryGraph2DAllMember) As QueryGraph2DAllMember


            ' Low, high and mid reference lines each carry an on/off flag plus a value. The mid
            ' line has two values, a high and a low bound, but only one flag.
            myAllMember.IsReferentnaLinija_Low = DoWeHave_Reference_Line_Graph_Low
            myAllMember.ReferentnaLinijaVrijednost_Low = Reference_Line_Graph_Value_Low
            myAllMember.IsReferentnaLinija_High = DoWeHave_Reference_Line_Graph_High
            myAllMember.ReferentnaLinijaVrijednost_High = Reference_Line_Graph_Value_High
            myAllMember.IsReferentnaLinija_Mid = DoWeHave_Reference_Line_Graph_Mid
            myAllMember.ReferentnaLinijaVrijednost_Mid_High = Reference_Line_Graph_Value_Mid_High
            myAllMember.ReferentnaLinijaVrijednost_Mid_Low = Reference_Line_Graph_Value_Mid_Low

            ' Each style value travels with its own "do we have" flag, so the member can tell an
            ' unset value from a set one.
            myAllMember.doWeHaveLabelsAngle = doWeHaveLabelsAngle
            myAllMember.Labels_angle = Labels_angle

            myAllMember.doWeHaveLineThickness = doWeHaveLineThickness
            myAllMember.LineThickness = LineThickness

            myAllMember.doWeHavePointSize = doWeHavePointSize
            myAllMember.PointSize = PointSize

            Return myAllMember

        End Function

#End Region

        ''' <summary>
        ''' When t2000Grafik is set, the ADOMD variant does all the work instead. Otherwise this
        ''' method rebuilds the whole member collection on every call, so members from an earlier
        ''' run do not survive.
        ''' </summary>
        Public Overridable Overloads Sub PrepareGraphData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

            If t2000Grafik Then
                PrepareGraphData_Static_ADOMD(MyGridControl)
                Return
            End If

            ' The TypeOf test is also False when the collection is Nothing, so a missing
            ' collection is not cleared here. It is caught by the Nothing check further down.
            If TypeOf Me.QueryGraph2DAllMembers Is QueryGraph2DAllMembers Then
                Me.QueryGraph2DAllMembers.Clear()
            End If

            ' Without row and column hierarchies and at least one data cell there is nothing to
            ' chart, and the method leaves with the collection already cleared.
            If ColumnHeirarchies Is Nothing Then Exit Sub
            If ColumnHeirarchies.Count <= 0 Then Exit Sub

            If RowHeirarchies Is Nothing Then Exit Sub
            If RowHeirarchies.Count <= 0 Then Exit Sub

            If DataArray Is Nothing Then Exit Sub
            If DataArray.Length <= 0 Then Exit Sub

            ' One graph member is created per query measure. It carries that measure's formats and
            ' the report-wide trend, forecast and average/max/min settings.
            If Not (Me.QueryMeasures Is Nothing) Then
                If Me.QueryMeasures.Count > 0 Then

                    Dim iCell As Integer
                    Dim sMeasure As String
                    Dim Graph2DAllMember As QueryGraph2DAllMember
                    Dim QueryMeasure As QueryMeasure

                    For Each QueryMeasure In Me.QueryMeasures

                        sMeasure = QueryMeasure.MeasureName
                        Graph2DAllMember = New QueryGraph2DAllMember(sMeasure)

                        ' 0. Measure Format
                        Graph2DAllMember.MeasureFormat = QueryMeasure.FormatStringOriginal
                        Graph2DAllMember.MeasureFormatToUse = QueryMeasure.FormatStringToUse
                        Graph2DAllMember.QueryMeasuresInMDX = Me.QueryMeasures

                        ' I. Trends
                        Graph2DAllMember.DoWeHaveTrends = Me.DoWeHaveTrends
                        Graph2DAllMember.ForecastPeriod = Me.ForecastPeriods
                        Graph2DAllMember.ForecastType = Me.ForecastType

                        ' II. Average
                        Graph2DAllMember.DoWeHaveAverage = Me.DoWeHaveAverage
                        Graph2DAllMember.DoWeHaveMax = Me.DoWeHaveMax
                        Graph2DAllMember.DoWeHaveMin = Me.DoWeHaveMin

                        ' Plain per-measure members. The all-measures and pair members are added
                        ' later with these flags set differently.
                        Graph2DAllMember.IsAllMeasure = False
                        Graph2DAllMember.IsPairMeasure = False

                        ' The index returned by Add is kept in iCell but is not read afterwards.
                        iCell = Me.QueryGraph2DAllMembers.Add(Graph2DAllMember, True)

                    Next

                End If
            End If

            If Me.QueryGraph2DAllMembers Is Nothing Then Exit Sub
            If Me.QueryGraph2DAllMembers.Count <= 0 Then Exit Sub

            Dim iSeries, iPoints As Integer

            Dim iRows, iColumns As Integer

            Dim tempArray As Array

            ' The panel's fixed row and column counts are used as the data-array row (or column)
            ' index that is scanned to count how many cells belong to a measure.
            Dim iRows_gotov As Integer = mvarQueryStaticReportPanel.FixedRowCount
            Dim iColumns_gotov As Integer = mvarQueryStaticReportPanel.FixedColumnCount


            ' Measures on columns: each data row becomes one point and each matching column
            ' becomes a series. Measures on rows: each row that contains the measure becomes a
            ' point and each matching cell in it a series.
            Select Case Me.MeasureAxisPosition
                Case ecQueryAxis.oAxisColumns

                    For Each Graph2DAllMember As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers

                        iRows = 0
                        iColumns = 0


                        ' The series count is taken from the single row at iRows_gotov. Filling
                        ' assumes every row has the same measure columns as that row. Example: if
                        ' two of its cells have the caption "Sales", the Sales member gets 2
                        ' series.
                        Dim iColumnsTmp As Integer
                        iColumnsTmp = 0

                        ' Caption matching is case-insensitive on both sides, here and in the fill
                        ' loop, so the count and the fill select the same cells.
                        For iTemp As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)

                            Dim x As QueryStaticReportCell = mvarDataArray.GetValue(iRows_gotov, iTemp)


                            If x.CellMeasureCaption.ToUpper.Equals(Graph2DAllMember.GraphName.ToUpper) Then
                                iColumnsTmp = iColumnsTmp + 1
                            End If

                        Next

                        ' Points = total number of rows in the data array. For 3 rows and the 2
                        ' series above, PrepareDataArray(3, 2) is called.
                        iColumns = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1

                        ' DATA ARRAY se mora definisati sa ovom mjerom
                        Graph2DAllMember.PrepareDataArray(iColumns, iColumnsTmp)
                        tempArray = Graph2DAllMember.Data

                        ' Both counters are incremented before use, so the first value lands at
                        ' index (1, 1): points count from 1 per row, and series count from 1 per
                        ' matching cell within that row.
                        iPoints = 0
                        iSeries = 0
                        For iRowArray As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                            iPoints = iPoints + 1
                            iSeries = 0

                            For iColumnArray As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                Dim x As QueryStaticReportCell = mvarDataArray.GetValue(iRowArray, iColumnArray)


                                If x.CellMeasureCaption.ToUpper().Equals(Graph2DAllMember.GraphName.ToUpper) Then

                                    iSeries = iSeries + 1

                                    ' Zero is written first so that a non-numeric cell still
                                    ' leaves a defined 0 in its slot.
                                    tempArray.SetValue(0, iPoints, iSeries)

                                    ' Values are kept inside ±1.0E+308. Anything below the lower
                                    ' limit becomes 0, not the limit, and anything above is capped
                                    ' at 1.0E+308.
                                    If IsNumericVariant(x.CellValue) Then
                                        If CDbl(x.CellValue) < -1.0E+308 Then
                                            tempArray.SetValue(0, iPoints, iSeries)
                                        ElseIf CDbl(x.CellValue) > 1.0E+308 Then
                                            tempArray.SetValue(1.0E+308, iPoints, iSeries)
                                        Else
                                            tempArray.SetValue(CDbl(x.CellValue), iPoints, iSeries)
                                        End If
                                    End If

                                    ' Labels are collected from each matching cell's members. The
                                    ' second argument is 0 here and 1 in the rows branch, which
                                    ' tells PrepareGraphLabels which orientation applies.
                                    Graph2DAllMember.PrepareGraphLabels(x.CellMembers, 0, "")

                                End If

                            Next iColumnArray

                        Next iRowArray

                        ' Poziv provjerava da li je broj kolona popunjen i uklanja je 
                        Graph2DAllMember.UpdateDataArray(tempArray)

                    Next

                ' Measures on rows: the roles of rows and columns are swapped compared with the
                ' columns branch.
                Case ecQueryAxis.oAxisRows

                    For Each Graph2DAllMember As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers

                        iRows = 0
                        iColumns = 0

                        ' Counts the rows whose cell in column iColumns_gotov carries this
                        ' measure. That count is the number of points.
                        For iTemp As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                            Dim x As QueryStaticReportCell = mvarDataArray.GetValue(iTemp, iColumns_gotov)


                            If x.CellMeasureCaption.ToUpper = Graph2DAllMember.GraphName.ToUpper Then
                                iRows = iRows + 1
                            End If

                        Next

                        ' Series capacity = every column of the data array. Example: 4 matching
                        ' rows in a 4x5 array gives PrepareDataArray(4, 5).
                        iColumns = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1

                        ' DATA ARRAY se definira na osnovu broja redova
                        Graph2DAllMember.PrepareDataArray(iRows, iColumns)
                        tempArray = Graph2DAllMember.Data


                        ' iPoints is not reset per row. It advances only on rows that contain the
                        ' measure, so rows of other measures leave no gaps in the point index.
                        iPoints = 0
                        iSeries = 0
                        For iRowArray As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                            iSeries = 0
                            ' bProvjera makes sure a row advances iPoints once, at its first
                            ' matching cell, however many matching cells follow.
                            Dim bProvjera As Boolean = False

                            For iColumnArray As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                Dim x As QueryStaticReportCell = mvarDataArray.GetValue(iRowArray, iColumnArray)


                                If x.CellMeasureCaption.ToUpper = Graph2DAllMember.GraphName.ToUpper Then

                                    If bProvjera = False Then
                                        bProvjera = True
                                        ' Svaka vrijednost mjere uzima jedan redni broj u nizu
                                        ' U Export-Importu uvijek imamo razlicite mjere
                                        iPoints = iPoints + 1
                                    End If

                                    iSeries = iSeries + 1

                                    ' Same default-to-zero and clamping rules as in the columns
                                    ' branch.
                                    tempArray.SetValue(0, iPoints, iSeries)
                                    If IsNumericVariant(x.CellValue) Then
                                        If CDbl(x.CellValue) < -1.0E+308 Then
                                            tempArray.SetValue(0, iPoints, iSeries)
                                        ElseIf CDbl(x.CellValue) > 1.0E+308 Then
                                            tempArray.SetValue(1.0E+308, iPoints, iSeries)
                                        Else
                                            tempArray.SetValue(CDbl(x.CellValue), iPoints, iSeries)
                                        End If
                                    End If

                                    ' The label call uses orientation argument 1 because points
                                    ' come from rows here.
                                    Graph2DAllMember.PrepareGraphLabels(x.CellMembers, 1, "")

                                End If

                            Next iColumnArray

                        Next iRowArray

                        ' Poziv provjerava da li je broj kolona popunjena i uklanja je
                        Graph2DAllMember.UpdateDataArray(tempArray)

                    Next


            End Select 'ecQueryAxis

            ' The all-measures graph is only attempted when at least two members exist. Any
            ' exception while building it is swallowed, so the per-measure graphs stay usable.
            Try
                If Me.QueryGraph2DAllMembers.Count > 1 Then

                    Dim allMembersGraph As QueryGraph2DAllMember = Nothing
                    ' PrepareGraph2dAll fills allMembersGraph through its second argument. If it
                    ' leaves the argument Nothing, no all-measures member is added.
                    PrepareGraph2dAll(MyGridControl, allMembersGraph)

                    If Not allMembersGraph Is Nothing Then
                        allMembersGraph.QueryMeasuresInMDX = Me.QueryMeasures
                        allMembersGraph.IsAllMeasure = True
                        allMembersGraph.IsPairMeasure = False

                        Me.QueryGraph2DAllMembers.Add(allMembersGraph, True)
                    End If

                End If
            Catch ex As Exception

            End Try


            ' The pair graph needs two numeric measures that did not fail. Its own errors are
            ' swallowed as well.
            Try
                If Me.QueryGraph2DAllMembers.Count > 0 Then

                    Dim pairMeasuresDone As Boolean = False
                    Dim helpcount As Integer = 0

                    ' Counts the usable measures. Fewer than two ends the method without a pair
                    ' graph, while the per-measure and all-measures graphs are kept.
                    For Each queryMeasureTemp As QueryMeasure In Me.QueryMeasures
                        If (queryMeasureTemp.IsNumeric AndAlso queryMeasureTemp.IsFailedMeasure = False) Then helpcount = helpcount + 1
                    Next

                    ' Exit Sub inside the Try just returns; no later step of the method runs.
                    If helpcount < 2 Then
                        Exit Sub
                    End If

                    ' helpMeasures keeps the usable measures in query order. Items 0 and 1 become
                    ' the pair, and any further measures are ignored.
                    Dim helpMeasures As New QueryMeasures
                    Dim allMembersGraph As QueryGraph2DAllMember = Nothing

                    If Me.QueryMeasures.Count > 1 Then
                        For Each queryMeasureTemp As QueryMeasure In Me.QueryMeasures
                            If queryMeasureTemp.IsFailedMeasure = False AndAlso queryMeasureTemp.IsNumeric Then
                                helpMeasures.Add(queryMeasureTemp)
                            End If
                        Next

                    Else
                        Exit Sub
                    End If


                    ' The pair graph is named "P - " followed by the two captions joined by a
                    ' comma.
                    allMembersGraph = New QueryGraph2DAllMember("P - " & helpMeasures.Item(0).MeasureCaption & "," & helpMeasures.Item(1).MeasureCaption)

                    Try


                        ' Style, labels, groups, data and trend settings are copied from the first
                        ' all-measures member found. If none exists, the pair graph keeps its
                        ' freshly constructed state.
                        For Each gAllMemebr As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            If gAllMemebr.IsAllMeasure Then
                                allMembersGraph.IQueryGraph2DStyle = gAllMemebr.IQueryGraph2DStyle
                                For ii As Integer = 0 To gAllMemebr.LegendLabels.Count - 1
                                    allMembersGraph.LegendLabels.Add(gAllMemebr.LegendLabels.Item(ii))
                                Next
                                For ii As Integer = 0 To gAllMemebr.DataLabels.Count - 1
                                    allMembersGraph.DataLabels.Add(gAllMemebr.DataLabels.Item(ii))
                                Next
                                For ii As Integer = 0 To gAllMemebr.Groups.Count - 1
                                    allMembersGraph.Groups.Add(gAllMemebr.Groups.Item(ii))
                                Next
                                For ii As Integer = 0 To gAllMemebr.GroupSetters.Count - 1
                                    allMembersGraph.GroupSetters.Add(gAllMemebr.GroupSetters.Item(ii))
                                Next
                                allMembersGraph.UpdateDataArray(gAllMemebr.Data)
                                allMembersGraph.DoWeHaveAverage = gAllMemebr.DoWeHaveAverage
                                allMembersGraph.DoWeHaveMax = gAllMemebr.DoWeHaveMax
                                allMembersGraph.DoWeHaveMin = gAllMemebr.DoWeHaveMin
                                allMembersGraph.DoWeHaveTrends = gAllMemebr.DoWeHaveTrends
                                allMembersGraph.ForecastPeriod = gAllMemebr.ForecastPeriod
                                allMembersGraph.ForecastType = gAllMemebr.ForecastType

                                ' The loop is left as written; it appends the same all-measures
                                ' legend labels a second time, after the pass further up.
                                For ii As Integer = 0 To gAllMemebr.LegendLabels.Count - 1
                                    allMembersGraph.LegendLabels.Add(gAllMemebr.LegendLabels.Item(ii))
                                Next

                                ' All three branches end with the same result: QueryMeasuresInMDX
                                ' holds exactly the current query measures.
                                If allMembersGraph.QueryMeasuresInMDX Is Nothing Then
                                    allMembersGraph.QueryMeasuresInMDX = New QueryMeasures
                                    For Each qMeasure As QueryMeasure In Me.QueryMeasures
                                        allMembersGraph.QueryMeasuresInMDX.Add(qMeasure)
                                    Next
                                Else
                                    If allMembersGraph.QueryMeasuresInMDX.Count < 1 Then
                                        For Each qMeasure As QueryMeasure In Me.QueryMeasures
                                            allMembersGraph.QueryMeasuresInMDX.Add(qMeasure)
                                        Next
                                    Else
                                        allMembersGraph.QueryMeasuresInMDX.Clear()
                                        For Each qMeasure As QueryMeasure In Me.QueryMeasures
                                            allMembersGraph.QueryMeasuresInMDX.Add(qMeasure)
                                        Next
                                    End If
                                End If

                                ' Only the first all-measures member is used as the source.
                                Exit For
                            End If

                        Next

                        ' PairMeasureNames joins the two captions with "||||", while the unique
                        ' names and formats are stored per measure.
                        allMembersGraph.IsAllMeasure = False
                        allMembersGraph.IsPairMeasure = True
                        allMembersGraph.Measure1Format = helpMeasures.Item(0).FormatStringOriginal
                        allMembersGraph.Measure2Format = helpMeasures.Item(1).FormatStringOriginal
                        allMembersGraph.Measure1UniqueName = helpMeasures.Item(0).MeasureName
                        allMembersGraph.Measure2UniqueName = helpMeasures.Item(1).MeasureName
                        allMembersGraph.PairMeasureNames = helpMeasures.Item(0).MeasureCaption & "||||" & helpMeasures.Item(1).MeasureCaption


                        ' Looks up each pair measure's position in the full QueryMeasures list by
                        ' MeasureName (zero-based). Example: usable measures at positions 1 and 3
                        ' give indices 1 and 3, not 0 and 1.
                        Dim measure1index As Integer = -1
                        Dim measure2index As Integer = -1

                        Dim pairMeasureCounter As Integer = 0

                        For ii As Integer = 0 To Me.QueryMeasures.Count - 1
                            If helpMeasures.Item(0).MeasureName = Me.QueryMeasures.Item(ii).MeasureName Then
                                measure1index = ii
                                Exit For
                            End If
                        Next
                        For ii As Integer = 0 To Me.QueryMeasures.Count - 1
                            If helpMeasures.Item(1).MeasureName = Me.QueryMeasures.Item(ii).MeasureName Then
                                measure2index = ii
                                Exit For
                            End If
                        Next

                        allMembersGraph.Measure1index = measure1index
                        allMembersGraph.Measure2index = measure2index

                        ' If either measure is not found, the method exits without replacing any
                        ' existing pair graph.
                        If measure1index = -1 Or measure2index = -1 Then Exit Sub

                        ' Ocistimo postojeci graf para mjera
                        For Each AllMembers As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            ' Only the first existing pair member is removed. Exit For stops the
                            ' For Each right after the Remove, so the enumeration does not
                            ' continue over a collection that has just changed.
                            If AllMembers.IsPairMeasure = True Then
                                Me.QueryGraph2DAllMembers.Remove(AllMembers)
                                Exit For
                            End If
                        Next
                        ' The new pair graph is added last, after the per-measure members and the
                        ' all-measures member.
                        Me.QueryGraph2DAllMembers.Add(allMembersGraph, True)

                    Catch ex As Exception
                    End Try

                End If
            Catch ex As Exception

            End Try

        End Sub

#End Region

	End Class

End Namespace
