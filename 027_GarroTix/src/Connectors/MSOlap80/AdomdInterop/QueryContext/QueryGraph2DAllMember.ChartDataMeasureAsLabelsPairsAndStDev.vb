' Fills a two-group chart for a pair of measures and works out its Y ranges. The measure-as-labels
' routine adds one group-0 series for each visible row of the first measure's member data. It then
' rebuilds group 1 as a single series of per-column totals of the second measure, writes those
' totals back into Data, and derives two axis ranges from per-column sums of each measure. The
' standard-deviation routine plots, for each Data column, the mean of the visible rows together
' with a band one standard deviation below and above it. Both routines read the same shared state:
' Data, the grid's row visibility, Groups with their GroupSetters, and the per-measure member
' objects. Both swallow every exception.
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports System.Math
Imports GarroTix.Strings
Imports C1.Win.C1Chart
Imports GarroTix.CP3

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject


        ''' <summary>
        ''' Builds the measure-as-labels chart and fills mvarMinY_Series1/mvarMaxY_Series1 and
        ''' mvarMinY/mvarMaxY. Row visibility is always read from Me.Grid, and when Grid is Nothing
        ''' every row counts.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_MeasureAsLabels_MP_U(gg As C1FlexGrid)

            Dim KoristitiIndexMeasure, k, LoopCounter, BrojObradjenihVrijednostiIliUkupnoPodataka As Int32
            Dim Series1MoramDodatiAutomagically As Boolean

            Dim MaksimalniBrojPodatakaMeasure As Int32
            Dim IndeksSeriesMeasure_MAX As Int32
            Dim FormToUse, LabelZaPrikaz As String

            Dim KoristitiIndexMember1, KoristitiIndexMember2 As Int32

            Try
                ' Data must be a two-dimensional array, and anything else leaves the chart as it
                ' was.
                If Me.Data Is Nothing Then Exit Sub
                If Not (Me.Data.Rank = 2) Then Exit Sub

                ' Data rows count as series and Data columns as chart points. mvarDataPoints also
                ' sizes every X and Y array below.
                mvarDataSeries = (Me.Data.GetUpperBound(0) - Me.Data.GetLowerBound(0)) + 1
                mvarDataPoints = (Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1)) + 1

                ' Everything from an earlier draw is cleared first (labels, both groups' series
                ' and the X and Y value labels), so the series index counted below starts at 0.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()

                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                End If

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
                End If

                FormToUse = Me.QueryGraphSviMemberiKojeImam(Me.Measure2index).FormatToUse

                Dim mojMember1 As QueryGraph2DAllMember
                Dim mojMember2 As QueryGraph2DAllMember


                mojMember1 = Me.QueryGraphSviMemberiKojeImam(Measure1index)
                mojMember2 = Me.QueryGraphSviMemberiKojeImam(Measure2index)

                ' uzme one mojMember-e koji ima vise podataka za Series2 ( son mora pokazati vise podataka )

                MaksimalniBrojPodatakaMeasure = 0
                IndeksSeriesMeasure_MAX = 0

                ' The member with the larger row upper bound sets how many rows the summing passes
                ' below walk, and its legend labels name the group-0 series. A tie goes to measure
                ' 2. For example, upper bounds 5 and 3 give 5 and Measure1index.
                If mojMember1.Data.GetUpperBound(0) > mojMember2.Data.GetUpperBound(0) Then
                    MaksimalniBrojPodatakaMeasure = mojMember1.Data.GetUpperBound(0)
                    IndeksSeriesMeasure_MAX = Measure1index
                Else
                    MaksimalniBrojPodatakaMeasure = mojMember2.Data.GetUpperBound(0)
                    IndeksSeriesMeasure_MAX = Measure2index
                End If

                Dim VrijednostZaIspis As Double
                VrijednostZaIspis = 0

                Dim BrojGrupaMaxMeasure As Int32
                BrojGrupaMaxMeasure = 0
                LabelZaPrikaz = ""

                ' Groups.Count sets how many X positions are numbered from 1, and any positions
                ' past it stay 0.
                BrojGrupaMaxMeasure = Groups.Count

                KoristitiIndexMember2 = 0
                Series1MoramDodatiAutomagically = False
                KoristitiIndexMember1 = 0

                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData Is Nothing AndAlso _
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.RemoveAll()
                End If

                Dim Series2DoMe As ChartDataSeries
                ' This group-1 series is dropped again when group 1 is cleared in the totals block
                ' further down, so only the measure-2 series added there stays in group 1.
                Series2DoMe = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()


                Dim X2(mvarDataPoints - 1), Y2(mvarDataPoints - 1) As Double
                For k = 1 To BrojGrupaMaxMeasure
                    X2(k - 1) = k
                Next

                Dim UkupnaMeasureVrijednost As Double
                UkupnaMeasureVrijednost = 0

                ' Start values of minus and plus 10^30 mean nothing has been seen yet. MAX only
                ' moves on a non-negative column sum and MIN only on a negative one, so with no
                ' negative sums MIN stays positive, which the range choice below relies on.
                Dim EkstremnaVrijednostSeries_1_MAX As Double = -10 ^ 30
                Dim EkstremnaVrijednostSeries_1_MIN As Double = 10 ^ 30

                Dim IndexInSeriesCollection As Int32 = 0

                Dim IndexGroupe As Int32

                ' Adds one group-0 series per row of the measure-1 member data. Member row
                ' IndexGroupe + 1 is grid row Fixed + IndexGroupe, and hidden rows get no series.
                For IndexGroupe = 0 To mojMember1.Data.GetUpperBound(0) - 1

                    KoristitiIndexMember1 = Measure1index
                    KoristitiIndexMember2 = Measure2index

                    If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + IndexGroupe).Visible Then Continue For

                    Dim Series1DoMe As ChartDataSeries
                    ' Series are added only for visible rows, so IndexInSeriesCollection, which
                    ' counts them, stays equal to this new series' index in group 0.
                    Series1DoMe = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                    Dim X1(mvarDataPoints - 1), Y1(mvarDataPoints - 1) As Double
                    For k = 1 To BrojGrupaMaxMeasure
                        X1(k - 1) = k
                    Next

                    ' The Y slot index restarts for each series.
                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0
                    Dim BrojGrupeULoopu As Int32 = 0
                    Dim BrojObradjenihVrijednostiIliUkupnoPodatakaPoMeasureima As Int32 = 0

                    Try
                        LabelZaPrikaz = QueryMeasuresInMDX(KoristitiIndexMeasure).MeasureName
                    Catch ex As Exception

                    End Try

                    UkupnaMeasureVrijednost = 0

                    ' Walks the Data columns. Groups is indexed from 0, so column LoopCounter maps
                    ' to Groups(LoopCounter - 1), which expects Data's second dimension to start
                    ' at 1.
                    For LoopCounter = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                        VrijednostZaIspis = 0

                        Try
                            Dim GS As GroupSetter = Nothing
                            ' The setter for this group and measure 1 decides the point. No setter
                            ' means the column gets no point at all, a dummy gives a 0 point, and
                            ' a real one gives the member value. If the lookup throws, the flag
                            ' keeps its value from the previous column.
                            GS = (Me.GroupSetters(Groups(LoopCounter - 1), QueryMeasuresInMDX(Measure1index).MeasureName))

                            If Not GS Is Nothing Then
                                If GS.IsItDummy Then _
                                    Series1MoramDodatiAutomagically = True _
                                Else _
                                Series1MoramDodatiAutomagically = False
                            Else

                                Series1MoramDodatiAutomagically = True
                                Continue For


                            End If

                            ' BrojGrupeULoopu counts groups that have a setter, dummy or not, and
                            ' it is the column read from the member data. Groups without a setter
                            ' therefore take up no column there. For example, setters real,
                            ' missing, real read member columns 1 and 2 into two points.
                            BrojGrupeULoopu += 1

                        Catch ex As Exception

                        End Try

                        ' ako je podataka kraća dolazi do značajnih objektnih razmimoilaženja
                        If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + IndexGroupe).Visible Then Continue For

                        If Series1MoramDodatiAutomagically Then VrijednostZaIspis = 0 _
                        Else VrijednostZaIspis = CDbl(QueryGraphSviMemberiKojeImam(Measure1index).Data.GetValue(IndexGroupe + 1, BrojGrupeULoopu))
                        ' Y1 is filled only up to the number of points produced. Trailing slots
                        ' stay 0 and still plot at their X positions.
                        Y1(BrojObradjenihVrijednostiIliUkupnoPodataka) = VrijednostZaIspis

                        BrojObradjenihVrijednostiIliUkupnoPodataka += 1

                    Next

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Series1DoMe.X.CopyDataIn(X1)
                    Series1DoMe.Y.CopyDataIn(Y1)
                    ' The label is taken from the legend labels of the member chosen at the top,
                    ' indexed by row position, not by the count of visible series.
                    Series1DoMe.Label = QueryGraphSviMemberiKojeImam(IndeksSeriesMeasure_MAX).LegendLabels(IndexGroupe).Value
                    Series1DoMe.TooltipTextLegend = QueryGraphSviMemberiKojeImam(IndeksSeriesMeasure_MAX).LegendLabels(IndexGroupe).Value

                    ' Sets the same label again through the series list. IndexInSeriesCollection
                    ' equals Series1DoMe's index because group 0 was emptied and only this loop
                    ' adds to it.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(IndexInSeriesCollection).Label = Series1DoMe.Label
                    IndexInSeriesCollection += 1
                Next


                ' First range pass. For each Data column it sums measure 2's member values over
                ' rows 1 to MaksimalniBrojPodatakaMeasure, skipping hidden rows and reading 0
                ' where the group setter is missing or dummy.
                For IndexGroupe = 0 To mvarDataPoints - 1

                    KoristitiIndexMember1 = Measure1index
                    KoristitiIndexMember2 = Measure2index

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Dim BrojGrupeULoopu2 As Int32 = 0
                    Dim BrojObradjenihVrijednostiIliUkupnoPodataka2 As Int32 = 0

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Dim UkupnaMeasureVrijednost2 As Double = 0
                    Dim BrojGrupeULoopuMember1 As Int32

                    ' An exception outside the setter lookup ends this column's loop and keeps the
                    ' partial sum. One example is reading past measure 2's rows when measure 1 has
                    ' more.
                    Try
                        IndexInSeriesCollection = 0

                        For BrojGrupeULoopuMember1 = 1 To MaksimalniBrojPodatakaMeasure
                            VrijednostZaIspis = 0

                            If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + BrojGrupeULoopuMember1 - 1).Visible Then Continue For

                            ' Here the row number doubles as the group index: the setter looked up
                            ' is that of Groups(row - 1), and the member value read is at (row,
                            ' column + 1).
                            IndexInSeriesCollection = BrojGrupeULoopuMember1

                            Try
                                Dim GS As GroupSetter = Nothing
                                GS = (Me.GroupSetters(Groups(IndexInSeriesCollection - 1), QueryMeasuresInMDX(Measure2index).MeasureName))

                                If Not GS Is Nothing Then
                                    If GS.IsItDummy Then Series1MoramDodatiAutomagically = True _
                                    Else Series1MoramDodatiAutomagically = False
                                Else
                                    Series1MoramDodatiAutomagically = True
                                End If

                                BrojObradjenihVrijednostiIliUkupnoPodataka2 += 1

                            Catch ex As Exception

                            End Try

                            ' ako je podataka kraća dolazi do značajnih objektnih razmimoilaženja
                            If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + IndexInSeriesCollection - 1).Visible Then Continue For
                            If Series1MoramDodatiAutomagically Then VrijednostZaIspis = 0 _
                            Else VrijednostZaIspis = CDbl(QueryGraphSviMemberiKojeImam(Measure2index).Data.GetValue(IndexInSeriesCollection, IndexGroupe + 1))
                            UkupnaMeasureVrijednost2 += VrijednostZaIspis

                        Next

                    Catch ex As Exception

                    End Try

                    ' Only the largest non-negative sum and the smallest negative sum are kept.
                    ' For example, column sums 12, -3, 7 give MAX 12 and MIN -3.
                    If UkupnaMeasureVrijednost2 >= 0 Then
                        If EkstremnaVrijednostSeries_1_MAX < UkupnaMeasureVrijednost2 Then EkstremnaVrijednostSeries_1_MAX = UkupnaMeasureVrijednost2
                    ElseIf UkupnaMeasureVrijednost2 < 0 Then
                        If EkstremnaVrijednostSeries_1_MIN > UkupnaMeasureVrijednost2 Then EkstremnaVrijednostSeries_1_MIN = UkupnaMeasureVrijednost2
                    End If
                Next

                Try

                    ' This block rebuilds group 1 as the measure-2 total series and clears the
                    ' second Y axis's value labels. An exception here is swallowed, and the range
                    ' passes below still run.
                    mvarDataPoints = (Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1)) + 1

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()

                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                    If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.ValueLabels.Count > 0 Then
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.ValueLabels.Clear()
                    End If

                    VrijednostZaIspis = 0

                    BrojGrupaMaxMeasure = 0
                    LabelZaPrikaz = ""

                    Dim mm As Int32

                    ' The loop runs only for mm = 2, so Measure2index is drawn into chart group mm
                    ' - 1 = 1.
                    For mm = 2 To 2

                        If mm = 1 Then
                            KoristitiIndexMeasure = Measure1index
                        ElseIf mm = 2 Then
                            KoristitiIndexMeasure = Measure2index
                        End If

                        Dim Series2DoMeZaMeasure As ChartDataSeries
                        Series2DoMeZaMeasure = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(mm - 1).ChartData.SeriesList.AddNewSeries()

                        Dim X2Measure(mvarDataPoints - 1), Y2Measure(mvarDataPoints - 1) As Double
                        For k = 1 To mvarDataPoints
                            X2Measure(k - 1) = k
                        Next

                        BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                        Dim BrojGrupeULoopu As Int32 = 0
                        Dim BrojObradjenihVrijednostiIliUkupnoPodatakaPoMeasureima As Int32

                        Try
                            ' LabelZaPrikaz also serves as the measure name for the setter lookups
                            ' below.
                            LabelZaPrikaz = QueryMeasuresInMDX(KoristitiIndexMeasure).MeasureName

                        Catch ex As Exception

                        End Try

                        For LoopCounter = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                            VrijednostZaIspis = 0
                            Dim PreskocitiZbrajanje As Boolean = False

                            Try
                                Dim GS As GroupSetter = Nothing
                                GS = (Me.GroupSetters(Groups(LoopCounter - 1), LabelZaPrikaz))

                                If Not GS Is Nothing Then
                                    ' Unlike the first loop, a missing or dummy setter still
                                    ' yields a point, with value 0, and does not advance
                                    ' BrojGrupeULoopu. Only real setters take up a member-data
                                    ' column.
                                    PreskocitiZbrajanje = GS.IsItDummy
                                Else
                                    PreskocitiZbrajanje = True
                                End If

                                If Not PreskocitiZbrajanje Then BrojGrupeULoopu += 1

                            Catch ex As Exception

                            End Try

                            If Not PreskocitiZbrajanje Then
                                ' Sums every visible row of the measure's member data in the
                                ' column of the BrojGrupeULoopu-th real group. Member row r is
                                ' grid row Fixed - 1 + r.
                                For BrojObradjenihVrijednostiIliUkupnoPodatakaPoMeasureima = 1 To QueryGraphSviMemberiKojeImam(KoristitiIndexMeasure).Data.GetUpperBound(0)

                                    ' ako je podataka kraća dolazi do značajnih objektnih razmimoilaženja
                                    If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed - 1 + BrojObradjenihVrijednostiIliUkupnoPodatakaPoMeasureima).Visible Then Continue For
                                    VrijednostZaIspis += CDbl(QueryGraphSviMemberiKojeImam(KoristitiIndexMeasure).Data.GetValue(BrojObradjenihVrijednostiIliUkupnoPodatakaPoMeasureima, BrojGrupeULoopu))
                                Next
                            End If

                            ' The total lands in Data at row KoristitiIndexMeasure + 1 and column
                            ' LoopCounter. The sums are read from the member data, not from Data,
                            ' so writing them back cannot compound across calls.
                            Data.SetValue(VrijednostZaIspis, KoristitiIndexMeasure + 1, LoopCounter)

                            Y2Measure(BrojObradjenihVrijednostiIliUkupnoPodataka) = VrijednostZaIspis
                            BrojObradjenihVrijednostiIliUkupnoPodataka += 1

                        Next


                        Series2DoMeZaMeasure.X.CopyDataIn(X2Measure)
                        Series2DoMeZaMeasure.Y.CopyDataIn(Y2Measure)

                        ' The legend entry is indexed by measure number. With fewer entries than
                        ' that, the series keeps no label.
                        If KoristitiIndexMeasure <= LegendLabels.Count Then
                            Series2DoMeZaMeasure.Label = LegendLabels(KoristitiIndexMeasure).Value
                            Series2DoMeZaMeasure.TooltipTextLegend = LegendLabels(KoristitiIndexMeasure).Value
                        End If

                    Next


                Catch ex As Exception

                End Try


                Dim LabelTextBuffer As String = ""


                ' Sets the axis range from measure 2's column sums with 50% headroom. If MIN is
                ' still above 0, no sum was negative and the range is 0 to 1.5 × MAX: sums 10, 20
                ' give 0 to 30, and all-zero sums give 0 to 0. With no positive sum the range is
                ' 1.5 × MIN to 0, so -4, -8 give -12 to 0. Mixed signs scale both ends, so 20 and
                ' -4 give -6 to 30.
                If EkstremnaVrijednostSeries_1_MIN > 0 Then
                    mvarMinY_Series1 = 0
                    mvarMaxY_Series1 = EkstremnaVrijednostSeries_1_MAX * 1.5
                ElseIf EkstremnaVrijednostSeries_1_MAX <= 0 AndAlso EkstremnaVrijednostSeries_1_MIN <= 0 Then
                    mvarMaxY_Series1 = 0
                    mvarMinY_Series1 = EkstremnaVrijednostSeries_1_MIN * 1.5
                Else
                    mvarMinY_Series1 = EkstremnaVrijednostSeries_1_MIN * 1.5
                    mvarMaxY_Series1 = EkstremnaVrijednostSeries_1_MAX * 1.5
                End If

                ' The stacked range starts out equal to the plain one.
                mvarStackedMinY_Series1 = mvarMinY_Series1
                mvarStackedMaxY_Series1 = mvarMaxY_Series1


                ' Second range pass: the same column sums, now for measure 1, giving mvarMinY and
                ' mvarMaxY. The extremes are reset so the two passes stay independent.
                EkstremnaVrijednostSeries_1_MAX = -10 ^ 30
                EkstremnaVrijednostSeries_1_MIN = 10 ^ 30
                For IndexGroupe = 0 To mvarDataPoints - 1

                    KoristitiIndexMember1 = Measure1index
                    KoristitiIndexMember2 = Measure2index

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Dim BrojGrupeULoopu2 As Int32 = 0
                    Dim BrojObradjenihVrijednostiIliUkupnoPodataka2 As Int32 = 0

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Dim UkupnaMeasureVrijednost5 As Double = 0
                    Dim BrojGrupeULoopuMember2 As Int32

                    Try
                        For BrojGrupeULoopuMember2 = 1 To MaksimalniBrojPodatakaMeasure
                            VrijednostZaIspis = 0

                            Try
                                Dim GS As GroupSetter = Nothing
                                ' As in the first pass, the group comes from the row position, and
                                ' a missing or dummy setter makes that row add 0. The visibility
                                ' check comes after the lookup but before the read.
                                GS = (Me.GroupSetters(Groups(BrojGrupeULoopuMember2 - 1), QueryMeasuresInMDX(Measure1index).MeasureName))

                                If Not GS Is Nothing Then
                                    If GS.IsItDummy Then Series1MoramDodatiAutomagically = True _
                                    Else Series1MoramDodatiAutomagically = False
                                Else

                                    Series1MoramDodatiAutomagically = True

                                End If

                                BrojObradjenihVrijednostiIliUkupnoPodataka2 += 1

                            Catch ex As Exception

                            End Try

                            ' ako je podataka kraća dolazi do značajnih objektnih razmimoilaženja
                            If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + BrojGrupeULoopuMember2 - 1).Visible Then Continue For
                            If Series1MoramDodatiAutomagically Then VrijednostZaIspis = 0 _
                            Else VrijednostZaIspis = CDbl(QueryGraphSviMemberiKojeImam(Measure1index).Data.GetValue(BrojGrupeULoopuMember2, IndexGroupe + 1))
                            UkupnaMeasureVrijednost5 += VrijednostZaIspis
                        Next
                    Catch ex As Exception

                    End Try

                    If UkupnaMeasureVrijednost5 >= 0 Then
                        If EkstremnaVrijednostSeries_1_MAX < UkupnaMeasureVrijednost5 Then EkstremnaVrijednostSeries_1_MAX = UkupnaMeasureVrijednost5
                    ElseIf UkupnaMeasureVrijednost5 < 0 Then
                        If EkstremnaVrijednostSeries_1_MIN > UkupnaMeasureVrijednost5 Then EkstremnaVrijednostSeries_1_MIN = UkupnaMeasureVrijednost5
                    End If

                Next

                ' Same three cases as above, applied to measure 1's sums.
                If EkstremnaVrijednostSeries_1_MIN > 0 Then
                    mvarMinY = 0
                    mvarMaxY = EkstremnaVrijednostSeries_1_MAX * 1.5
                ElseIf EkstremnaVrijednostSeries_1_MAX <= 0 AndAlso EkstremnaVrijednostSeries_1_MIN <= 0 Then
                    mvarMaxY = 0
                    mvarMinY = EkstremnaVrijednostSeries_1_MIN * 1.5
                Else
                    mvarMinY = EkstremnaVrijednostSeries_1_MIN * 1.5
                    mvarMaxY = EkstremnaVrijednostSeries_1_MAX * 1.5
                End If

                mvarStackedMinY = mvarMinY
                mvarStackedMaxY = mvarMaxY

            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Plots, for each Data column, the mean of the visible rows as the first series and a band
        ''' one standard deviation below and above it as the second and third. All three are in
        ''' group 0. Values are read straight from Data over rows 1 to
        ''' MaksimalniBrojPodatakaMeasure.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_StDev(gg As C1FlexGrid)

            Dim k, BrojObradjenihVrijednostiIliUkupnoPodataka As Int32
            Dim PovecajGrupu As Boolean

            Dim MaksimalniBrojPodatakaMeasure As Int32
            Dim IndeksSeriesMeasure_MAX As Int32
            Dim FormToUse, LabelZaPrikaz As String

            Dim KoristitiIndexMember1, KoristitiIndexMember2 As Int32

            Try
                If Me.Data Is Nothing Then Exit Sub
                If Not (Me.Data.Rank = 2) Then Exit Sub

                ' mvarDataPoints sizes the three X and Y array pairs and the column loop below.
                mvarDataSeries = (Me.Data.GetUpperBound(0) - Me.Data.GetLowerBound(0)) + 1
                mvarDataPoints = (Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1)) + 1

                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()

                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                End If

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
                End If

                FormToUse = Me.QueryGraphSviMemberiKojeImam(Me.Measure2index).FormatToUse

                Dim mojMember1 As QueryGraph2DAllMember
                Dim mojMember2 As QueryGraph2DAllMember


                mojMember1 = Me.QueryGraphSviMemberiKojeImam(Measure1index)
                mojMember2 = Me.QueryGraphSviMemberiKojeImam(Measure2index)

                ' uzme one mojMember-e koji ima vise podataka za Series2 ( son mora pokazati vise podataka )

                MaksimalniBrojPodatakaMeasure = 0
                IndeksSeriesMeasure_MAX = 0

                ' The larger row upper bound of the two members bounds the row loops below, and a
                ' tie goes to measure 2.
                If mojMember1.Data.GetUpperBound(0) > mojMember2.Data.GetUpperBound(0) Then
                    MaksimalniBrojPodatakaMeasure = mojMember1.Data.GetUpperBound(0)
                    IndeksSeriesMeasure_MAX = Measure1index
                Else
                    MaksimalniBrojPodatakaMeasure = mojMember2.Data.GetUpperBound(0)
                    IndeksSeriesMeasure_MAX = Measure2index
                End If

                Dim VrijednostZaIspis As Double
                VrijednostZaIspis = 0

                Dim BrojGrupaMaxMeasure As Int32
                BrojGrupaMaxMeasure = 0
                LabelZaPrikaz = ""

                BrojGrupaMaxMeasure = Groups.Count

                KoristitiIndexMember2 = 0
                PovecajGrupu = False
                KoristitiIndexMember1 = 0

                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData Is Nothing AndAlso _
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList Is Nothing Then


                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.RemoveAll()

                End If

                Dim vSDDM As GarroTix.Math.Statistics.DescriptiveStatistics = Nothing

                ' FORMATIRANJE
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False


                ' Series order is mean, lower band, upper band. With stacking turned off above,
                ' each is drawn at its own Y value rather than added onto the one before.
                Dim Series1DoMe As ChartDataSeries = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim Series2DoMe As ChartDataSeries = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim Series3DoMe As ChartDataSeries = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim X1(mvarDataPoints - 1), Y1(mvarDataPoints - 1) As Double
                Dim X2(mvarDataPoints - 1), Y2(mvarDataPoints - 1) As Double
                Dim X3(mvarDataPoints - 1), Y3(mvarDataPoints - 1) As Double
                For k = 1 To mvarDataPoints
                    X1(k - 1) = k
                    X2(k - 1) = k
                    X3(k - 1) = k
                Next

                Dim UkupnaMeasureVrijednost As Double
                UkupnaMeasureVrijednost = 0

                Dim EkstremnaVrijednostSeries_1_MAX As Double = -10 ^ 30
                Dim EkstremnaVrijednostSeries_1_MIN As Double = 10 ^ 30

                Dim vBroj As Int32 = 0
                vBroj = 0

                Dim BrojGrupeULoopu As Int32
                ' Counts the visible rows first so the sample array can be sized exactly. Row r is
                ' visible when grid row Fixed + r - 1 is shown, or always when there is no grid.
                For BrojGrupeULoopu = 1 To MaksimalniBrojPodatakaMeasure

                    ' ako je podataka kraća dolazi do značajnih objektnih razmimoilaženja
                    If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + BrojGrupeULoopu - 1).Visible Then Continue For

                    vBroj += 1
                Next

                ' DEKLAARCIJA SDEVIJACIJA
                Dim mvSums As Int32() = {vBroj, 1}
                Dim mvUbounds As Int32() = {1, 1}
                ' Creates a vBroj × 1 Double array whose bounds both start at 1, matching the
                ' 1-based vBroj used in SetValue below. For example, 4 visible rows give indices
                ' (1,1) to (4,1).
                Dim vNewSD As System.Array = System.Array.CreateInstance(GetType(Double), mvSums, mvUbounds)

                vBroj = 0

                Dim IndexGroupe As Int32

                ' Each column is handled on its own. vBroj restarts at 0, and the visible rows
                ' overwrite the same slots of vNewSD, so no values carry over between columns.
                For IndexGroupe = 0 To mvarDataPoints - 1

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Dim BrojGrupeULoopu2 As Int32 = 0
                    Dim BrojObradjenihVrijednostiIliUkupnoPodataka2 As Int32 = 0

                    BrojObradjenihVrijednostiIliUkupnoPodataka = 0

                    Dim UkupnaMeasureVrijednost2 As Double = 0
                    Dim BrojGrupeULoopuMember1, BrojGrupeULoopuMember2 As Int32

                    Try
                        vBroj = 0

                        For BrojGrupeULoopuMember1 = 1 To MaksimalniBrojPodatakaMeasure
                            VrijednostZaIspis = 0

                            ' ako je podataka kraća dolazi do značajnih objektnih razmimoilaženja
                            If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + BrojGrupeULoopuMember1 - 1).Visible Then Continue For

                            vBroj += 1

                            If Not Me.Grid Is Nothing AndAlso Not Grid.Rows(Grid.Rows.Fixed + BrojGrupeULoopuMember1 - 1).Visible Then
                                BrojGrupeULoopuMember2 = 0
                            Else
                                ' Reads Data at (row, column + 1), which expects Data's second
                                ' dimension to start at 1. A cell that fails to convert ends this
                                ' column's loop with the partial sum kept.
                                VrijednostZaIspis = CDbl(Me.Data.GetValue(BrojGrupeULoopuMember1, IndexGroupe + 1))
                                vNewSD.SetValue(VrijednostZaIspis, vBroj, 1)
                                UkupnaMeasureVrijednost2 += VrijednostZaIspis
                            End If

                        Next
                    Catch exep As Exception
                    End Try

                    Dim MojaAvgSD As Double = 0.0
                    Dim xMySD As Double

                    Try
                        ' Mean of the visible rows. The division is done in Double, so with no
                        ' visible rows 0 / 0 gives NaN rather than throwing.
                        MojaAvgSD = UkupnaMeasureVrijednost2 / vBroj

                        Y1(IndexGroupe) = MojaAvgSD

                        ' One DescriptiveStatistics object is created on the first column and
                        ' reused after that, receiving each column's samples through SetData.
                        If vSDDM Is Nothing Then
                            vSDDM = New GarroTix.Math.Statistics.DescriptiveStatistics()
                            vSDDM.SetData(vNewSD)
                            xMySD = vSDDM.StdDev
                        Else
                            vSDDM.SetData(vNewSD)
                            xMySD = vSDDM.StdDev
                        End If

                        ' The band is the mean plus or minus one standard deviation. For example,
                        ' values 2, 4, 6 give mean 4, and a deviation s from StdDev places the
                        ' band at 4 - s and 4 + s.
                        Y2(IndexGroupe) = MojaAvgSD - xMySD  ' STANDARD DEVIATION
                        Y3(IndexGroupe) = MojaAvgSD + xMySD
                    Catch ex As Exception
                        ' Any failure in the mean or deviation step plots all three points for
                        ' this column at 0.
                        Y1(IndexGroupe) = 0
                        Y2(IndexGroupe) = 0
                        Y3(IndexGroupe) = 0
                    End Try

                Next

                ' All three series use X positions 1 to mvarDataPoints, so the band lines up with
                ' the mean at each column.
                Series1DoMe.X.CopyDataIn(X1)
                Series1DoMe.Y.CopyDataIn(Y1)

                Series2DoMe.X.CopyDataIn(X2)
                Series2DoMe.Y.CopyDataIn(Y2)

                Series3DoMe.X.CopyDataIn(X3)
                Series3DoMe.Y.CopyDataIn(Y3)

                Dim LabelTextBuffer As String = ""


            Catch ex As Exception
            End Try

        End Sub

    End Class
End Namespace
