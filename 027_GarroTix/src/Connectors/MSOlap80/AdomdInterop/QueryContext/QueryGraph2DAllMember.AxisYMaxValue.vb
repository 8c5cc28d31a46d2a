' Computes Y-axis ranges for a two-dimensional chart from the class's Data array, whose first
' dimension holds measures and whose second holds categories, and stores them in the class's mvar
' min and max fields, both stacked and unstacked. FindAxisYMaxValue is the public entry point: it
' tests the IsAllMeasure, IsPareto, IsStDev and IsWatterFalls flags in that order and otherwise
' runs the default calculation on chart group 0. Most range routines read the unstacked range from
' a chart group's data, sum positive and negative values per category for the stacked range, and
' pad both by 20%, skipping measures whose grid row is hidden. Each range routine here wraps its
' work in a Try that discards exceptions, so a failure partway leaves only the fields assigned
' before it. A routine that loads two measures into chart groups 0 and 1 and a helper for measure
' captions sit alongside.
Imports GarroTix.Connectors.ADOMD.DataTypes
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports SPSolution = GarroTix.CommonDefinitions.Solution.SolutionConstants

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

    ''' <summary>
    ''' Loads two measures from Data into the chart, one series per chart group, with X positions
    ''' 1..N and Y taken from that measure's row of Data. Previous labels, series and axis value
    ''' labels are cleared first so reloading does not stack duplicates.
    ''' </summary>
    Private Sub SetChartDataFor2DGraph_PairMeasure_BackUp(ByVal gg As C1.Win.C1FlexGrid.C1FlexGrid)
        Try
            Dim i, j, f, f2 As Integer
            Dim MyMeasureIndex As Integer
            Dim aSeries As C1.Win.C1Chart.ChartDataSeries
            Dim ALabels() As Double
            Dim AValues() As Double

            If Data Is Nothing Then Exit Sub

            If Data.Rank <> 2 Then Exit Sub

            mvarDataSeries = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
            ' The first-dimension count just computed is overwritten: exactly two series are
            ' plotted, the one for Measure1index in group 0 and the one for Measure2index in group
            ' 1.
            mvarDataSeries = 2
            mvarDataPoints = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1

            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

            For i = 1 To mvarDataSeries
                If i = 1 Then MyMeasureIndex = Measure1index
                If i = 2 Then MyMeasureIndex = Measure2index
                ' Series i goes to chart group i - 1, so the chart must have at least two groups
                ' or the second pass throws and the catch ends the load.
                aSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Item(i - 1).ChartData.SeriesList.AddNewSeries

                ReDim ALabels(mvarDataPoints - 1)

                ' X values are plain ordinals, e.g. 4 categories give X = 1, 2, 3, 4, independent
                ' of Data's own bounds.
                For j = 1 To mvarDataPoints
                    ALabels(j - 1) = j
                Next

                ReDim AValues(mvarDataPoints - 1)
                f2 = 0
                For f = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    ' Measure indexes are offset by one into Data's first dimension, so
                    ' Measure1index = 0 reads Data row 1.
                    AValues(f2) = Data.GetValue(MyMeasureIndex + 1, f)
                    f2 += 1
                Next
                aSeries.X.CopyDataIn(ALabels)
                aSeries.Y.CopyDataIn(AValues)

                ' The legend label is looked up with the same index as the measure, and only when
                ' the index is not past LegendLabels.Count; otherwise the series keeps no label.
                If MyMeasureIndex <= LegendLabels.Count Then
                    aSeries.Label = LegendLabels.Item(MyMeasureIndex).Value
                    aSeries.TooltipTextLegend = LegendLabels.Item(MyMeasureIndex).Value
                End If
            Next i
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns a measure unique name into its short caption; other names are returned unchanged. For
    ''' "[Measures].[Sales]", removing "].[" gives "[MeasuresSales]" (length 15), and Substring(9,
    ''' 5) yields "Sales". The cut at nine characters assumes the name begins with the "[Measures]"
    ''' prefix, although the test only checks that it appears somewhere.
    ''' </summary>
    Private Function GetMeasureCaption(ByVal MyMeasureUniqueName As String) As String
        GetMeasureCaption = MyMeasureUniqueName
        If GetMeasureCaption.ToUpper.Contains("[MEASURES]") Then
            GetMeasureCaption = Replace(GetMeasureCaption, "].[", "")
            GetMeasureCaption = GetMeasureCaption.Substring(9, GetMeasureCaption.Length - 1 - 9)
        End If
    End Function

    ''' <summary>
    ''' Computes ranges from Data alone, without reading the chart: a stacked maximum from
    ''' per-category sums and an unstacked min and max from the extreme single values.
    ''' </summary>
    Public Sub FindAxisYMaxValue1()
        Try
            ' The sentinels of plus and minus 1.0E+30 are replaced by the first real value
            ' compared.
            Dim d1 As Double = -1.0E+30
            Dim MeasuresCount As Integer = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
            Dim RowCount As Integer = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1
            Dim i, j As Integer


            Dim TotalStacked() As Double
            ReDim TotalStacked(RowCount - 1)

            ' Every positive measure value is summed per category, hidden grid rows not
            ' skipped. The margin is 10% rather than the 20% used elsewhere.
            For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                ' TotalStacked is zero-based while i runs over Data's second dimension, so that
                ' dimension is expected to start at 1; otherwise the index is out of range and the
                ' catch leaves every field untouched.
                TotalStacked(i - 1) = 0
                For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                    If CDbl(Data.GetValue(j, i)) >= 0 Then TotalStacked(i - 1) = TotalStacked(i - 1) + CDbl(Data.GetValue(j, i))
                Next
            Next


            Dim d2 As Double = 1.0E+30
            d1 = -1.0E+30

            For i = TotalStacked.GetLowerBound(0) To TotalStacked.GetUpperBound(0)
                If d1 < TotalStacked(i) Then d1 = TotalStacked(i)
            Next
            ' Example: category sums 5 and 7 give mvarStackedMaxY = 7 * 1.1 = 7.7. It is assigned
            ' before the second pass, so it survives a later failure.
            mvarStackedMaxY = d1 * 1.1

            Dim TotalMinStacked() As Double
            ReDim TotalMinStacked(RowCount - 1)

            Dim TotalMaxStacked() As Double
            ReDim TotalMaxStacked(RowCount - 1)

            ' Second pass: for each category, find the smallest (d2) and largest (d1) single
            ' measure value.
            For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                d2 = 1.0E+30
                d1 = -1.0E+30
                ' Both totals start at 0, so a Data array with no measures leaves them at 0 and
                ' later yields zero bounds.
                TotalMaxStacked(i - 1) = 0
                TotalMinStacked(i - 1) = 0
                For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                    If d2 > CDbl(Data.GetValue(j, i)) Then d2 = CDbl(Data.GetValue(j, i))
                    If d1 < CDbl(Data.GetValue(j, i)) Then d1 = CDbl(Data.GetValue(j, i))
                Next

                For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                    ' The equality scan stores the category's extreme values found above; some
                    ' measure always matches, so the stored values equal d2 and d1.
                    If d2 = CDbl(Data.GetValue(j, i)) Then
                        TotalMinStacked(i - 1) = d2
                    End If
                    If d1 = CDbl(Data.GetValue(j, i)) Then
                        TotalMaxStacked(i - 1) = d1
                    End If
                Next
            Next

            d2 = 1.0E+30
            d1 = -1.0E+30
            ' Overall maximum of the per-category maxima and overall minimum of the per-category
            ' minima.
            For i = TotalMaxStacked.GetLowerBound(0) To TotalMaxStacked.GetUpperBound(0)
                If d1 < TotalMaxStacked(i) Then d1 = TotalMaxStacked(i)
            Next
            For i = TotalMinStacked.GetLowerBound(0) To TotalMinStacked.GetUpperBound(0)
                If d2 > TotalMinStacked(i) Then d2 = TotalMinStacked(i)
            Next


            ' The axis is anchored at zero on the side with no data. Example: category values (5,
            ' -2) and (3, 4) give maxima 5 and 4 and minima -2 and 3, so mvarMaxY = 5.5 and
            ' mvarMinY = -2.2.
            If d1 > 0 Then mvarMaxY = d1 * 1.1 Else mvarMaxY = 0
            If d2 < 0 Then mvarMinY = d2 * 1.1 Else mvarMinY = 0

        Catch ex As Exception
        End Try
    End Sub

    '-----Measure as Label
    Private Sub FindAxisYMaxValue_MeasureAsLabel1()
        ' Computes ranges for two chart groups in two independent Try blocks, group 0 into the
        ' plain fields and group 1 into the _Series1 fields, so a failure in the first still lets
        ' the second run.
        Dim d1 As Double = -1.0E+30
        Dim d2 As Double = 1.0E+30
        Dim MeasuresCount As Integer
        Dim RowCount As Integer
        Try
            MeasuresCount = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
            RowCount = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1
            Dim i, j As Integer

            Dim TotalStacked() As Double
            ReDim TotalStacked(RowCount - 1)

            Dim TotalStacked_Neg() As Double
            ReDim TotalStacked_Neg(RowCount - 1)

            ' Stacking is switched off to read the group's unstacked data range, then switched on
            ' to read the stacked one; group 0 is left stacked whatever its earlier setting was.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
            Dim tempMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
            Dim tempMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True
            Dim tempStackedMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
            Dim tempStackedMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

            For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                TotalStacked(i - 1) = 0
                TotalStacked_Neg(i - 1) = 0

                For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                    ' Measure j maps to grid row Rows.Fixed - 1 + j, e.g. with one fixed row
                    ' measure 1 is grid row 1. Hidden rows are left out of both sums, and with no
                    ' Grid every measure counts.
                    If (Grid IsNot Nothing) AndAlso (Grid.Rows(Grid.Rows.Fixed - 1 + j).Visible = False) Then
                        Continue For
                    End If

                    If CDbl(Data.GetValue(j, i)) >= 0 Then TotalStacked(i - 1) = TotalStacked(i - 1) + CDbl(Data.GetValue(j, i))
                    ' Positive and negative values are summed separately, so the stacked range
                    ' covers the tallest column above zero and the deepest below it.
                    If CDbl(Data.GetValue(j, i)) < 0 Then TotalStacked_Neg(i - 1) = TotalStacked_Neg(i - 1) + CDbl(Data.GetValue(j, i))
                Next
            Next

            d2 = 1.0E+30
            d1 = -1.0E+30

            For i = TotalStacked.GetLowerBound(0) To TotalStacked.GetUpperBound(0)
                If d1 < TotalStacked(i) Then d1 = TotalStacked(i)
            Next
            ' With no categories d1 stays at its sentinel and the stacked maximum becomes
            ' -1.2E+30.
            mvarStackedMaxY = d1 * 1.2

            For i = TotalStacked_Neg.GetLowerBound(0) To TotalStacked_Neg.GetUpperBound(0)
                If d2 > TotalStacked_Neg(i) Then d2 = TotalStacked_Neg(i)
            Next
            mvarStackedMinY = d2 * 1.2

            ' Three cases on the chart's unstacked range: all positive puts the axis from 0 to max
            ' * 1.2 (MinY 2 and MaxY 10 give 0..12), all non-positive puts it from min * 1.2 to 0,
            ' and mixed signs pad both ends (-5..10 gives -6..12).
            If tempMaxY > 0 AndAlso tempMinY > 0 Then
                mvarMinY = 0
                mvarMaxY = tempMaxY * 1.2
            ElseIf tempMaxY <= 0 AndAlso tempMinY <= 0 Then
                mvarMaxY = 0
                mvarMinY = tempMinY * 1.2
            Else
                mvarMinY = tempMinY * 1.2
                mvarMaxY = tempMaxY * 1.2
            End If

            ' The same zero anchoring is applied to the stacked range; the empty Else leaves a
            ' range that crosses zero as computed.
            If mvarStackedMaxY > 0 AndAlso mvarStackedMinY > 0 Then
                mvarStackedMinY = 0
            ElseIf mvarStackedMaxY <= 0 AndAlso mvarStackedMinY <= 0 Then
                mvarStackedMaxY = 0
            Else
            End If
        Catch ex As Exception
        End Try

        Dim Measure1index As Integer = 0
        Dim Measure2index As Integer = 0

        MeasuresCount = 0
        RowCount = 0

        ' Bounds are reset because the first block may have changed them before failing.
        d1 = -1.0E+30
        d2 = 1.0E+30
        Try
            MeasuresCount = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
            RowCount = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1
            Dim i, j As Integer

            Dim TotalStacked() As Double
            ReDim TotalStacked(RowCount - 1)

            Dim TotalStacked_Neg() As Double
            ReDim TotalStacked_Neg(RowCount - 1)


            '----Measure as Label 

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Stacked = False
            ' Same calculation as above against chart group 1, which is also left stacked
            ' afterwards.
            Dim tempMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MaxY
            Dim tempMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MinY

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Stacked = True
            Dim tempStackedMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MaxY
            Dim tempStackedMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MinY


            For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                TotalStacked(i - 1) = 0
                TotalStacked_Neg(i - 1) = 0

                For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                    ' Group 1 uses the same measure-to-grid-row mapping, so hiding a row removes
                    ' that measure from both groups' stacked sums.
                    If (Grid IsNot Nothing) AndAlso (Grid.Rows(Grid.Rows.Fixed - 1 + j).Visible = False) Then
                        Continue For
                    End If

                    If CDbl(Data.GetValue(j, i)) >= 0 Then TotalStacked(i - 1) = TotalStacked(i - 1) + CDbl(Data.GetValue(j, i))
                    If CDbl(Data.GetValue(j, i)) < 0 Then TotalStacked_Neg(i - 1) = TotalStacked_Neg(i - 1) + CDbl(Data.GetValue(j, i))
                Next
            Next

            d2 = 1.0E+30
            d1 = -1.0E+30

            For i = TotalStacked.GetLowerBound(0) To TotalStacked.GetUpperBound(0)
                If d1 < TotalStacked(i) Then d1 = TotalStacked(i)
            Next
            ' Results for group 1 go only to the _Series1 fields, leaving the group 0 fields from
            ' the first block intact.
            mvarStackedMaxY_Series1 = d1 * 1.2

            For i = TotalStacked_Neg.GetLowerBound(0) To TotalStacked_Neg.GetUpperBound(0)
                If d2 > TotalStacked_Neg(i) Then d2 = TotalStacked_Neg(i)
            Next
            mvarStackedMinY_Series1 = d2 * 1.2

            If tempMaxY > 0 AndAlso tempMinY > 0 Then
                mvarMinY_Series1 = 0
                mvarMaxY_Series1 = tempMaxY * 1.2
            ElseIf tempMaxY <= 0 AndAlso tempMinY <= 0 Then
                mvarMaxY_Series1 = 0
                mvarMinY_Series1 = tempMinY * 1.2
            Else
                mvarMinY_Series1 = tempMinY * 1.2
                mvarMaxY_Series1 = tempMaxY * 1.2
            End If

            ' Zero anchoring for group 1's stacked range, matching the first block.
            If mvarStackedMaxY_Series1 > 0 AndAlso mvarStackedMinY_Series1 > 0 Then
                mvarStackedMinY_Series1 = 0
            ElseIf mvarStackedMaxY_Series1 <= 0 AndAlso mvarStackedMinY_Series1 <= 0 Then
                mvarStackedMaxY_Series1 = 0
            Else
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses one range calculation: the flags are checked in order IsAllMeasure, IsPareto,
    ''' IsStDev, IsWatterFalls, and the first one set wins, so a chart with two flags set uses the
    ''' earlier one.
    ''' </summary>
    Public Sub FindAxisYMaxValue()
        If IsAllMeasure Then
            FindAxisYMaxValue_AllMember()
        ElseIf IsPareto Then
            FindAxisYMaxValue_Pareto()
        ElseIf IsStDev Then
            FindAxisYMaxValue_StDev()
        ElseIf IsWatterFalls Then
            FindAxisYMaxValueWatterFall()
        Else
            ' Default calculation for chart group 0; the dispatch itself sits outside any Try,
            ' while this branch swallows its own exceptions.
            Dim d1 As Double = -1.0E+30
            Dim d2 As Double = 1.0E+30
            Try
                Dim MeasuresCount As Integer = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
                Dim RowCount As Integer = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1
                Dim i, j As Integer

                Dim TotalStacked() As Double
                ReDim TotalStacked(RowCount - 1)

                Dim TotalStacked_Neg() As Double
                ReDim TotalStacked_Neg(RowCount - 1)

                ' Reading MaxY and MinY with stacking off and then on leaves group 0 stacked after
                ' the call.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
                Dim tempMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                Dim tempMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True
                Dim tempStackedMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                Dim tempStackedMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    TotalStacked(i - 1) = 0
                    TotalStacked_Neg(i - 1) = 0

                    For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                        ' Measures whose grid row is hidden do not contribute to the per-category
                        ' positive or negative sums.
                        If (Grid IsNot Nothing) AndAlso (Grid.Rows(Grid.Rows.Fixed - 1 + j).Visible = False) Then
                            Continue For
                        End If

                        If CDbl(Data.GetValue(j, i)) >= 0 Then TotalStacked(i - 1) = TotalStacked(i - 1) + CDbl(Data.GetValue(j, i))
                        If CDbl(Data.GetValue(j, i)) < 0 Then TotalStacked_Neg(i - 1) = TotalStacked_Neg(i - 1) + CDbl(Data.GetValue(j, i))
                    Next
                Next

                d2 = 1.0E+30
                d1 = -1.0E+30

                For i = TotalStacked.GetLowerBound(0) To TotalStacked.GetUpperBound(0)
                    If d1 < TotalStacked(i) Then d1 = TotalStacked(i)
                Next
                ' Highest positive category sum padded by 20%, e.g. sums 4 and 9 give 10.8.
                mvarStackedMaxY = d1 * 1.2

                For i = TotalStacked_Neg.GetLowerBound(0) To TotalStacked_Neg.GetUpperBound(0)
                    If d2 > TotalStacked_Neg(i) Then d2 = TotalStacked_Neg(i)
                Next
                ' Lowest negative category sum padded by 20%, e.g. -3 gives -3.6; categories with
                ' no negatives contribute 0.
                mvarStackedMinY = d2 * 1.2

                ' Axis range from the unstacked data: zero is kept on the side with no values, and
                ' the populated ends get 20% headroom.
                If tempMaxY > 0 AndAlso tempMinY > 0 Then
                    mvarMinY = 0
                    mvarMaxY = tempMaxY * 1.2
                ElseIf tempMaxY <= 0 AndAlso tempMinY <= 0 Then
                    mvarMaxY = 0
                    mvarMinY = tempMinY * 1.2
                Else
                    mvarMinY = tempMinY * 1.2
                    mvarMaxY = tempMaxY * 1.2
                End If

                If mvarStackedMaxY > 0 AndAlso mvarStackedMinY > 0 Then
                    mvarStackedMinY = 0
                ElseIf mvarStackedMaxY <= 0 AndAlso mvarStackedMinY <= 0 Then
                    mvarStackedMaxY = 0
                Else
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Waterfall ranges use the same steps and fields as the default branch of FindAxisYMaxValue:
    ''' an unstacked range read from chart group 0 and positive and negative category sums that skip
    ''' hidden grid rows, all padded by 20%.
    ''' </summary>
    Private Sub FindAxisYMaxValueWatterFall()
        Dim d1 As Double = -1.0E+30
        Dim d2 As Double = 1.0E+30
        Try
            Dim MeasuresCount As Integer = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
            Dim RowCount As Integer = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1
            Dim i, j As Integer

            Dim TotalStacked() As Double
            ReDim TotalStacked(RowCount - 1)

            Dim TotalStacked_Neg() As Double
            ReDim TotalStacked_Neg(RowCount - 1)

            ' Group 0 is left stacked after its unstacked and stacked ranges are read.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
            Dim tempMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
            Dim tempMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True
            Dim tempStackedMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
            Dim tempStackedMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

            For i = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                TotalStacked(i - 1) = 0
                TotalStacked_Neg(i - 1) = 0

                For j = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                    If (Grid IsNot Nothing) AndAlso (Grid.Rows(Grid.Rows.Fixed - 1 + j).Visible = False) Then
                        Continue For
                    End If

                    If CDbl(Data.GetValue(j, i)) >= 0 Then TotalStacked(i - 1) = TotalStacked(i - 1) + CDbl(Data.GetValue(j, i))
                    If CDbl(Data.GetValue(j, i)) < 0 Then TotalStacked_Neg(i - 1) = TotalStacked_Neg(i - 1) + CDbl(Data.GetValue(j, i))
                Next
            Next

            d2 = 1.0E+30
            d1 = -1.0E+30

            For i = TotalStacked.GetLowerBound(0) To TotalStacked.GetUpperBound(0)
                If d1 < TotalStacked(i) Then d1 = TotalStacked(i)
            Next
            ' Largest positive category sum with 20% headroom.
            mvarStackedMaxY = d1 * 1.2

            For i = TotalStacked_Neg.GetLowerBound(0) To TotalStacked_Neg.GetUpperBound(0)
                If d2 > TotalStacked_Neg(i) Then d2 = TotalStacked_Neg(i)
            Next
            ' Most negative category sum with 20% headroom; 0 when no category has negative
            ' values.
            mvarStackedMinY = d2 * 1.2

            ' All-positive data starts the axis at 0, all non-positive data ends it at 0, and
            ' mixed data pads both ends.
            If tempMaxY > 0 AndAlso tempMinY > 0 Then
                mvarMinY = 0
                mvarMaxY = tempMaxY * 1.2
            ElseIf tempMaxY <= 0 AndAlso tempMinY <= 0 Then
                mvarMaxY = 0
                mvarMinY = tempMinY * 1.2
            Else
                mvarMinY = tempMinY * 1.2
                mvarMaxY = tempMaxY * 1.2
            End If

            ' The stacked range is clamped at zero on the side with no values, as in the unstacked
            ' case.
            If mvarStackedMaxY > 0 AndAlso mvarStackedMinY > 0 Then
                mvarStackedMinY = 0
            ElseIf mvarStackedMaxY <= 0 AndAlso mvarStackedMinY <= 0 Then
                mvarStackedMaxY = 0
            Else
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
