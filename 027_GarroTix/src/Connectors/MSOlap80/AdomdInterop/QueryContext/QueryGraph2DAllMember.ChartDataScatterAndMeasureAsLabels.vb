' Two private routines of QueryGraph2DAllMember fill a C1Chart 2D control from the member's
' two-dimensional Data array and from two sibling members picked through
' QueryGraphSviMemberiKojeImam by Measure1index and Measure2index. Each routine first clears the
' chart's labels, the series of both chart groups and the axis value labels. It then builds one
' series per visible grid row, with one point per column; every column is checked through
' GroupSetters, using the column's group and a measure name. The scatter routine pairs measure 1
' values as X with measure 2 values as Y. The measure-as-labels routine plots measure 1 per row in
' group 0, puts per-column measure 2 totals with text labels in group 1, and finally writes the Y
' range fields from the column totals of both measures.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ClassMethods
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ClassMethods.MembersSelection
Imports GarroTix.Enums
Imports Microsoft.AnalysisServices
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ClassMethods.Visualization
Imports GarroTix.Common.Enumerations

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

#Region "Private Properties For Interface IQueryGraph2DStyle class"
#End Region


#Region "Drawing the 2D Scatter Chart"

    ''' <summary>
    ''' Draw Scatter Chart
    ''' </summary>
    ''' <param name="gg"></param>
    ''' <remarks></remarks>
    Private Sub SetChartDataFor2DGraph_Scatter(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
        ' The whole body sits in one Try with an empty Catch, so any exception ends drawing
        ' quietly and leaves the chart holding only the series added before it.
        Try
            If IsNothing(Data) Then Exit Sub
            ' Rows (dimension 0) become series and columns (dimension 1) become points, so only a
            ' two-dimensional Data array is drawn.
            If Data.Rank <> 2 Then Exit Sub

            ' Both counts are inclusive spans of the bounds: a Data array with bounds 1..5 by 1..3
            ' gives 5 series and 3 points; mvarDataPoints sizes the X and Y arrays below.
            mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
            mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

            'Clear the cells
            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
            ' Group 1 is emptied too, so no series from an earlier drawing stays beside the new
            ' group 0 series.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

            If (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            If (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

            Dim MaxSeriesCount As Integer
            Dim measureIndex As Integer
            ' Measure 1 supplies each point's X and measure 2 its Y; both Data arrays are read
            ' directly as (row, column).
            Dim Measure1 As QueryGraph2DAllMember = QueryGraphSviMemberiKojeImam(Measure1index)
            Dim Measure2 As QueryGraph2DAllMember = QueryGraphSviMemberiKojeImam(Measure2index)

            Dim maxDataIndex As Integer = 0
            Dim indexMeasure As Integer = 0

            ' The row count comes from the measure with the higher upper bound in dimension 0,
            ' with a tie going to measure 2; e.g. bounds 7 and 5 give maxDataIndex 7 and
            ' indexMeasure = Measure1index, whose LegendLabels later title the series.
            If Measure1.Data.GetUpperBound(0) > Measure2.Data.GetUpperBound(0) Then
                maxDataIndex = Measure1.Data.GetUpperBound(0)
                indexMeasure = Measure1index
            Else
                maxDataIndex = Measure2.Data.GetUpperBound(0)
                indexMeasure = Measure2index
            End If

            Dim YvalueToPass As Double = 0
            Dim idratno As Integer = 0
            Dim measureStringName As String = ""

            idratno = Groups.Count

            Dim indexM1 As Integer = 0
            Dim dummyMemberFound As Boolean = False
            Dim indexM2 As Integer = 0

            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList Is Nothing Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.RemoveAll()
            End If

            ' nivo1 counts only the series actually added, so it stays the position of cds in the
            ' group 0 list even when hidden rows make it differ from i.
            Dim nivo1 As Integer = 0

            ' Rows are walked 0-based but read from Data as i + 1, so data rows 1 through
            ' maxDataIndex are covered; grid row Fixed + i shows data row i + 1.
            For i As Integer = 0 To maxDataIndex - 1

                indexM1 = Me.Measure1index
                indexM2 = Me.Measure2index

                ' A row hidden in the grid gets no series at all, so filtering the grid removes
                ' that row from the chart.
                If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + i).Visible Then
                    Continue For
                End If

                Dim cds As C1.Win.C1Chart.ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                ' Both arrays start filled with 0, so any slot not written below plots as 0.
                Dim XValue() As Double = New Double(mvarDataPoints - 1) {}
                Dim YValue() As Double = New Double(mvarDataPoints - 1) {}

                Dim YIndex As Integer = 0
                Dim XIndex As Integer = 0
                Dim indexik As Integer = 0

                Try  'I don't know why sometimes there is an error here, better to wrap it
                    measureStringName = Me.QueryMeasuresInMDX(measureIndex).MeasureName
                Catch ex As Exception

                End Try

                ' First pass, for measure 1 into the X slots; Groups is read at adr - 1, so column
                ' 1 belongs to Groups(0).
                For adr As Integer = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    YvalueToPass = 0

                    Try
                        Dim gsRATNO As GroupSetter = Nothing
                        ' The setter is keyed by the column's group and measure 1's name; a dummy
                        ' setter marks a column with no real value for this measure, and it is
                        ' stored as 0.
                        gsRATNO = Me.GroupSetters(Groups(adr - 1), Me.QueryMeasuresInMDX(Me.Measure1index).MeasureName)
                        If Not gsRATNO Is Nothing Then
                            If gsRATNO.IsItDummy Then
                                dummyMemberFound = True
                            Else
                                dummyMemberFound = False
                            End If
                        Else
                            dummyMemberFound = True
                            ' A column with no setter for the first measure keeps its initial 0
                            ' in its X slot. Both indexes still advance, so later columns stay
                            ' on their own data and X slots.
                            XIndex += 1
                            YIndex += 1
                            Continue For
                        End If
                        ' XIndex advances only when the lookup returns without an exception.
                        XIndex += 1
                    Catch ex As Exception

                    End Try

                    If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + i).Visible Then
                        Continue For
                    End If

                    If dummyMemberFound Then
                        YvalueToPass = 0
                    Else
                        ' XIndex counts every column, so it is the 1-based
                        ' column read. Rows are read as i + 1 because the data rows start at 1.
                        YvalueToPass = CDbl(Me.QueryGraphSviMemberiKojeImam(Me.Measure1index).Data.GetValue(i + 1, XIndex))
                    End If

                    ' YIndex is the array slot and rises once per column, so slot k belongs to
                    ' column k + 1.
                    XValue(YIndex) = YvalueToPass
                    YIndex += 1
                Next

                ' Reset so the measure 2 pass writes its slots from 0 again, in step with the X
                ' slots.
                YIndex = 0

                ' Second pass, for measure 2; here a column without a setter is not skipped but
                ' marked dummy and stored as 0, while indexik still advances.
                For adr As Integer = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    YvalueToPass = 0

                    Try
                        Dim gsRATNO As GroupSetter = Nothing
                        gsRATNO = Me.GroupSetters(Groups(adr - 1), Me.QueryMeasuresInMDX(Me.Measure2index).MeasureName)

                        If Not gsRATNO Is Nothing Then
                            If gsRATNO.IsItDummy Then
                                dummyMemberFound = True
                            Else
                                dummyMemberFound = False
                            End If
                        Else
                            dummyMemberFound = True
                        End If

                        ' indexik does for measure 2 what XIndex did for measure 1: it is the
                        ' 1-based column read from Data.
                        indexik += 1
                    Catch ex As Exception

                    End Try

                    If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + i).Visible Then
                        Continue For
                    End If

                    If dummyMemberFound Then
                        YvalueToPass = 0
                    Else
                        ' Example: row i = 2 in the third column reads measure 2 Data(3, 3), which
                        ' pairs with measure 1 Data(3, 3) held in X slot 2.
                        YvalueToPass = CDbl(Me.QueryGraphSviMemberiKojeImam(Me.Measure2index).Data.GetValue(i + 1, indexik))
                    End If

                    YValue(YIndex) = YvalueToPass
                    YIndex += 1
                Next

                ' Point k of the series becomes (measure 1, measure 2) for column k + 1.
                cds.X.CopyDataIn(XValue)
                cds.Y.CopyDataIn(YValue)

                ' The title is the legend label at row i of the member chosen for the row count;
                ' LegendLabels is read 0-based by i.
                cds.Label = QueryGraphSviMemberiKojeImam(indexMeasure).LegendLabels(i).Value
                cds.TooltipTextLegend = QueryGraphSviMemberiKojeImam(indexMeasure).LegendLabels(i).Value
                ' Because group 0 was emptied before the loop, nivo1 addresses the series just
                ' added.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(nivo1).Label = cds.Label
                nivo1 += 1
            Next

            Dim measureString As String = ""

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draw MeasureAsLabels by the members of the column Dimension
    ''' </summary>
    ''' <param name="gg"></param>
    ''' <remarks></remarks>
    Private Sub SetChartDataFor2DGraph_MeasureAsLabels(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
        ' As in the scatter routine, the empty Catch ends the method quietly on any exception.
        Try
            If IsNothing(Data) Then Exit Sub
            If Data.Rank <> 2 Then Exit Sub

            mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
            mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

            'Clear the cells
            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
            ' Group 1 is cleared because it receives the totals series and the labels attach to
            ' it.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

            If (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            If (mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()


            ' Total labels use measure 2's format unless a MeasureAsLabelFormat is set.
            Dim labelFormat As String = Me.QueryGraphSviMemberiKojeImam(Me.Measure2index).FormatToUse
            Dim Measure1 As QueryGraph2DAllMember = QueryGraphSviMemberiKojeImam(Me.Measure1index)
            Dim Measure2 As QueryGraph2DAllMember = QueryGraphSviMemberiKojeImam(Me.Measure2index)

            Dim measureIndex As Integer
            Dim maxDataIndex As Integer = 0
            Dim indexMeasure As Integer = 0

            ' The row count and the legend member are chosen as in the scatter routine: the higher
            ' dimension 0 upper bound wins, and a tie goes to measure 2.
            If Measure1.Data.GetUpperBound(0) > Measure2.Data.GetUpperBound(0) Then
                maxDataIndex = Measure1.Data.GetUpperBound(0)
                indexMeasure = Measure1index
            Else
                maxDataIndex = Measure2.Data.GetUpperBound(0)
                indexMeasure = Measure2index
            End If

            Dim YvalueToPass As Double = 0
            Dim idratnoForSeriesCount As Integer = 0
            Dim measureStringName = ""

            ' Groups.Count is the number of X positions: the column with group k - 1 sits at X = k
            ' in both groups.
            idratnoForSeriesCount = Groups.Count


            Dim indexM1 As Integer = 0
            Dim dummyMemberFound As Boolean = False
            Dim indexM2 As Integer = 0

            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList Is Nothing Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.RemoveAll()
            End If

            ' cds0 is the only series of group 1, which is why the labels later attach to
            ' GroupIndex 1, SeriesIndex 0; it gets one point per column holding the measure 2
            ' total over visible rows.
            Dim cds0 As C1.Win.C1Chart.ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()

            Dim XValue0() As Double = New Double(mvarDataPoints - 1) {}
            Dim YValue0() As Double = New Double(mvarDataPoints - 1) {}

            ' With 4 groups the X values are 1, 2, 3, 4; Groups.Count must not exceed
            ' mvarDataPoints, or indexing the array throws into the outer Catch.
            For i As Integer = 1 To idratnoForSeriesCount
                XValue0(i - 1) = CDbl(i)
            Next

            Dim YvalueSumStackedForLabels As Double = 0
            ' Sentinels: the first nonnegative total replaces the max, and the first negative
            ' total replaces the min; either can keep its sentinel when no total of its sign
            ' occurs.
            Dim LabelMaxValueForStack As Double = -1.0E+30
            Dim LabelMinValueForStack As Double = 1.0E+30

            Dim nivo1 As Integer = 0

            ' One group 0 series per visible row, built from measure 1 only.
            For i As Integer = 0 To maxDataIndex - 1
                indexM1 = Me.Measure1index
                indexM2 = Me.Measure2index

                If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + i).Visible Then
                    Continue For
                End If

                Dim cds As C1.Win.C1Chart.ChartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                Dim XValue() As Double = New Double(mvarDataPoints - 1) {}
                Dim YValue() As Double = New Double(mvarDataPoints - 1) {}

                ' Every row series shares X positions 1..Groups.Count, so the points of different
                ' rows line up per column.
                For l As Integer = 1 To idratnoForSeriesCount
                    XValue(l - 1) = CDbl(l)
                Next l

                Dim YIndex As Integer = 0
                Dim XIndex As Integer = 0
                Dim indexik As Integer = 0

                Try  'I don't know why sometimes there is an error here, better to wrap it
                    measureStringName = Me.QueryMeasuresInMDX(measureIndex).MeasureName
                Catch ex As Exception

                End Try


                YvalueSumStackedForLabels = 0

                ' Measure 1 is read at (i + 1, XIndex) as in the scatter routine, but it goes into
                ' Y; a column without a setter leaves its slot at 0.
                For adr As Integer = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    YvalueToPass = 0

                    Try
                        Dim gsRATNO As GroupSetter = Nothing
                        gsRATNO = Me.GroupSetters(Groups(adr - 1), Me.QueryMeasuresInMDX(Me.Measure1index).MeasureName)
                        If Not gsRATNO Is Nothing Then
                            If gsRATNO.IsItDummy Then
                                dummyMemberFound = True
                            Else
                                dummyMemberFound = False
                            End If
                        Else
                            dummyMemberFound = True
                            XIndex += 1
                            YIndex += 1
                            Continue For
                        End If

                        XIndex += 1
                    Catch ex As Exception

                    End Try

                    If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + i).Visible Then
                        Continue For
                    End If

                    If dummyMemberFound Then
                        YvalueToPass = 0
                    Else
                        YvalueToPass = CDbl(Me.QueryGraphSviMemberiKojeImam(Me.Measure1index).Data.GetValue(i + 1, XIndex))
                    End If

                    YValue(YIndex) = YvalueToPass
                    YIndex += 1
                Next

                YIndex = 0

                cds.X.CopyDataIn(XValue)
                cds.Y.CopyDataIn(YValue)

                ' The series title comes from row i of the member chosen for the row count.
                cds.Label = QueryGraphSviMemberiKojeImam(indexMeasure).LegendLabels(i).Value
                cds.TooltipTextLegend = QueryGraphSviMemberiKojeImam(indexMeasure).LegendLabels(i).Value
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(nivo1).Label = cds.Label
                nivo1 += 1
            Next

            Dim YIndex2 As Integer

            ' Column pass: for each column xx, measure 2 is summed over the visible data rows
            ' 1..maxDataIndex.
            For xx As Integer = 0 To mvarDataPoints - 1
                indexM1 = Me.Measure1index
                indexM2 = Me.Measure2index


                YIndex2 = 0 'Treba da bude 0 !!!
                Dim YIndexLabels As Integer = 0
                Dim XIndex2 As Integer = 0
                YIndex2 = 0
                YvalueSumStackedForLabels = 0

                Try
                    Dim minIndex As Integer = 0

                    ' adr is a 1-based data row, so grid row Fixed + adr - 1 is the same row that
                    ' the series loop reached as i = adr - 1.
                    For adr As Integer = 1 To maxDataIndex

                        YvalueToPass = 0

                        If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + adr - 1).Visible Then
                            Continue For
                        End If

                        minIndex += 1
                        Try

                            Dim gsRATNO As GroupSetter = Nothing
                            ' The lookup depends only on column xx and measure 2, so the dummy
                            ' decision is the same for every row of the column.
                            gsRATNO = Me.GroupSetters(Groups(xx), Me.QueryMeasuresInMDX(Me.Measure2index).MeasureName)
                            If Not gsRATNO Is Nothing Then
                                If gsRATNO.IsItDummy Then
                                    dummyMemberFound = True
                                Else
                                    dummyMemberFound = False
                                End If
                            Else
                                dummyMemberFound = True
                            End If

                            XIndex2 += 1

                        Catch ex As Exception

                        End Try

                        If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + adr - 1).Visible Then
                            Continue For
                        End If

                        If dummyMemberFound Then
                            YvalueToPass = 0
                        Else
                            ' Example: column xx = 0 whose visible rows hold 5, -2 and 4 in
                            ' measure 2 gives a total of 7.
                            YvalueToPass = CDbl(Me.QueryGraphSviMemberiKojeImam(Me.Measure2index).Data.GetValue(adr, xx + 1))
                        End If

                        YvalueSumStackedForLabels += YvalueToPass
                    Next
                Catch ex As Exception

                End Try

                ' Nonnegative totals can only raise the max, and negative totals can only lower
                ' the min; totals 7, 12 and -3 give max 12 and min -3.
                If YvalueSumStackedForLabels >= 0 Then
                    If LabelMaxValueForStack < YvalueSumStackedForLabels Then LabelMaxValueForStack = YvalueSumStackedForLabels
                ElseIf YvalueSumStackedForLabels < 0 Then
                    If LabelMinValueForStack > YvalueSumStackedForLabels Then LabelMinValueForStack = YvalueSumStackedForLabels
                End If

                ' The total becomes point xx of cds0, placed at X = xx + 1.
                YValue0(xx) = YvalueSumStackedForLabels

                Dim rectLabel2 As C1.Win.C1Chart.Label = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.AddNewLabel
                ' A set MeasureAsLabelFormat overrides measure 2's own format for every total
                ' label.
                If Me.DoWeHaveMeasureAsLabelFormat Then
                    rectLabel2.Text = YvalueSumStackedForLabels.ToString(MeasureAsLabelFormat)
                Else
                    rectLabel2.Text = YvalueSumStackedForLabels.ToString(labelFormat)
                End If

                ' On an inverted chart the label sits east of its point; otherwise it sits north
                ' of it, offset by 10 and rotated 270 so the text runs vertically.
                If mvarIQueryGraph2DStyle.ShowInverted Then
                    rectLabel2.Compass = C1.Win.C1Chart.LabelCompassEnum.East  'This is new, and it Could cause Trouble
                Else
                    rectLabel2.Compass = C1.Win.C1Chart.LabelCompassEnum.North  'This is new, and it Could cause Trouble
                    rectLabel2.Offset = 10
                    rectLabel2.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate270    'This is new, we add vertical value also !!!!
                End If

                ' DataIndex attachment ties the label to point xx of the totals series, so the
                ' label follows that point.
                rectLabel2.AttachMethod = C1.Win.C1Chart.AttachMethodEnum.DataIndex
                rectLabel2.AttachMethodData.GroupIndex = 1
                rectLabel2.AttachMethodData.SeriesIndex = 0
                rectLabel2.AttachMethodData.PointIndex = xx
                rectLabel2.Visible = True
            Next

            cds0.X.CopyDataIn(XValue0)
            cds0.Y.CopyDataIn(YValue0)

            Dim measureString As String = ""

            ' Measure 2 totals set the Series1 range, with each bound scaled by 1.5. Totals up to
            ' 12 that are all nonnegative keep the min sentinel and give 0..18. All-negative
            ' totals down to -8 keep the max sentinel and give -12..0. Mixed totals of 12 and -3
            ' give -4.5..18. All-zero totals give 0..0.
            If LabelMaxValueForStack >= 0 AndAlso LabelMinValueForStack > 0 Then
                mvarMinY_Series1 = 0.0#
                mvarMaxY_Series1 = (LabelMaxValueForStack * 1.5)
            ElseIf LabelMaxValueForStack <= 0 AndAlso LabelMinValueForStack <= 0 Then
                mvarMaxY_Series1 = 0.0#
                mvarMinY_Series1 = (LabelMinValueForStack * 1.5)
            Else
                mvarMinY_Series1 = (LabelMinValueForStack * 1.5)
                mvarMaxY_Series1 = (LabelMaxValueForStack * 1.5)
            End If

            ' The stacked Series1 fields receive the same range.
            mvarStackedMinY_Series1 = mvarMinY_Series1
            mvarStackedMaxY_Series1 = mvarMaxY_Series1

            ' Sentinels are reset so the measure 1 totals are ranged on their own.
            LabelMaxValueForStack = -1.0E+30
            LabelMinValueForStack = 1.0E+30
            ' Second column pass, for measure 1, only to find its range; it adds no series or
            ' labels.
            For xx As Integer = 0 To mvarDataPoints - 1
                indexM1 = Me.Measure1index
                indexM2 = Me.Measure2index

                YIndex2 = 0 'Treba da bude 0 !!!
                Dim YIndexLabels As Integer = 0
                Dim minIndex As Integer = 0
                YIndex2 = 0
                YvalueSumStackedForLabels = 0

                Try
                    For adr As Integer = 1 To maxDataIndex

                        YvalueToPass = 0

                        Try

                            Dim gsRATNO As GroupSetter = Nothing
                            ' The setter is looked up before the visibility check here, but a
                            ' hidden row is still skipped before its value is added.
                            gsRATNO = Me.GroupSetters(Groups(xx), Me.QueryMeasuresInMDX(Me.Measure1index).MeasureName)
                            If Not gsRATNO Is Nothing Then
                                If gsRATNO.IsItDummy Then
                                    dummyMemberFound = True
                                Else
                                    dummyMemberFound = False
                                End If
                            Else
                                dummyMemberFound = True
                            End If

                            minIndex += 1
                        Catch ex As Exception

                        End Try

                        If Not Me.Grid Is Nothing AndAlso Not Me.Grid.Rows(Me.Grid.Rows.Fixed + adr - 1).Visible Then
                            Continue For
                        End If

                        If dummyMemberFound Then
                            YvalueToPass = 0
                        Else
                            ' Measure 1 is read at data row adr, column xx + 1, as measure 2 was
                            ' above.
                            YvalueToPass = CDbl(Me.QueryGraphSviMemberiKojeImam(Me.Measure1index).Data.GetValue(adr, xx + 1))
                        End If

                        YvalueSumStackedForLabels += YvalueToPass
                    Next
                Catch ex As Exception

                End Try

                If YvalueSumStackedForLabels >= 0 Then
                    If LabelMaxValueForStack < YvalueSumStackedForLabels Then LabelMaxValueForStack = YvalueSumStackedForLabels
                ElseIf YvalueSumStackedForLabels < 0 Then
                    If LabelMinValueForStack > YvalueSumStackedForLabels Then LabelMinValueForStack = YvalueSumStackedForLabels
                End If

            Next

            ' The same three branches turn the measure 1 totals into mvarMinY and mvarMaxY, again
            ' scaled by 1.5.
            If LabelMaxValueForStack >= 0 AndAlso LabelMinValueForStack > 0 Then
                mvarMinY = 0.0#
                mvarMaxY = (LabelMaxValueForStack * 1.5)
            ElseIf LabelMaxValueForStack <= 0 AndAlso LabelMinValueForStack <= 0 Then
                mvarMaxY = 0.0#
                mvarMinY = (LabelMinValueForStack * 1.5)
            Else
                mvarMinY = (LabelMinValueForStack * 1.5)
                mvarMaxY = (LabelMaxValueForStack * 1.5)
            End If

            ' The stacked fields take the same measure 1 range.
            mvarStackedMinY = mvarMinY
            mvarStackedMaxY = mvarMaxY

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
End Namespace
