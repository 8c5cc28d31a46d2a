' Fills the two-dimensional C1Chart held by mvarIQueryGraph2DStyle from the rank-2 array Data and
' from the Data arrays of the members in QueryGraphSviMemberiKojeImam. Each drawing method returns
' early unless Data is a two-dimensional array. It then clears the chart labels, the series of
' both chart groups and the axis value labels, and adds series whose X values are 1, 2, 3 and so
' on. Rows hidden in Grid are left out whenever Grid is set. The all-measure and paired-measure
' variants total the visible rows of member arrays per group, skipping groups whose GroupSetter is
' missing or dummy, and write those totals back into Data before charting them. Exceptions are
' caught and dropped, so a failure leaves the chart only partly filled.
Imports C1.Win.C1Chart
Imports GarroTix.Strings
Imports GarroTix.Generic
Imports GarroTix.Math.Statistics

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

        ''' <summary>
        ''' Pairs two measures on one chart. Group 0 gets one series per row of the member chosen by
        ''' Measure1UniqueName. Group 1 gets a single series of per-group totals for the measure at
        ''' Measure2index. Those totals are also stored in Data.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_PairMeasure_Unstacked(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
            If (True = False) Then
                SetChartDataFor2DGraph_StDevSet(Grid)
                Return
            End If

            ' Any exception, such as an out-of-range index or a failed cast, ends the method
            ' silently and keeps whatever series were already added.
            Try
                If (Data Is Nothing) Then
                    Return
                End If

                If (Data.Rank <> 2) Then
                    Return
                End If

                Dim prviMem, i, j As Integer
                Dim rrObjGr As QueryGraph2DAllMember

                ' Compares "[MEASURES].[" + name + "]" with Measure1UniqueName, ignoring case. If
                ' nothing matches, the member at Measure1index is used, as for Obj1p below.
                For Each rrObjGr In QueryGraphSviMemberiKojeImam
                    If "[MEASURES].[" + rrObjGr.GraphUniqueName.ToUpper + "]" = Measure1UniqueName.ToUpper Then Exit For
                Next
                ' If the loop ends without a match, rrObjGr still holds the last member visited,
                ' so the comparison is repeated here to decide whether to fall back. An empty
                ' collection leaves rrObjGr as Nothing.
                If rrObjGr IsNot Nothing AndAlso "[MEASURES].[" + rrObjGr.GraphUniqueName.ToUpper + "]" <> Measure1UniqueName.ToUpper Then rrObjGr = CType(QueryGraphSviMemberiKojeImam(Measure1index), QueryGraph2DAllMember)

                ' The series count is the length of the matched member's first dimension, for
                ' example bounds 1..3 give 3. It is 2 when no member was found, and in that case
                ' group 0 gets no series below.
                If rrObjGr Is Nothing Then
                    mvarDataSeries = 2
                Else
                    mvarDataSeries = rrObjGr.Data.GetUpperBound(0) - rrObjGr.Data.GetLowerBound(0) + 1
                End If

                Dim Obj1p, Obj2p As QueryGraph2DAllMember
                Obj1p = CType(QueryGraphSviMemberiKojeImam(Measure1index), QueryGraph2DAllMember)
                Obj2p = CType(QueryGraphSviMemberiKojeImam(Measure2index), QueryGraph2DAllMember)

                Dim osaMax, dovajUpoMaxElemSet As Integer
                osaMax = 0
                dovajUpoMaxElemSet = 0
                ' Records the upper bound and index of whichever of the two paired members has the
                ' larger first dimension. A tie goes to Measure2index.
                If Obj1p.Data.GetUpperBound(0) > Obj2p.Data.GetUpperBound(0) Then
                    osaMax = Obj1p.Data.GetUpperBound(0)
                    dovajUpoMaxElemSet = Measure1index
                Else
                    osaMax = Obj2p.Data.GetUpperBound(0)
                    dovajUpoMaxElemSet = Measure2index
                End If

                ' The point count comes from Data's columns, for example bounds 1..5 give 5. Every
                ' X and Y array below is sized from it.
                mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                ' Both groups and the axis labels are emptied first, so a repeated call replaces
                ' the series instead of adding to them.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                If (True = False) OrElse rrObjGr Is Nothing Then
                Else
                    For prviMem = 1 To mvarDataSeries
                        ' Data row prviMem maps to grid row Fixed - 1 + prviMem, so with one fixed
                        ' header row the numbers match. A hidden grid row adds no series.
                        If Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + prviMem).Visible Then
                            Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                            Dim dvaNiza(mvarDataPoints - 1) As Double
                            Dim dvaNizaData(mvarDataPoints - 1) As Double

                            ' X values are the positions 1..mvarDataPoints. The Y values come from
                            ' rrObjGr.Data, so that array must have no more columns than Data,
                            ' because dvaNizaData is sized from Data.
                            For i = 1 To mvarDataPoints
                                dvaNiza(i - 1) = i
                            Next

                            j = 0
                            For i = rrObjGr.Data.GetLowerBound(1) To rrObjGr.Data.GetUpperBound(1)
                                dvaNizaData(j) = CType(rrObjGr.Data.GetValue(prviMem, i), Double)
                                j = j + 1
                            Next

                            Grupa.X.CopyDataIn(dvaNiza)
                            Grupa.Y.CopyDataIn(dvaNizaData)

                            ' Rows start at 1 while LegendLabels is zero-based, hence prviMem - 1.
                            Grupa.Label = rrObjGr.LegendLabels(prviMem - 1).Value
                            Grupa.TooltipTextLegend = rrObjGr.LegendLabels(prviMem - 1).Value
                        End If
                    Next
                End If


                ' This inner Try makes a failure while totalling the second measure drop only the
                ' group 1 series. The group 0 series added above stay on the chart.
                Try

                    mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                    ' Only group 1 and the secondary Y axis labels are reset here, so group 0
                    ' keeps its series.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.ValueLabels.Clear()

                    Dim tot As Double = 0
                    Dim pom As Integer = 0
                    Dim oznNazMera As String = ""
                    ' X positions are filled for Groups.Count entries and any remaining positions
                    ' stay 0. Groups.Count must not exceed mvarDataPoints, or the write fails into
                    ' the inner Catch.
                    pom = Groups.Count
                    ' With the range 2 To 2, prviMem becomes Measure2index and the new series goes
                    ' to chart group mera - 1, which is group 1.
                    For mera As Integer = 2 To 2
                        If mera = 1 Then
                            prviMem = Measure1index
                        ElseIf mera = 2 Then
                            prviMem = Measure2index
                        End If
                        Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(mera - 1).ChartData.SeriesList.AddNewSeries()

                        Dim dvaNiza(mvarDataPoints - 1) As Double
                        Dim dvaNizaData(mvarDataPoints - 1) As Double

                        For i = 1 To pom
                            dvaNiza(i - 1) = i
                        Next

                        j = 0
                        Dim kolona As Integer = 0
                        Try
                            ' The measure name keys the GroupSetters lookup below. If the lookup
                            ' of the name fails, oznNazMera keeps its previous value, which is an
                            ' empty string on the first pass.
                            oznNazMera = QueryMeasuresInMDX(prviMem).MeasureName
                        Catch exx As Exception
                        End Try
                        ' Data column i is paired with Groups.Item(i - 1), so Data's second
                        ' dimension is expected to start at 1.
                        For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                            tot = 0
                            Dim gr1 As GroupSetter = Nothing
                            Try
                                ' A missing or dummy GroupSetter jumps to Preskoci with tot = 0.
                                ' That column charts as zero and kolona does not advance, so
                                ' kolona counts only real groups and selects the measure's own
                                ' column. Example: groups A, dummy, B read kolona 1, nothing, then
                                ' kolona 2. If the lookup throws, summing still runs with kolona
                                ' unchanged.
                                gr1 = GroupSetters(Groups.Item(i - 1), oznNazMera)
                                If Not (gr1 Is Nothing) Then
                                    If gr1.IsItDummy Then
                                        GoTo Preskoci
                                    End If
                                Else
                                    GoTo Preskoci
                                End If
                                kolona = kolona + 1
                            Catch ex As Exception
                            End Try

                            ' Sums rows 1 to the upper bound of the measure's first dimension in
                            ' column kolona, counting only rows visible in Grid, or all rows when
                            ' Grid is Nothing. Example: values 4, 6 and 10 with row 2 hidden give
                            ' 14.
                            For ctr As Integer = 1 To QueryGraphSviMemberiKojeImam(prviMem).Data.GetUpperBound(0)
                                If Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + ctr).Visible Then
                                    tot = tot + CType(QueryGraphSviMemberiKojeImam(prviMem).Data.GetValue(ctr, kolona), Double)
                                End If
                            Next
Preskoci:
                            ' The total is written to Data row prviMem + 1, so later reads of Data
                            ' see it. j advances for skipped columns as well, which keeps Y values
                            ' aligned with Data columns.
                            Data.SetValue(tot, prviMem + 1, i)
                            dvaNizaData(j) = tot
                            j = j + 1

                        Next

                        Grupa.X.CopyDataIn(dvaNiza)
                        Grupa.Y.CopyDataIn(dvaNizaData)

                        ' Here LegendLabels is indexed by prviMem itself, and the label is set
                        ' only when that index is in range.
                        If prviMem < Me.LegendLabels.Count Then
                            Grupa.Label = Me.LegendLabels.Item(prviMem).Value
                            Grupa.TooltipTextLegend = Me.LegendLabels.Item(prviMem).Value
                        End If
                    Next
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Checks IsAllMeasure, IsPareto and IsStDev in that order, and the first one that is true
        ''' chooses the drawing method. Otherwise Data is drawn directly, one series per row.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
            If IsAllMeasure Then
                SetChartDataFor2DGraph_AllMeasure(Grid)
            ElseIf IsPareto Then
                SetChartDataFor2DGraph_Pareto(Grid)
            ElseIf IsStDev Then
                SetChartDataFor2DGraph_StDev(Grid)
            ElseIf (1 = 0) Then
                SetChartDataFor2DGraph_StDevSet(Grid)
            Else
                Try
                    If (Data Is Nothing) Then
                        Return
                    End If

                    If (Data.Rank <> 2) Then
                        Return
                    End If

                    Dim i, j, k As Integer

                    ' Series and point counts come from Data's two dimensions. For example, a 1..3
                    ' by 1..12 array gives three series of twelve points.
                    mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1

                    mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                    If (1 = 0) Then
                        If (1 = 1) Then
                            For i = 1 To mvarDataSeries
                                Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                                Dim dvaNiza(mvarDataPoints - 1) As Double
                                Dim dvaNizaData(mvarDataPoints - 1) As Double

                                For j = 1 To mvarDataPoints
                                    dvaNiza(j - 1) = j
                                Next

                                Dim dataval As Double

                                k = 0
                                For j = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                                    dataval = CType(Data.GetValue(i, j), Double)
                                    dvaNizaData(k) = CType(Data.GetValue(i, j), Double)
                                    k = k + 1
                                Next

                                Grupa.X.CopyDataIn(dvaNiza)
                                Grupa.Y.CopyDataIn(dvaNizaData)
                                If i <= Me.LegendLabels.Count Then
                                    Grupa.Label = Me.LegendLabels(i - 1).Value
                                End If
                            Next

                        Else
                            For i = 1 To mvarDataSeries
                                Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                                Dim dvaNiza(mvarDataPoints - 1) As Double
                                Dim dvaNizaData(mvarDataPoints - 1) As Double

                                For j = 1 To mvarDataPoints
                                    dvaNiza(j - 1) = j
                                Next

                                k = 0
                                For j = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                                    dvaNizaData(k) = CType(Data.GetValue(i, j), Double)
                                    k = k + 1
                                Next

                                Grupa.X.CopyDataIn(dvaNiza)
                                Grupa.Y.CopyDataIn(dvaNizaData)

                                If i <= Me.LegendLabels.Count Then
                                    Grupa.Label = Me.LegendLabels.Item(i - 1).Value
                                End If
                            Next
                        End If
                    Else
                        ' Each Data row i becomes a series in group 0 when its Grid row is visible
                        ' or Grid is Nothing. Its Y values are the row's columns in order and its
                        ' X values are 1..mvarDataPoints.
                        For i = 1 To mvarDataSeries
                            If Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + i).Visible Then
                                Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                                Dim dvaNiza(mvarDataPoints - 1) As Double
                                Dim dvaNizaData(mvarDataPoints - 1) As Double

                                For j = 1 To mvarDataPoints
                                    dvaNiza(j - 1) = j
                                Next

                                k = 0
                                For j = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                                    dvaNizaData(k) = CType(Data.GetValue(i, j), Double)
                                    k = k + 1
                                Next

                                Grupa.X.CopyDataIn(dvaNiza)
                                Grupa.Y.CopyDataIn(dvaNizaData)

                                ' A label is assigned only while i is within LegendLabels, so rows
                                ' beyond that count appear unlabelled.
                                If i <= Me.LegendLabels.Count Then
                                    Grupa.Label = Me.LegendLabels.Item(i - 1).Value
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Draws Data as one series per visible row. It then sets StDev from descriptive statistics
        ''' over the whole Data array, which includes rows hidden in Grid.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_StDevSet(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                If (Data Is Nothing) Then
                    Return
                End If

                If (Data.Rank <> 2) Then
                    Return
                End If

                Dim i, j, k As Integer

                mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1

                mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                Dim DS As DescriptiveStatistics = Nothing

                ' Group 0 is set to an unstacked XY plot, and that setting stays on the control
                ' after this call.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
                If (1 = 0) Then

                Else
                    For i = 1 To mvarDataSeries
                        If Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + i).Visible Then
                            Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                            Dim dvaNiza(mvarDataPoints - 1) As Double
                            Dim dvaNizaData(mvarDataPoints - 1) As Double

                            For j = 1 To mvarDataPoints
                                dvaNiza(j - 1) = j
                            Next

                            k = 0
                            For j = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                                Dim DuD As Double = CType(Data.GetValue(i, j), Double)
                                dvaNizaData(k) = CType(Data.GetValue(i, j), Double)
                                k = k + 1
                            Next

                            Grupa.X.CopyDataIn(dvaNiza)
                            Grupa.Y.CopyDataIn(dvaNizaData)

                            If i <= Me.LegendLabels.Count Then
                                Grupa.Label = Me.LegendLabels(i - 1).Value
                            End If
                        End If
                    Next
                End If

                ' arr refers to Data, so the statistic covers every element regardless of Grid
                ' visibility. If anything earlier throws, StDev keeps its previous value.
                Dim arr As System.Array = Data

                If DS Is Nothing Then
                    DS = New DescriptiveStatistics()
                    DS.SetData(arr)
                    StDev = DS.StdDev
                Else
                    DS.SetData(arr)
                    StDev = DS.StdDev
                End If

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds one series per Data row i from member QueryGraphSviMemberiKojeImam(i - 1). For
        ''' each group, that member's visible rows are summed, and the total is stored in Data(i,
        ''' gg2) and charted.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_AllMeasure(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                If (Data Is Nothing) Then
                    Return
                End If

                If (Data.Rank <> 2) Then
                    Return
                End If

                Dim i, j As Integer

                mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1

                mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                Dim GroupCount As Integer = 0

                GroupCount = Groups.Count
                Dim MeasureCounter As Integer = 0
                For i = 1 To mvarDataSeries
                    Dim Grupa As ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                    Dim dvaNiza(mvarDataPoints - 1) As Double
                    Dim dvaNizaData(mvarDataPoints - 1) As Double

                    ' X positions are 1..Groups.Count, and any positions past that stay 0.
                    For j = 1 To GroupCount
                        dvaNiza(j - 1) = j
                    Next

                    Dim GroupCounter As Integer = 0
                    j = 0
                    Dim gg2 As Integer = 1
                    MeasureCounter = 0
                    ' Decrementing GroupCounter before a skip makes Next revisit the same member
                    ' column while gg2 moves to the next group. Example: member columns 1..2 with
                    ' groups A, dummy, B give Data columns 1, 2 and 3, where column 2 is zero. The
                    ' loop's end bound is read once, at its start.
                    For GroupCounter = QueryGraphSviMemberiKojeImam(i - 1).Data.GetLowerBound(1) To QueryGraphSviMemberiKojeImam(i - 1).Data.GetUpperBound(1)
                        If GroupCounter < QueryGraphSviMemberiKojeImam(i - 1).Data.GetLowerBound(1) Then GroupCounter = QueryGraphSviMemberiKojeImam(i - 1).Data.GetLowerBound(1)
                        Dim tot As Double = 0
                        Try
                            ' The measure name comes from member i - 1, but the group list comes
                            ' from the member at index mvarDataSeries. The collection must
                            ' therefore hold at least mvarDataSeries + 1 members, or the lookup
                            ' throws into the Catch.
                            Dim ss As String = QueryGraphSviMemberiKojeImam(i - 1).QueryMeasuresInMDX(i - 1).MeasureName
                            Dim gr1 As GroupSetter = Nothing
                            gr1 = GroupSetters(QueryGraphSviMemberiKojeImam(mvarDataSeries).Groups.Item(gg2 - 1), ss)
                            If Not (gr1 Is Nothing) Then
                                If gr1.IsItDummy Then
                                    ' suppress dummy
                                    GroupCounter = GroupCounter - 1
                                    GoTo Preskoci
                                Else
                                    MeasureCounter = MeasureCounter + 1
                                End If
                            Else
                                GroupCounter = GroupCounter - 1
                                GoTo Preskoci
                            End If
                        Catch ex As Exception
                        End Try
                        For vb6 As Integer = 1 To QueryGraphSviMemberiKojeImam(i - 1).Data.GetUpperBound(0)
                            If Grid Is Nothing OrElse Grid.Rows(Grid.Rows.Fixed - 1 + vb6).Visible Then
                                Try
                                    ' MeasureCounter, not GroupCounter, picks the column, so dummy
                                    ' groups consume no column. A cell that cannot be cast is left
                                    ' out by the inner Catch.
                                    Dim sperance As Double = CType(QueryGraphSviMemberiKojeImam(i - 1).Data.GetValue(vb6, MeasureCounter), Double)
                                    tot = tot + sperance
                                Catch ex As Exception
                                End Try
                            End If
                        Next
Preskoci:
                        ' gg2 counts every group, including skipped ones, so Data must have at
                        ' least as many columns as groups visited, and the same holds for
                        ' dvaNizaData.
                        Data.SetValue(tot, i, gg2)
                        dvaNizaData(j) = tot
                        gg2 = gg2 + 1
                        j = j + 1
                    Next

                    Grupa.X.CopyDataIn(dvaNiza)
                    Grupa.Y.CopyDataIn(dvaNizaData)

                    ' Labels use the zero-based index i - 1, and rows past the label count stay
                    ' unlabelled.
                    If i <= Me.LegendLabels.Count Then
                        Grupa.Label = Me.LegendLabels.Item(i - 1).Value
                    End If
                Next

            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
