' Builds chart data sets for a query result from its grid. It makes a set for each numeric
' measure, a combined set across all numeric measures, and a pair set for the first two usable
' numeric measures. PrepareGraphDataBig drives the work and fills the shared
' QueryGraph2DAllMembers collection in that order. The combined set comes from PrepareGraph2dAll,
' which sums grid cells per measure and column into GroupSetters and lays them out as a
' measures-by-groups data array. The pair set copies labels, groups and data from the combined
' set, so the combined set must already be in the collection. Errors in the later steps are caught
' and dropped, which keeps whatever sets were already added.
#Region "Imports"

Imports System.Data
Imports System.Collections.Generic
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Strings
Imports GarroTix.Utility

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "Variables"

#End Region

        ''' <summary>
        ''' Rebuilds QueryGraph2DAllMembers from scratch, so repeated calls don't stack old sets.
        ''' MyGridControl is passed on to the builders; this method only tags their results and
        ''' collects them.
        ''' </summary>
        Friend Sub PrepareGraphDataBig(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim MyQueryMeasure As QueryMeasure
            Dim MyQueryGraph2DAllMember As QueryGraph2DAllMember
            Dim MyMainQueryGraph2DAllMember As QueryGraph2DAllMember
            Dim ex As Exception
            Dim counter As Integer
            Dim addedPairMeasure As Boolean

            If Not (QueryGraph2DAllMembers Is Nothing) Then
                QueryGraph2DAllMembers.Clear()
            End If
            ' With fewer than two axes the method stops right after the clear and leaves the
            ' collection empty.
            If (CellSet.Axes.Count < 2) Then
                Exit Sub
            End If
            If Not (QueryMeasures Is Nothing) AndAlso QueryMeasures.Count > 0 Then
                For Each MyQueryMeasure In QueryMeasures
                    If (MyQueryMeasure.IsNumeric) Then
                        ' Resetting to Nothing before each ByRef call means the builder starts
                        ' without a set. It also stops the previous measure's set from being
                        ' tagged and added a second time if the builder returns none.
                        MyQueryGraph2DAllMember = Nothing
                        PrepareGraph2dAllBig(MyGridControl, MyQueryGraph2DAllMember, _
                                MyQueryMeasure.MeasureName, MyQueryMeasure.MeasureCaption)
                        If Not (MyQueryGraph2DAllMember Is Nothing) Then
                            ' Each per-measure set is marked as a single-measure set. It takes the
                            ' result-wide trend, forecast, average, max, min and scatter settings,
                            ' plus its own measure's original and display format strings.
                            MyQueryGraph2DAllMember.IsAllMeasure = False
                            MyQueryGraph2DAllMember.QueryMeasuresInMDX = QueryMeasures
                            MyQueryGraph2DAllMember.MeasureFormat = MyQueryMeasure.FormatStringOriginal
                            MyQueryGraph2DAllMember.MeasureFormatToUse = MyQueryMeasure.FormatStringToUse
                            MyQueryGraph2DAllMember.DoWeHaveTrends = DoWeHaveTrends
                            MyQueryGraph2DAllMember.ForecastPeriod = ForecastPeriods
                            MyQueryGraph2DAllMember.ForecastType = ForecastType
                            MyQueryGraph2DAllMember.DoWeHaveAverage = DoWeHaveAverage
                            MyQueryGraph2DAllMember.DoWeHaveMax = DoWeHaveMax
                            MyQueryGraph2DAllMember.DoWeHaveMin = DoWeHaveMin
                            MyQueryGraph2DAllMember.IsItScatter = ScatterGraph
                            ' Per-measure and combined sets are added with False; the pair set
                            ' further down is added with True.
                            QueryGraph2DAllMembers.Add(MyQueryGraph2DAllMember, False)
                        End If
                    End If
                Next
                Try
                    ' The combined set is built only when at least two sets were added above. For
                    ' example, three numeric measures that all return a set give three sets here
                    ' and a fourth, combined one.
                    If (QueryGraph2DAllMembers.Count > 1) Then
                        MyMainQueryGraph2DAllMember = Nothing
                        PrepareGraph2dAll(MyGridControl, MyMainQueryGraph2DAllMember)
                        If Not (MyMainQueryGraph2DAllMember Is Nothing) Then
                            ' The all-measure flag is what the pair step searches for when it
                            ' looks for labels, groups and data. Unlike the per-measure sets, this
                            ' set gets no format strings or QueryMeasuresInMDX here.
                            MyMainQueryGraph2DAllMember.IsPairMeasure = False
                            MyMainQueryGraph2DAllMember.IsAllMeasure = True
                            MyMainQueryGraph2DAllMember.DoWeHaveTrends = DoWeHaveTrends
                            MyMainQueryGraph2DAllMember.ForecastPeriod = ForecastPeriods
                            MyMainQueryGraph2DAllMember.ForecastType = ForecastType
                            MyMainQueryGraph2DAllMember.DoWeHaveAverage = DoWeHaveAverage
                            MyMainQueryGraph2DAllMember.DoWeHaveMax = DoWeHaveMax
                            MyMainQueryGraph2DAllMember.DoWeHaveMin = DoWeHaveMin
                            MyMainQueryGraph2DAllMember.IsItScatter = ScatterGraph

                            QueryGraph2DAllMembers.Add(MyMainQueryGraph2DAllMember, False)
                        End If
                    End If
                Catch ex
                End Try
            End If
            Try
                ' The pair step runs only when at least one set exists.
                If (QueryGraph2DAllMembers.Count > 0) Then
                    addedPairMeasure = False
                    counter = 0
                    For Each MyQueryMeasure In QueryMeasures
                        ' Failed measures are left out of the count even if they already have a
                        ' per-measure set. For example, A (numeric), B (numeric, failed) and C
                        ' (text) give counter 1, so no pair set is made.
                        If (MyQueryMeasure.IsNumeric AndAlso MyQueryMeasure.IsFailedMeasure = False) Then
                            counter = counter + 1
                        End If
                    Next MyQueryMeasure

                    If (counter < 2) Then ' we need at least 2 numeric measures for pair graphs
                        Return
                    End If

                    Dim measures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures

                    Dim MyQueryMeasure1, MyQueryMeasure2 As QueryMeasure
                    Dim gr As QueryGraph2DAllMember = Nothing
                    ' measures keeps the numeric, non-failed measures in query order, and the pair
                    ' uses only its first two entries. With usable measures A, B and C, the pair
                    ' is A and B.
                    If QueryMeasures.Count > 1 Then
                        For Each measure As QueryMeasure In QueryMeasures
                            If (measure.IsFailedMeasure = False) AndAlso (measure.IsNumeric = True) Then
                                measures.Add(measure)
                            End If
                        Next
                    Else
                        Return
                    End If

                    ' The caption is "P - " followed by both captions joined by a comma; Sales and
                    ' Cost give "P - Sales,Cost".
                    gr = New QueryGraph2DAllMember("P - " & measures(0).MeasureCaption & "," & measures(1).MeasureCaption)

                    Try
                        ' The pair set copies from the first all-measure set found and then stops
                        ' searching. If there is none, gr keeps only what its constructor and the
                        ' assignments after the loop give it.
                        For Each q As QueryGraph2DAllMember In QueryGraph2DAllMembers
                            If q.IsAllMeasure Then
                                gr.IQueryGraph2DStyle = q.IQueryGraph2DStyle
                                For i As Integer = 0 To q.LegendLabels.Count - 1
                                    gr.LegendLabels.Add(q.LegendLabels(i))
                                Next
                                For i As Integer = 0 To q.DataLabels.Count - 1
                                    gr.DataLabels.Add(q.DataLabels(i))
                                Next
                                For i As Integer = 0 To q.Groups.Count - 1
                                    gr.Groups.Add(q.Groups(i))
                                Next
                                For i As Integer = 0 To q.GroupSetters.Count - 1
                                    gr.GroupSetters.Add(q.GroupSetters(i))
                                Next
                                ' The combined set's array holds values for every numeric measure,
                                ' not only the pair's two. Measure1index and Measure2index, set
                                ' below, record where the two measures sit in QueryMeasures.
                                gr.UpdateDataArray(q.Data)

                                gr.DoWeHaveAverage = q.DoWeHaveAverage
                                gr.DoWeHaveMax = q.DoWeHaveMax
                                gr.DoWeHaveMin = q.DoWeHaveMin
                                gr.DoWeHaveTrends = q.DoWeHaveTrends
                                gr.IsItScatter = ScatterGraph
                                gr.ForecastPeriod = q.ForecastPeriod
                                gr.ForecastType = q.ForecastType

                                For i As Integer = 0 To q.LegendLabels.Count - 1
                                    gr.LegendLabels.Add(q.LegendLabels(i))
                                Next

                                ' All three branches end with QueryMeasuresInMDX holding every
                                ' query measure, numeric or not, in query order. A missing list is
                                ' created, an empty one is filled, and a filled one is cleared
                                ' first so its entries are not doubled.
                                If (gr.QueryMeasuresInMDX Is Nothing) Then
                                    gr.QueryMeasuresInMDX = New QueryMeasures
                                    For Each qmeasure As QueryMeasure In QueryMeasures
                                        gr.QueryMeasuresInMDX.Add(qmeasure)
                                    Next
                                ElseIf (gr.QueryMeasuresInMDX.Count < 1) Then
                                    For Each qmeasure As QueryMeasure In QueryMeasures
                                        gr.QueryMeasuresInMDX.Add(qmeasure)
                                    Next
                                Else
                                    gr.QueryMeasuresInMDX.Clear()
                                    For Each qmeasure As QueryMeasure In QueryMeasures
                                        gr.QueryMeasuresInMDX.Add(qmeasure)
                                    Next
                                End If

                                Exit For
                            End If
                        Next
                        ' These are set after the copy loop, so they override anything copied from
                        ' the combined set. IsPairMeasure is the flag the removal step below looks
                        ' for.
                        gr.IsAllMeasure = False
                        gr.IsPairMeasure = True
                        gr.IsItScatter = ScatterGraph
                        gr.Measure1Format = measures(0).FormatStringOriginal
                        gr.Measure2Format = measures(1).FormatStringOriginal
                        gr.Measure1UniqueName = measures(0).MeasureName
                        gr.Measure2UniqueName = measures(1).MeasureName
                        ' Both captions are kept with a four-bar separator, e.g. "Sales||||Cost".
                        gr.PairMeasureNames = measures(0).MeasureCaption & "||||" & measures(1).MeasureCaption

                        Dim M1 As Integer = -1
                        Dim M2 As Integer = -1

                        Dim index As Integer = 0
                        ' M1 and M2 are the first positions in the full QueryMeasures list whose
                        ' MeasureName matches each pair measure, and non-numeric measures count
                        ' toward these positions. For example, Name (text), Sales and Cost give M1
                        ' = 1 and M2 = 2.
                        For i As Integer = 0 To Me.QueryMeasures.Count - 1
                            If measures(0).MeasureName = Me.QueryMeasures(i).MeasureName Then
                                M1 = i
                                Exit For
                            End If
                        Next
                        For i As Integer = 0 To Me.QueryMeasures.Count - 1
                            If measures(1).MeasureName = Me.QueryMeasures(i).MeasureName Then
                                M2 = i
                                Exit For
                            End If
                        Next
                        gr.Measure1index = M1
                        gr.Measure2index = M2

                        ' If either name is not found, the method returns and gr is dropped
                        ' without being added.
                        If M1 = -1 Or M2 = -1 Then Return

                        ' At most one earlier pair set is removed. Exit For right after Remove
                        ' leaves the loop before the enumerator moves on over the changed
                        ' collection.
                        For Each qg As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                            If qg.IsPairMeasure Then
                                Me.QueryGraph2DAllMembers.Remove(qg)
                                Exit For
                            End If
                        Next

                        ' The pair set goes in last, after the per-measure and combined sets, and
                        ' is the only one added with True.
                        Me.QueryGraph2DAllMembers.Add(gr, True)
                    Catch ex
                    End Try

                End If
            Catch ex
            End Try
        End Sub

        ''' <summary>
        ''' Fills a passed-in set, or creates one, for all numeric measures. In each grid data
        ''' column, every measure yields one GroupSetter holding the sum of that measure's cells in
        ''' the column. The setters' unique names become the groups, and the data array is filled
        ''' with measures as the first index and groups as the second. A Nothing argument comes back
        ''' as Nothing on the early exits and when a set created here ends with no groups.
        ''' </summary>
        Friend Sub PrepareGraph2dAll(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember)
            Dim MyQueryTableCell As QueryTableCell
            Dim MatchedTableCell As QueryTableCell
            Dim boolSetCreated As Boolean
            Dim i, j As Integer
            Dim rowIter As Integer
            Dim boolValueFilled As Boolean
            Dim counter As Integer
            Dim gs As GroupSetter
            Dim gss As GroupSetters
            Dim groups As CPStrings
            Dim legend As String
            Dim MyQueryMeasure As QueryMeasure
            Dim ValueToSum, newVal As Double
            Dim DataArrayObject As System.Array
            Dim xx, yy As Integer
            Dim CPStrings As CPStrings
            Dim ii, jj, kk, ll, mm As Integer
            Dim DataArrayObject2 As System.Array
            Dim CPStrings2 As CPStrings
            Dim qi, qj, kk2, mm2 As Integer
            Dim MyGridControl_Local As C1.Win.C1FlexGrid.C1FlexGrid
            Dim iGridColumn, jGridRow As Integer
            Dim MyQueryTableParserMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers

            ' Without the row axis, the cell array or at least one measure there is nothing to
            ' sum, so the argument is returned untouched.
            If Me.mvarRowAxis Is Nothing Then Return

            If mvarDataArray Is Nothing Then
                Exit Sub
            End If
            If (Me.QueryMeasures Is Nothing) Then
                Exit Sub
            End If
            If (Me.QueryMeasures.Count <= 0) Then
                Exit Sub
            End If

            ' legend1 joins the numeric measure captions with commas, so Sales and Cost give
            ' "Sales,Cost". It names a newly created set, and an empty legend1 means there is no
            ' numeric measure, which ends the method.
            Dim legend1 As String = ""
            If Not (Me.QueryMeasures Is Nothing) AndAlso Me.QueryMeasures.Count > 0 Then
                For Each q As QueryMeasure In Me.QueryMeasures
                    If q.IsNumeric Then
                        If Not (legend1 = "") Then legend1 = legend1 & ","
                        legend1 = legend1 & q.MeasureCaption
                    End If
                Next
            End If

            If (legend1 = "") Then
                Return
            End If

            ' A set passed in is reused and filled in place. boolSetCreated records that the set
            ' was made here, so only such a set is discarded later.
            If MyQueryGraph2DAllMember Is Nothing Then
                MyQueryGraph2DAllMember = New QueryGraph2DAllMember(legend1)
                boolSetCreated = True
            End If

            ' Only the COLUMNS and ROWS positions are handled. For any other position, a set
            ' created above is handed back with its name but no groups or data.
            If MeasuresAxisPosition = AxisPositionEnum.COLUMNS Then
                MyGridControl_Local = MyGridControl
                gss = New GroupSetters

                For Each mea As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryMeasures
                    ' Data columns run from after the fixed header columns up to, but not
                    ' including, the trailing sum columns. Rows likewise skip fixed header rows
                    ' and trailing sum rows, so totals are never summed in. With 10 columns, 1
                    ' fixed and 2 sum columns, columns 1 to 7 are scanned.
                    For iGridColumn = Me.mvarFixedColumnCount To MyGridControl_Local.Cols.Count - mvarSumColumnCount - 1
                        ValueToSum = 0.0
                        boolValueFilled = False
                        MyQueryTableCell = Nothing
                        MatchedTableCell = Nothing
                        gs = Nothing
                        For jGridRow = Me.mvarFixedRowCount To MyGridControl_Local.Rows.Count - mvarSumRowCount - 1
                            MyQueryTableCell = mvarDataArray.GetValue(jGridRow, iGridColumn)
                            ' A cell counts when its CellMeasure equals the measure name, and
                            ' non-numeric measures never match. A matching non-numeric cell still
                            ' marks the column as filled but adds nothing. For example, matched
                            ' cells 10, 20 and a text cell give a setter with Value 30.
                            If (Not (MyQueryTableCell Is Nothing)) AndAlso (MyQueryTableCell.CellMeasure.Equals(mea.MeasureName) AndAlso mea.IsNumeric) Then
                                boolValueFilled = True
                                MatchedTableCell = MyQueryTableCell
                                If (MyQueryTableCell.IsNumericCell) Then
                                    ValueToSum = ValueToSum + CDbl(MyQueryTableCell.ValueOriginal)
                                End If
                            End If
                        Next jGridRow

                        ' MyQueryTableCell here is the last scanned cell that matched the
                        ' measure, so the group setter takes that cell's TableParserMembers.
                        MyQueryTableCell = MatchedTableCell
                        If ((Not (MyQueryTableCell Is Nothing)) AndAlso boolValueFilled = True) Then
                            ' Setters are made only in value display mode. In any other mode gss
                            ' stays empty and the method leaves through the no-groups exit.
                            If Me.DisplayMode = DisplayModeEnum.Value Then
                                MyQueryTableParserMembers = MyQueryTableCell.TableParserMembers
                                ' The setter is keyed by the matched cell's parser members and the
                                ' measure name. Its UniqueName, read below, becomes a group name.
                                gs = New GroupSetter(MyQueryTableParserMembers, mea.MeasureName, TableAxisIndexEnum.COLUMNS)
                                gs.Value = ValueToSum
                                gs.MeasureCaption = mea.MeasureCaption
                            End If
                        End If
                        If Not (gs Is Nothing) Then
                            gss.Add(gs)
                        End If
                    Next iGridColumn

                Next

                ' prepare groups:
                CPStrings = New CPStrings
                ' One group name is added per setter, in setter order. Measures are the outer loop
                ' above, so the first measure's groups come first.
                If gss.Count > 0 Then
                    For Each gs In gss
                        CPStrings.Add(gs.UniqueName)
                    Next
                End If
                ' A set created at the legend step is cleared before exit, so a caller that
                ' checks only for Nothing does not add a set without groups or data.
                If CPStrings.Count <= 0 Then
                    ' can't prepare graph rows.
                    If boolSetCreated Then MyQueryGraph2DAllMember = Nothing
                    Exit Sub
                End If
                ' xx counts numeric measures and yy counts groups, which sizes the array: 2
                ' numeric measures and 6 setters call PrepareDataArray(2, 6).
                xx = 0
                yy = 0

                For Each q As QueryMeasure In Me.QueryMeasures
                    If q.IsNumeric Then
                        xx += 1
                    End If
                Next

                yy = CPStrings.Count
                MyQueryGraph2DAllMember.PrepareDataArray(xx, yy)

                DataArrayObject = MyQueryGraph2DAllMember.Data

                ' ii and jj start writing at 1, so the n-th numeric measure fills row n and group
                ' ll fills column ll + 1. Index 0 in either dimension is not written here.
                ii = 0
                jj = 0

                For kk = 0 To Me.QueryMeasures.Count - 1
                    If Me.QueryMeasures(kk).IsNumeric Then
                        ii += 1
                        jj = 0
                        For ll = 0 To CPStrings.Count - 1
                            jj += 1
                            ' Every cell is zeroed first, so a measure with no setter for a group
                            ' charts as zero.
                            DataArrayObject.SetValue(0, ii, jj)
                            gs = Nothing
                            ' does our key exists in CP strings?
                            If Not (gss(CPStrings(ll), Me.QueryMeasures(kk).MeasureName) Is Nothing) Then
                                gs = gss(CPStrings(ll), Me.QueryMeasures(kk).MeasureName)
                            End If
                            If Not (gs Is Nothing) Then
                                DataArrayObject.SetValue(gs.Value, ii, jj)
                            End If
                            ' PrepareGraphLabels runs for every cell, including those with no
                            ' setter, where gs is Nothing.
                            MyQueryGraph2DAllMember.PrepareGraphLabels(gs, 0, "")
                        Next ll
                    End If
                Next kk
                ' Groups, setters and the filled array are stored only after every cell is
                ' written.
                MyQueryGraph2DAllMember.Groups = CPStrings
                MyQueryGraph2DAllMember.GroupSetters = gss
                MyQueryGraph2DAllMember.UpdateDataArray(DataArrayObject)

                MyGridControl_Local = Nothing

            ElseIf MeasuresAxisPosition = AxisPositionEnum.ROWS Then
                ' This branch repeats the column branch step for step in its own variables. It
                ' also scans grid columns in the outer loop and tags setters with
                ' TableAxisIndexEnum.COLUMNS, so a change to either branch needs the same change
                ' in the other.
                MyGridControl_Local = MyGridControl
                gss = New GroupSetters

                For Each mea As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryMeasures
                    For iGridColumn = Me.mvarFixedColumnCount To MyGridControl_Local.Cols.Count - mvarSumColumnCount - 1
                        ValueToSum = 0.0
                        boolValueFilled = False
                        MyQueryTableCell = Nothing
                        MatchedTableCell = Nothing
                        gs = Nothing
                        For jGridRow = Me.mvarFixedRowCount To MyGridControl_Local.Rows.Count - mvarSumRowCount - 1
                            MyQueryTableCell = mvarDataArray.GetValue(jGridRow, iGridColumn)
                            If (Not (MyQueryTableCell Is Nothing)) AndAlso (MyQueryTableCell.CellMeasure.Equals(mea.MeasureName) AndAlso mea.IsNumeric) Then
                                boolValueFilled = True
                                MatchedTableCell = MyQueryTableCell
                                If (MyQueryTableCell.IsNumericCell) Then
                                    ValueToSum = ValueToSum + CDbl(MyQueryTableCell.ValueOriginal)
                                End If
                            End If
                        Next jGridRow

                        MyQueryTableCell = MatchedTableCell
                        If ((Not (MyQueryTableCell Is Nothing)) AndAlso boolValueFilled = True) Then
                            If Me.DisplayMode = DisplayModeEnum.Value Then
                                MyQueryTableParserMembers = MyQueryTableCell.TableParserMembers
                                ' As in the column branch, the setter takes the last matched cell
                                ' in the column and the column sum.
                                gs = New GroupSetter(MyQueryTableParserMembers, mea.MeasureName, TableAxisIndexEnum.COLUMNS)
                                gs.Value = ValueToSum
                                gs.MeasureCaption = mea.MeasureCaption
                            End If
                        End If
                        If Not (gs Is Nothing) Then
                            gss.Add(gs)
                        End If
                    Next iGridColumn

                Next

                ' prepare groups:
                CPStrings2 = New CPStrings
                If gss.Count > 0 Then
                    For Each gs In gss
                        CPStrings2.Add(gs.UniqueName)
                    Next
                End If
                ' As in the column branch, a set made here is dropped when no setter was produced.
                If CPStrings2.Count <= 0 Then
                    ' can't prepare graph rows.
                    If boolSetCreated Then MyQueryGraph2DAllMember = Nothing
                    Exit Sub
                End If
                xx = 0
                yy = 0

                For Each q As QueryMeasure In Me.QueryMeasures
                    If q.IsNumeric Then
                        xx += 1
                    End If
                Next

                yy = CPStrings2.Count
                MyQueryGraph2DAllMember.PrepareDataArray(xx, yy)

                DataArrayObject2 = MyQueryGraph2DAllMember.Data

                qi = 0
                qj = 0
                ' The layout matches the column branch: numeric measures on the first index from
                ' 1, groups on the second from 1, and zeros where no setter exists.
                For kk2 = 0 To Me.QueryMeasures.Count - 1
                    If Me.QueryMeasures(kk2).IsNumeric Then
                        qi += 1
                        qj = 0
                        For mm2 = 0 To CPStrings2.Count - 1
                            qj += 1
                            DataArrayObject2.SetValue(0, qi, qj)
                            gs = Nothing
                            ' does our key exists in CP strings?
                            If Not (gss(CPStrings2(mm2), Me.QueryMeasures(kk2).MeasureName) Is Nothing) Then
                                gs = gss(CPStrings2(mm2), Me.QueryMeasures(kk2).MeasureName)
                            End If
                            If Not (gs Is Nothing) Then
                                DataArrayObject2.SetValue(gs.Value, qi, qj)
                            End If
                            MyQueryGraph2DAllMember.PrepareGraphLabels(gs, 0, "")
                        Next mm2
                    End If
                Next kk2
                MyQueryGraph2DAllMember.Groups = CPStrings2
                MyQueryGraph2DAllMember.GroupSetters = gss
                MyQueryGraph2DAllMember.UpdateDataArray(DataArrayObject2)
                ' Only this method's alias is cleared; the caller's grid reference is unchanged.
                MyGridControl_Local = Nothing

            End If
        End Sub

#Region "Properties And Methods For Trends And Graphs"

#End Region

    End Class
End Namespace
