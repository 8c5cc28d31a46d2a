' Computes Y-axis ranges for a 2D query graph under several chart layouts and stores them in
' shared fields: mvarMinY/mvarMaxY, mvarStackedMinY/mvarStackedMaxY and, for paired measures,
' their _Series1 counterparts. The extremes come from one of three places: the chart group's
' ChartData (sometimes after setting its Stacked flag), per-row sums or extremes of the Data
' array, or the MeasureMaxValue/MeasureMinValue of entries in QueryMeasuresInMDX. Each method pads
' the extremes by 1.1 or 1.2 and pins one end at zero when all values lie on one side of it. The
' two public methods dispatch: ColumnsAsOnePoint hands waterfalls to FindAxisYMaxValue, and
' PairMeasures chooses scatter, unstacked or two-group handling from flags. Every method catches
' all exceptions and discards them, so a failure leaves the fields as far as they had been
' assigned.
Imports GarroTix.Connectors.Common.ErrorInfo
Imports GarroTix.CP3.Expressions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region "Private Vars"

#End Region

        ''' <summary>
        ''' Sets the unstacked range from chart group 0's extremes, widened by StDev on both sides.
        ''' It sets the stacked range from per-row sums of the positive and of the negative Data
        ''' values, counting only rows the Grid shows. The group's Stacked flag is switched off and
        ''' then on again, and it stays stacked when the method returns.
        ''' </summary>
        Private Sub FindAxisYMaxValue_StDevSet()
            Try

                Dim I1 As Integer
                Dim I2 As Integer

                Dim MaxSumY As Double = -1.0E+30
                Dim MaxSumPositiveY() As Double
                Dim MaxSumNegativeY() As Double

                Dim MinY As Double = 1.0E+30


                ' Dimension 0 of Data is the inner index I2, which matches a grid row. Dimension 1
                ' is the outer index I1, and one pair of sums is kept for each of its values.
                Dim columnsCount As Integer = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
                Dim rowsCount As Integer = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                ' The sum arrays are zero-based with rowsCount slots, while the loops write to
                ' slot I1 - 1. Data's second dimension is therefore expected to start at 1. With a
                ' lower bound of 0 the first write lands at -1 and throws, and the empty Catch
                ' swallows it.
                ReDim MaxSumPositiveY(rowsCount - 1)
                ReDim MaxSumNegativeY(rowsCount - 1)

                '       BY STDEV
                'Find MaxY and MinY

                'Reset Stacked value
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
                ' Stacked is switched off just above, so these are per-point extremes. Example:
                ' MaxY 50, MinY 10 and StDev 5 give 55 and 5.
                Dim mesOneMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY + StDev
                Dim mesOneMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY - StDev

                Dim mesTwoMaxY As Double
                Dim mesTwoMinY As Double

                'Reset Stacked value
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True

                mesTwoMaxY = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                mesTwoMinY = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                'SUMMARY values 
                'Summary Positive Y
                For I1 = Data.GetLowerBound(1) To Data.GetUpperBound(1)

                    ' Each slot is zeroed before its column values are added, so the sums never
                    ' carry stale values.
                    MaxSumPositiveY(I1 - 1) = 0
                    MaxSumNegativeY(I1 - 1) = 0

                    For I2 = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                        ' Grid row Fixed - 1 + I2 is the row for Data index I2. With one fixed
                        ' header row, I2 = 1 maps to grid row 1. Values in hidden rows are left
                        ' out of both sums.
                        If Not Grid Is Nothing Then
                            If Grid.Rows(Grid.Rows.Fixed - 1 + I2).Visible = False Then Continue For
                        End If

                        ' Each value is split by sign, so upward and downward stack heights are
                        ' totalled separately. A zero lands in the positive bucket and adds
                        ' nothing. Example: row values 3, -2 and 5 give a positive sum of 8 and a
                        ' negative sum of -2.
                        If CDbl(Data.GetValue(I2, I1)) >= 0 Then
                            MaxSumPositiveY(I1 - 1) += CDbl(Data.GetValue(I2, I1))
                        End If

                        If CDbl(Data.GetValue(I2, I1)) < 0 Then
                            MaxSumNegativeY(I1 - 1) += CDbl(Data.GetValue(I2, I1))
                        End If

                    Next
                Next

                ' The sentinels are reset before the scans. If Data has no rows, neither loop
                ' runs, and the stacked ends become -1.2E+30 and 1.2E+30.
                MinY = 1.0E+30
                MaxSumY = -1.0E+30
                For I1 = MaxSumPositiveY.GetLowerBound(0) To MaxSumPositiveY.GetUpperBound(0)
                    If MaxSumY < MaxSumPositiveY(I1) Then MaxSumY = MaxSumPositiveY(I1)
                Next
                ' The largest positive stack total gets 20% headroom. Example: totals 8 and 1 give
                ' 9.6.
                mvarStackedMaxY = MaxSumY * 1.2

                For I1 = MaxSumNegativeY.GetLowerBound(0) To MaxSumNegativeY.GetUpperBound(0)
                    If MinY > MaxSumNegativeY(I1) Then MinY = MaxSumNegativeY(I1)
                Next
                ' The negative sums are never above zero, so this lower end is zero or negative
                ' whenever at least one row exists.
                mvarStackedMinY = MinY * 1.2

                ' Both ends positive pins the minimum at 0. Both at or below zero pins the maximum
                ' at 0. Mixed signs scale both ends. Example: 55 and 5 give a range of 0 to 66,
                ' and -10 and 40 give -12 to 48.
                If mesOneMaxY > 0 AndAlso mesOneMinY > 0 Then
                    mvarMinY = 0
                    mvarMaxY = mesOneMaxY * 1.2

                ElseIf mesOneMaxY <= 0 AndAlso mesOneMinY <= 0 Then
                    mvarMaxY = 0
                    mvarMinY = mesOneMinY * 1.2
                Else
                    mvarMinY = mesOneMinY * 1.2
                    mvarMaxY = mesOneMaxY * 1.2
                End If

                ' The stacked range is forced to include zero in the same way, but neither end is
                ' scaled again. Mixed signs leave it unchanged.
                If (mvarStackedMaxY > 0 AndAlso mvarStackedMinY > 0) Then
                    mvarStackedMinY = 0
                ElseIf (mvarStackedMaxY <= 0 AndAlso mvarStackedMinY <= 0) Then
                    mvarStackedMaxY = 0
                Else
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Takes both the unstacked and the stacked range from chart group 0's extremes read in
        ''' unstacked mode, each padded by 20%. No StDev is added, and the group is left unstacked.
        ''' </summary>
        Private Sub FindAxisYMaxValue_StDev()
            Try

                Dim I1 As Integer
                Dim I2 As Integer

                Dim MaxSumY As Double = -1.0E+30
                Dim MaxSumPositiveY() As Double
                Dim MaxSumNegativeY() As Double

                Dim MinY As Double = 1.0E+30


                Dim columnsCount As Integer = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
                Dim rowsCount As Integer = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                ReDim MaxSumPositiveY(rowsCount - 1)
                ReDim MaxSumNegativeY(rowsCount - 1)


                '       BY STDEV
                'Find MaxY and MinY

                'Reset Stacked value
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
                ' Stacked is switched off just above, so these are per-point extremes, and they
                ' feed both ranges below.
                Dim mesOneMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                Dim mesOneMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                ' Example: MaxY 80 and MinY -20 give stacked ends of 96 and -24. Mixed signs leave
                ' them unchanged by the clamp below.
                mvarStackedMaxY = mesOneMaxY * 1.2
                mvarStackedMinY = mesOneMinY * 1.2

                ' The zero-pinning rule is the same as in FindAxisYMaxValue_StDevSet. Example:
                ' MaxY 30 and MinY 5 give 0 to 36.
                If mesOneMaxY > 0 AndAlso mesOneMinY > 0 Then
                    mvarMinY = 0
                    mvarMaxY = mesOneMaxY * 1.2

                ElseIf mesOneMaxY <= 0 AndAlso mesOneMinY <= 0 Then
                    mvarMaxY = 0
                    mvarMinY = mesOneMinY * 1.2
                Else
                    mvarMinY = mesOneMinY * 1.2
                    mvarMaxY = mesOneMaxY * 1.2
                End If

                ' Since the stacked ends are the same scaled extremes, this clamp pins the same
                ' end to zero as the branch above.
                If (mvarStackedMaxY > 0 AndAlso mvarStackedMinY > 0) Then
                    mvarStackedMinY = 0
                ElseIf (mvarStackedMaxY <= 0 AndAlso mvarStackedMinY <= 0) Then
                    mvarStackedMaxY = 0
                Else
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Computes the same ranges as FindAxisYMaxValue_StDevSet with 10% headroom, without StDev
        ''' and without the Grid visibility filter. The Stacked flag is not touched, so the extremes
        ''' reflect whatever mode chart group 0 is currently in.
        ''' </summary>
        Private Sub FindAxisYMaxValue_AllMember()
            Try

                Dim I1 As Integer
                Dim I2 As Integer

                Dim MaxSumY As Double = -1.0E+30
                Dim MaxSumPositiveY() As Double
                Dim MaxSumNegativeY() As Double

                Dim MinY As Double = 1.0E+30


                Dim columnsCount As Integer = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
                Dim rowsCount As Integer = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                ReDim MaxSumPositiveY(rowsCount - 1)
                ReDim MaxSumNegativeY(rowsCount - 1)


                'Find MaxY and MinY
                Dim mesOneMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                Dim mesOneMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                'SUMMARY values 
                'Summary Positive Y
                For I1 = Data.GetLowerBound(1) To Data.GetUpperBound(1)

                    ' Data's second dimension must start at 1 here too, for the same I1 - 1
                    ' indexing.
                    MaxSumPositiveY(I1 - 1) = 0
                    MaxSumNegativeY(I1 - 1) = 0

                    For I2 = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                        ' Example with two rows, 3, -2, 5 and 1, -4, 0: positive sums are 8 and 1,
                        ' negative sums are -2 and -4.
                        If CDbl(Data.GetValue(I2, I1)) >= 0 Then
                            MaxSumPositiveY(I1 - 1) += CDbl(Data.GetValue(I2, I1))
                        End If

                        If CDbl(Data.GetValue(I2, I1)) < 0 Then
                            MaxSumNegativeY(I1 - 1) += CDbl(Data.GetValue(I2, I1))
                        End If

                    Next
                Next

                MinY = 1.0E+30
                MaxSumY = -1.0E+30
                For I1 = MaxSumPositiveY.GetLowerBound(0) To MaxSumPositiveY.GetUpperBound(0)
                    If MaxSumY < MaxSumPositiveY(I1) Then MaxSumY = MaxSumPositiveY(I1)
                Next
                ' Continuing the example: the largest positive total, 8, times 1.1 gives 8.8.
                mvarStackedMaxY = MaxSumY * 1.1

                For I1 = MaxSumNegativeY.GetLowerBound(0) To MaxSumNegativeY.GetUpperBound(0)
                    If MinY > MaxSumNegativeY(I1) Then MinY = MaxSumNegativeY(I1)
                Next
                ' The smallest negative total, -4, times 1.1 gives -4.4.
                mvarStackedMinY = MinY * 1.1

                ' Example: extremes of 50 and 10 give 0 to 55, and -10 and 40 give -11 to 44.
                If mesOneMaxY > 0 AndAlso mesOneMinY > 0 Then
                    mvarMinY = 0
                    mvarMaxY = mesOneMaxY * 1.1

                ElseIf mesOneMaxY <= 0 AndAlso mesOneMinY <= 0 Then
                    mvarMaxY = 0
                    mvarMinY = mesOneMinY * 1.1
                Else
                    mvarMinY = mesOneMinY * 1.1
                    mvarMaxY = mesOneMaxY * 1.1
                End If

                If (mvarStackedMaxY > 0 AndAlso mvarStackedMinY > 0) Then
                    mvarStackedMinY = 0
                ElseIf (mvarStackedMaxY <= 0 AndAlso mvarStackedMinY <= 0) Then
                    mvarStackedMaxY = 0
                Else
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Sets mvarStackedMaxY from the largest per-row positive sum, counting only visible grid
        ''' rows. The unstacked range comes from the per-row maxima and minima of all Data values.
        ''' mvarStackedMinY is not assigned here, and the chart extremes read at the start do not
        ''' feed any result.
        ''' </summary>
        Private Sub FindAxisYMaxValue_BackUp()
            Try

                Dim I1 As Integer
                Dim I2 As Integer

                Dim MaxSumY As Double = -1.0E+30
                Dim MaxSumPositiveY() As Double
                Dim MaxSumNegativeY() As Double

                Dim MinY As Double = 1.0E+30


                Dim columnsCount As Integer = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
                Dim rowsCount As Integer = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                ReDim MaxSumPositiveY(rowsCount - 1)
                ReDim MaxSumNegativeY(rowsCount - 1)


                'Find MaxY and MinY
                Dim mesOneMaxY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                Dim mesOneMinY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                'SUMMARY values 
                'Summary Positive Y
                For I1 = Data.GetLowerBound(1) To Data.GetUpperBound(1)

                    MaxSumPositiveY(I1 - 1) = 0
                    MaxSumNegativeY(I1 - 1) = 0

                    For I2 = Data.GetLowerBound(0) To Data.GetUpperBound(0)

                        ' This filter applies only to the sums. The per-row extremes further down
                        ' include values in hidden rows.
                        If Not Grid Is Nothing Then
                            If Grid.Rows(Grid.Rows.Fixed - 1 + I2).Visible = False Then Continue For
                        End If

                        If CDbl(Data.GetValue(I2, I1)) >= 0 Then
                            MaxSumPositiveY(I1 - 1) += CDbl(Data.GetValue(I2, I1))
                        End If

                        If CDbl(Data.GetValue(I2, I1)) < 0 Then
                            MaxSumNegativeY(I1 - 1) += CDbl(Data.GetValue(I2, I1))
                        End If

                    Next
                Next

                MinY = 1.0E+30
                MaxSumY = -1.0E+30
                For I1 = MaxSumPositiveY.GetLowerBound(0) To MaxSumPositiveY.GetUpperBound(0)
                    If MaxSumY < MaxSumPositiveY(I1) Then MaxSumY = MaxSumPositiveY(I1)
                Next
                ' Only the top of the stacked range is set here. The negative sums are used below
                ' to extend the unstacked minimum.
                mvarStackedMaxY = MaxSumY * 1.1

                Dim MaxValue() As Double
                Dim MinValue() As Double

                ReDim MaxValue(rowsCount - 1)
                ReDim MinValue(rowsCount - 1)

                ' The first inner pass finds the row's smallest and largest value. The second pass
                ' stores them: each extreme equals one of the row's values, so the preset zeros
                ' are replaced.
                For I1 = Data.GetLowerBound(1) To Data.GetUpperBound(1)

                    MinY = 1.0E+30
                    MaxSumY = -1.0E+30
                    MaxValue(I1 - 1) = 0
                    MinValue(I1 - 1) = 0

                    For I2 = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                        If MinY > CDbl(Data.GetValue(I2, I1)) Then MinY = CDbl(Data.GetValue(I2, I1))
                        If MaxSumY < CDbl(Data.GetValue(I2, I1)) Then MaxSumY = CDbl(Data.GetValue(I2, I1))
                    Next

                    For I2 = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                        If MinY = CDbl(Data.GetValue(I2, I1)) Then MinValue(I1 - 1) = MinY
                        If MaxSumY = CDbl(Data.GetValue(I2, I1)) Then MaxValue(I1 - 1) = MaxSumY
                    Next

                Next

                MinY = 1.0E+30
                MaxSumY = -1.0E+30
                ' The overall maximum is taken over the per-row maxima. If every value is
                ' negative, mvarMaxY ends negative, because nothing pins it to zero.
                For I1 = MaxValue.GetLowerBound(0) To MaxValue.GetUpperBound(0)
                    If MaxSumY < MaxValue(I1) Then MaxSumY = MaxValue(I1)
                Next

                For I1 = MinValue.GetLowerBound(0) To MinValue.GetUpperBound(0)
                    If MinY > MinValue(I1) Then MinY = MinValue(I1)
                Next
                mvarMaxY = MaxSumY * 1.1

                ' A negative minimum is pushed down to the smallest negative stack total, then
                ' padded by 10%. Example: rows 3, -2, 5 and 1, -4, 0 give mvarMaxY 5.5 and
                ' mvarMinY -4.4, since the sums are -2 and -4.
                If MinY < 0 Then
                    mvarMinY = MinY
                    If Not MaxSumNegativeY Is Nothing Then
                        If MaxSumNegativeY.Length > 0 Then
                            For I1 = MaxSumNegativeY.GetLowerBound(0) To MaxSumNegativeY.GetUpperBound(0)
                                If mvarMinY > MaxSumNegativeY(I1) Then mvarMinY = MaxSumNegativeY(I1)
                            Next
                        End If

                    End If
                    mvarMinY *= 1.1
                Else
                    ' When no value is negative, the axis starts at zero.
                    mvarMinY = 0
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' For waterfalls, the work is handed to FindAxisYMaxValue. Otherwise the range comes from
        ''' the extremes of the first series in chart group 0, and mvarStackedMaxY is set to the
        ''' padded maximum. mvarStackedMinY is not changed.
        ''' </summary>
        Public Sub FindAxisYMaxValue_ColumnsAsOnePoint()
            If IsWatterFalls Then FindAxisYMaxValue() : Exit Sub

            Try
                Dim MaxSumY As Double = -1.0E+30
                Dim MaxSumPositiveY() As Double
                Dim MaxSumNegativeY() As Double
                Dim MinY As Double = 1.0E+30
                Dim rowsCount, columnsCount As Integer

                Dim chartDataSeries As C1.Win.C1Chart.ChartDataSeries

                columnsCount = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
                rowsCount = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

                ReDim MaxSumPositiveY(rowsCount - 1)
                ReDim MaxSumNegativeY(rowsCount - 1)

                ' Only SeriesList(0) is read, so other series in the group do not widen the axis.
                chartDataSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(0)

                'Find MaxY 

                mvarMaxY = chartDataSeries.MaxY
                mvarMinY = chartDataSeries.MinY

                ' Example: MinY -10 and MaxY 40 give -12 to 48, with a stacked maximum of 48. All
                ' negative values pin the maximum at 0. If MinY is at least 0 while MaxY is below
                ' 0, no branch applies: the raw extremes stay and mvarStackedMaxY keeps its
                ' previous value.
                If mvarMinY < 0 AndAlso mvarMaxY < 0 Then
                    mvarMinY = mvarMinY * 1.2
                    mvarMaxY = 0
                    mvarStackedMaxY = mvarMaxY

                ElseIf mvarMinY < 0 AndAlso mvarMaxY >= 0 Then
                    mvarMinY = mvarMinY * 1.2
                    mvarMaxY = mvarMaxY * 1.2
                    mvarStackedMaxY = mvarMaxY

                ElseIf mvarMinY >= 0 AndAlso mvarMaxY >= 0 Then
                    mvarMinY = 0
                    mvarMaxY = mvarMaxY * 1.2
                    mvarStackedMaxY = mvarMaxY
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Picks the range calculation for a two-measure graph. Scatter and the separate-points
        ''' flag each call a helper. The measure-as-label case returns at once. Otherwise, group 0
        ''' sets the primary fields and group 1 sets the _Series1 fields, each padded by 20%.
        ''' </summary>
        Public Sub FindAxisYMaxValue_PairMeasures()

            If IsItScatter Then
                FindAxisYMaxValue_Scatter()
            ElseIf IsMeasureAsLabel Then
                ' All fields keep their previous values in this case.
                Exit Sub
            ElseIf MeasurePairSeparatePoints Then
                FindAxisYMaxValue_PairMeasures_Unstacked()
            Else
                Dim MinY As Double = 1.0E+30

                Dim MaxSumY As Double = -1.0E+30

                'Measure 1
                Dim Measure1Min As Double = 1.0E+30
                Dim Measure1Max As Double = -1.0E+30


                'Measure 2
                Dim Measure2Min As Double = 1.0E+30
                Dim Measure2Max As Double = -1.0E+30


                Dim Series1StartIndex As Integer = 0

                Try


                    'Find MaxY 
                    Dim MarkY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                    ' These are group 0's extremes in its current Stacked mode, since the flag is
                    ' not changed on this path.
                    Dim MinY_1 As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY



                    ' On one-sided data only the nonzero stacked end is assigned, and the other
                    ' keeps its earlier value. Example: MaxY 100 and MinY 20 give 0 to 120, a
                    ' stacked maximum of 120, and mvarStackedMinY unchanged.
                    If (MarkY > 0 AndAlso MinY_1 > 0) Then
                        mvarMinY = 0
                        mvarMaxY = MarkY * 1.2
                        mvarStackedMaxY = MarkY * 1.2
                    ElseIf (MarkY <= 0 AndAlso MinY_1 <= 0) Then
                        mvarMaxY = 0
                        mvarMinY = MinY_1 * 1.2
                        mvarStackedMinY = MinY_1 * 1.2
                    Else
                        mvarMinY = MinY_1 * 1.2
                        mvarMaxY = MarkY * 1.2
                        mvarStackedMaxY = MarkY * 1.2
                        mvarStackedMinY = MinY_1 * 1.2
                    End If

                    ' This needs a second chart group. Without one, the exception is swallowed
                    ' after the group 0 fields are already set. Example: MaxY -5 and MinY -30 give
                    ' a Series1 range of -36 to 0 and a stacked minimum of -36.
                    Dim MarkY1 As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MaxY
                    Dim MinY_0 As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MinY


                    If (MarkY1 > 0 AndAlso MinY_0 > 0) Then
                        mvarMinY_Series1 = 0
                        mvarMaxY_Series1 = MarkY1 * 1.2
                        mvarStackedMaxY_Series1 = MarkY1 * 1.2
                    ElseIf (MarkY1 <= 0 AndAlso MinY_0 <= 0) Then
                        mvarMaxY_Series1 = 0
                        mvarMinY_Series1 = MinY_0 * 1.2
                        mvarStackedMinY_Series1 = MinY_0 * 1.2
                    Else
                        mvarMinY_Series1 = MinY_0 * 1.2
                        mvarMaxY_Series1 = MarkY1 * 1.2
                        mvarStackedMaxY_Series1 = MarkY1 * 1.2
                        mvarStackedMinY_Series1 = MinY_0 * 1.2
                    End If

                Catch ex As Exception

                End Try
            End If

        End Sub

        ''' <summary>
        ''' Works like the default branch of FindAxisYMaxValue_PairMeasures. The difference is that
        ''' chart group 0 is switched to stacked before its extremes are read, and it stays stacked
        ''' afterwards. Group 1's Stacked flag is not changed.
        ''' </summary>
        Private Sub FindAxisYMaxValue_PairMeasures_Unstacked()

            Try

                Dim MinY As Double = 1.0E+30

                Dim MaxSumY As Double = -1.0E+30

                'Measure 1
                Dim Measure1Min As Double = 1.0E+30
                Dim Measure1Max As Double = -1.0E+30


                'Measure 2
                Dim Measure2Min As Double = 1.0E+30
                Dim Measure2Max As Double = -1.0E+30


                Dim Series1StartIndex As Integer = 0


                'Find MaxY 
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True

                ' Because group 0 is now stacked, these extremes are read in stacked mode, so both
                ' the plain and the stacked primary ranges follow them.
                Dim MarkY As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MaxY
                Dim MinY_1 As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.MinY

                If (MarkY > 0 AndAlso MinY_1 > 0) Then
                    mvarMinY = 0
                    mvarMaxY = MarkY * 1.2
                    mvarStackedMaxY = MarkY * 1.2
                ElseIf (MarkY <= 0 AndAlso MinY_1 <= 0) Then
                    mvarMaxY = 0
                    mvarMinY = MinY_1 * 1.2
                    mvarStackedMinY = MinY_1 * 1.2
                Else
                    mvarMinY = MinY_1 * 1.2
                    mvarMaxY = MarkY * 1.2
                    mvarStackedMaxY = MarkY * 1.2
                    mvarStackedMinY = MinY_1 * 1.2
                End If

                ' Group 1 fills the _Series1 fields under the same zero-pinning rules. As before,
                ' a missing second group ends the method silently, with only the primary fields
                ' updated.
                Dim MarkY1 As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MaxY
                Dim MinY_0 As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.MinY


                If (MarkY1 > 0 AndAlso MinY_0 > 0) Then
                    mvarMinY_Series1 = 0
                    mvarMaxY_Series1 = MarkY1 * 1.2
                    mvarStackedMaxY_Series1 = MarkY1 * 1.2
                ElseIf (MarkY1 <= 0 AndAlso MinY_0 <= 0) Then
                    mvarMaxY_Series1 = 0
                    mvarMinY_Series1 = MinY_0 * 1.2
                    mvarStackedMinY_Series1 = MinY_0 * 1.2
                Else
                    mvarMinY_Series1 = MinY_0 * 1.2
                    mvarMaxY_Series1 = MarkY1 * 1.2
                    mvarStackedMaxY_Series1 = MarkY1 * 1.2
                    mvarStackedMinY_Series1 = MinY_0 * 1.2
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Sets only the primary ranges for a scatter graph, from the recorded extremes of the
        ''' measure at Measure2index, padded by 10%. The _Series1 fields are not touched.
        ''' </summary>
        Private Sub FindAxisYMaxValue_Scatter()

            Try

                Dim MinY As Double = 1.0E+30

                Dim MaxSumY As Double = -1.0E+30

                'Measure 1
                Dim Measure1Min As Double = 1.0E+30
                Dim Measure1Max As Double = -1.0E+30


                'Measure 2
                Dim Measure2Min As Double = 1.0E+30
                Dim Measure2Max As Double = -1.0E+30


                Dim Series1StartIndex As Integer = 0


                'Find MaxY 
                Dim MarkY As Double = QueryMeasuresInMDX(Measure2index).MeasureMaxValue
                ' Example: a maximum of 40 and a minimum of -10 give -11 to 44 for both the plain
                ' and the stacked range.
                Dim MinY_1 As Double = QueryMeasuresInMDX(Measure2index).MeasureMinValue

                If (MarkY > 0 AndAlso MinY_1 > 0) Then
                    mvarMinY = 0
                    mvarMaxY = MarkY * 1.1
                    mvarStackedMaxY = MarkY * 1.1
                ElseIf (MarkY <= 0 AndAlso MinY_1 <= 0) Then
                    mvarMaxY = 0
                    mvarMinY = MinY_1 * 1.1
                    mvarStackedMinY = MinY_1 * 1.1
                Else
                    mvarMinY = MinY_1 * 1.1
                    mvarMaxY = MarkY * 1.1
                    mvarStackedMaxY = MarkY * 1.1
                    mvarStackedMinY = MinY_1 * 1.1
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Takes the primary range from the measure at Measure1index and the _Series1 range from
        ''' the measure at Measure2index, each padded by 20%. It uses the recorded measure extremes
        ''' instead of chart data.
        ''' </summary>
        Private Sub FindAxisYMaxValue_MeasureAsLabel()

            Try

                Dim MinY As Double = 1.0E+30

                Dim MaxSumY As Double = -1.0E+30

                'Measure 1
                Dim Measure1Min As Double = 1.0E+30
                Dim Measure1Max As Double = -1.0E+30


                'Measure 2
                Dim Measure2Min As Double = 1.0E+30
                Dim Measure2Max As Double = -1.0E+30


                Dim Series1StartIndex As Integer = 0


                'Find MaxY 
                Dim MarkY As Double = QueryMeasuresInMDX(Measure1index).MeasureMaxValue
                ' Example: a maximum of 50 and a minimum of 10 give 0 to 60 and a stacked maximum
                ' of 60, while mvarStackedMinY keeps its previous value.
                Dim MinY_1 As Double = QueryMeasuresInMDX(Measure1index).MeasureMinValue

                If (MarkY > 0 AndAlso MinY_1 > 0) Then
                    mvarMinY = 0
                    mvarMaxY = MarkY * 1.2
                    mvarStackedMaxY = MarkY * 1.2
                ElseIf (MarkY <= 0 AndAlso MinY_1 <= 0) Then
                    mvarMaxY = 0
                    mvarMinY = MinY_1 * 1.2
                    mvarStackedMinY = MinY_1 * 1.2
                Else
                    mvarMinY = MinY_1 * 1.2
                    mvarMaxY = MarkY * 1.2
                    mvarStackedMaxY = MarkY * 1.2
                    mvarStackedMinY = MinY_1 * 1.2
                End If

                ' If Measure2index is outside QueryMeasuresInMDX, the exception is swallowed after
                ' the primary fields are already set.
                Dim MarkY1 As Double = QueryMeasuresInMDX(Measure2index).MeasureMaxValue
                Dim MinY_0 As Double = QueryMeasuresInMDX(Measure2index).MeasureMinValue


                If (MarkY1 > 0 AndAlso MinY_0 > 0) Then
                    mvarMinY_Series1 = 0
                    mvarMaxY_Series1 = MarkY1 * 1.2
                    mvarStackedMaxY_Series1 = MarkY1 * 1.2
                ElseIf (MarkY1 <= 0 AndAlso MinY_0 <= 0) Then
                    mvarMaxY_Series1 = 0
                    mvarMinY_Series1 = MinY_0 * 1.2
                    mvarStackedMinY_Series1 = MinY_0 * 1.2
                Else
                    mvarMinY_Series1 = MinY_0 * 1.2
                    mvarMaxY_Series1 = MarkY1 * 1.2
                    mvarStackedMaxY_Series1 = MarkY1 * 1.2
                    mvarStackedMinY_Series1 = MinY_0 * 1.2
                End If

            Catch ex As Exception

            End Try

        End Sub

    End Class

End Namespace
