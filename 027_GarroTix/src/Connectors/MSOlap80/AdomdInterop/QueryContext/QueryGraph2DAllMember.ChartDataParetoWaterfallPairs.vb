' Fills a chart with two groups from a two-dimensional Data array, where the first dimension holds
' series and the second holds points. Each point becomes the sum over its series, leaving out any
' series whose grid row is hidden. Two of the methods dispatch on the instance's mode flags: the
' column method hands off to waterfall, Pareto or standard-deviation builders, and the pair method
' hands off to scatter, label or unstacked builders, each falling back to a plain build. Every
' builder first clears the chart's labels, both groups' series and any axis value labels, then
' sets mvarDataSeries and mvarDataPoints from the array bounds before adding series. An enclosing
' Try swallows errors, so a failure leaves the chart holding whatever series had already been
' added.
Option Strict Off
Imports GarroTix.Strings
Imports GarroTix.Math
Imports GarroTix.Common.Collections
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Common.DataTypes
Imports GarroTix.Common.Interfaces
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Common


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.BaseObject

        ''' <summary>
        ''' Builds a Pareto view. The sums of visible rows for each column become bars in group 0,
        ''' sorted from largest to smallest, and group 1 gets a line of running totals over the
        ''' sorted bars.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_Pareto(ByVal gg As C1FlexGrid)
            Try
                If Me.Data Is Nothing Then Exit Sub
                ' Only a rank-2 array is handled; a null or differently shaped Data returns before
                ' anything is cleared, so the chart keeps its previous content.
                If Not Me.Data.Rank = 2 Then Exit Sub

                ' The counts come from the bounds, but the loops below index the first dimension
                ' from 1, so Data is expected to start at 1 in dimension 0.
                mvarDataSeries = Me.Data.GetUpperBound(0) - Me.Data.GetLowerBound(0) + 1
                mvarDataPoints = Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1) + 1

                ' Clearing first makes repeated calls replace the series rather than append to
                ' them; both group 0 and group 1 are indexed directly, so both must exist.
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                Dim u As ChartDataSeries
                ' The bar series in group 0 has X as the rank 1..n, Y as the sorted sums, and Y3
                ' as the original column position of each sum.
                u = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                'Bar
                Dim j As Integer
                Dim ArX(mvarDataPoints - 1) As Double
                Dim ArY(mvarDataPoints - 1) As Double
                Dim ArY3(mvarDataPoints - 1) As Double
                Dim ArYSort(mvarDataPoints - 1) As Double

                Dim v As ChartDataSeries
                v = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()
                'Line
                Dim ArLineX(mvarDataPoints - 1) As Double
                Dim ArLineY(mvarDataPoints - 1) As Double

                Dim i, ii As Integer
                j = 0
                Dim s As Double
                s = 0
                ' X for both series is the 1-based position; ArY3 starts as the identity so it can
                ' follow each sum's original column through the sort.
                For i = 1 To mvarDataPoints
                    ArX(i - 1) = CType(i, Double)
                    ArLineX(i - 1) = CType(i, Double)
                    ArY3(i - 1) = CType(i, Double)
                Next

                Dim sumaReda As Double
                For ii = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    sumaReda = 0
                    For i = 1 To mvarDataSeries
                        ' Series i maps to grid row Rows.Fixed - 1 + i, so series 1 is the first
                        ' non-fixed row; with Fixed = 1, series 3 is row 3. A hidden row drops
                        ' that series from every column's sum.
                        If Not (Me.Grid Is Nothing) AndAlso (Me.Grid.Rows(Me.Grid.Rows.Fixed - 1 + i).Visible = False) Then Continue For
                        ' A cell that cannot be read or converted to Double is left out of the sum
                        ' instead of ending the method; Option Strict Off lets the Object from
                        ' GetValue be assigned to a Double directly.
                        Try
                            Dim mojajeva As Double
                            mojajeva = Me.Data.GetValue(i, ii)
                            sumaReda = sumaReda + mojajeva
                        Catch ex As Exception

                        End Try
                    Next
                    ' j counts columns from 0 whatever the base of ii, so ArY holds the sums in
                    ' column order.
                    ArY(j) = sumaReda
                    j = j + 1
                Next

                'sort ArY
                Dim sumaZaTaj As Double
                Dim sumaZaTajY3 As Double
                Dim bUcinjeno As Boolean
                sumaZaTaj = 0
                sumaZaTajY3 = 0
                bUcinjeno = False
                ' A descending sort by adjacent swaps; every swap also moves the matching ArY3
                ' entry, so ArY3 keeps the original column of each sum. Example: sums 3, 7, 5
                ' become 7, 5, 3, with ArY3 becoming 2, 3, 1.
                For ii = 0 To mvarDataPoints - 1
                    For i = 0 To mvarDataPoints - 2
                        If ArY(i) < ArY(i + 1) Then
                            sumaZaTaj = ArY(i)
                            ArY(i) = ArY(i + 1)
                            ArY(i + 1) = sumaZaTaj

                            sumaZaTajY3 = ArY3(i)
                            ArY3(i) = ArY3(i + 1)
                            ArY3(i + 1) = sumaZaTajY3

                            bUcinjeno = True
                        End If
                    Next
                    If bUcinjeno = False Then Exit For
                Next

                u.X.CopyDataIn(ArX)
                u.Y.CopyDataIn(ArY)
                u.Y3.CopyDataIn(ArY3)

                'Now Repeat
                j = 0
                Dim sumaReda2 As Double
                For ii = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    sumaReda2 = 0
                    ' Running total of the sorted sums; ArY(ii - 1) assumes dimension 1 starts at
                    ' 1. Continuing the example, the line reads 7, 12, 15, and its last point
                    ' equals the total of all visible cells.
                    s = s + ArY(ii - 1)
                    ArLineY(j) = s
                    j = j + 1
                Next
                v.X.CopyDataIn(ArLineX)
                v.Y.CopyDataIn(ArLineY)

                ' Only the bar series is labelled with the graph name.
                u.Label = Me.GraphName

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Builds a waterfall. The visible-row sums for each column become levels: the first column
        ''' is drawn as a start bar, each later column as a base plus a rise or fall, and the last
        ''' column as end pieces. The order of the AddNewSeries calls fixes each series' position
        ''' within its group's list.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_WatterFall(ByVal gg As C1FlexGrid)
            Try
                If Me.Data Is Nothing Then Exit Sub
                If Not Me.Data.Rank = 2 Then Exit Sub

                mvarDataSeries = Me.Data.GetUpperBound(0) - Me.Data.GetLowerBound(0) + 1
                mvarDataPoints = Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1) + 1

                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                Dim uStart As ChartDataSeries
                ' Group 0 receives, in order: Start, Base, Rise, Fall, End, EndFall, EndRise.
                uStart = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim uBase As ChartDataSeries
                uBase = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim uRise As ChartDataSeries
                uRise = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim uFall As ChartDataSeries
                uFall = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim uEnd As ChartDataSeries
                uEnd = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim uEndFall As ChartDataSeries
                uEndFall = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim uEndRise As ChartDataSeries
                uEndRise = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                Dim uCrossRise As ChartDataSeries
                ' Group 1 receives, in order: CrossRise, CrossFall, Diff, Total; Diff and Total
                ' are excluded from display at the end.
                uCrossRise = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()
                Dim uCrossFall As ChartDataSeries
                uCrossFall = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()
                Dim uDiff As ChartDataSeries
                uDiff = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()
                Dim uTotal As ChartDataSeries
                uTotal = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.AddNewSeries()

                Dim j As Integer
                ' Every array has one slot per column. Slots that a case does not write stay 0, so
                ' each column carries values only in the series its case chose.
                Dim ArCrossRiseX(mvarDataPoints - 1) As Double
                Dim ArCrossRiseY(mvarDataPoints - 1) As Double
                Dim ArCrossFallX(mvarDataPoints - 1) As Double
                Dim ArCrossFallY(mvarDataPoints - 1) As Double
                Dim ArRiseX(mvarDataPoints - 1) As Double
                Dim ArRiseY(mvarDataPoints - 1) As Double
                Dim ArX(mvarDataPoints - 1) As Double
                Dim ArLineY(mvarDataPoints - 1) As Double
                Dim ArFallX(mvarDataPoints - 1) As Double
                Dim ArFallY(mvarDataPoints - 1) As Double
                Dim ArEndX(mvarDataPoints - 1) As Double
                Dim ArEndY(mvarDataPoints - 1) As Double
                Dim ArEndFallX(mvarDataPoints - 1) As Double
                Dim ArEndFallY(mvarDataPoints - 1) As Double
                Dim ArEndRiseX(mvarDataPoints - 1) As Double
                Dim ArEndRiseY(mvarDataPoints - 1) As Double
                Dim ArStartX(mvarDataPoints - 1) As Double
                Dim ArStartY(mvarDataPoints - 1) As Double
                Dim ArBaseX(mvarDataPoints - 1) As Double
                Dim ArBaseY(mvarDataPoints - 1) As Double
                Dim ArDiffX(mvarDataPoints - 1) As Double
                Dim ArDiffY(mvarDataPoints - 1) As Double
                Dim ArTotalX(mvarDataPoints - 1) As Double
                Dim ArTotalY(mvarDataPoints - 1) As Double

                Dim i, ii As Integer
                j = 0
                ' All series share X = 1..n, so the pieces belonging to one column line up at the
                ' same position.
                For i = 1 To mvarDataPoints
                    ArX(i - 1) = CType(i, Double)
                    ArBaseX(i - 1) = CType(i, Double)
                    ArRiseX(i - 1) = CType(i, Double)
                    ArFallX(i - 1) = CType(i, Double)
                    ArEndX(i - 1) = CType(i, Double)
                    ArEndFallX(i - 1) = CType(i, Double)
                    ArEndRiseX(i - 1) = CType(i, Double)
                    ArStartX(i - 1) = CType(i, Double)
                    ArCrossRiseX(i - 1) = CType(i, Double)
                    ArCrossFallX(i - 1) = CType(i, Double)
                    ArDiffX(i - 1) = CType(i, Double)
                    ArTotalX(i - 1) = CType(i, Double)
                Next
                Dim TempMinMax As Double
                TempMinMax = 0
                Dim sumaReda As Double
                Dim TempDouble As Double
                For ii = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    sumaReda = 0
                    For i = 1 To mvarDataSeries
                        ' Uses the same hidden-row filter and per-cell error skipping as the
                        ' Pareto sums.
                        If Not (Me.Grid Is Nothing) AndAlso (Me.Grid.Rows(Me.Grid.Rows.Fixed - 1 + i).Visible = False) Then Continue For
                        Try
                            TempDouble = Me.Data.GetValue(i, ii)
                            sumaReda = sumaReda + TempDouble
                        Catch ex As Exception

                        End Try
                    Next

                    ' The first column is tested before the last, so a single-column array
                    ' produces only a start bar. ii = 1 assumes dimension 1 starts at 1. The later
                    ' branches read ArLineY(j - 1), which is why the first level must be stored
                    ' here.
                    If ii = 1 Then
                        ArLineY(j) = sumaReda
                        ArTotalY(j) = sumaReda
                        ArStartY(j) = sumaReda
                        ArDiffY(j) = 0
                        j = j + 1
                    ElseIf ii = Me.Data.GetUpperBound(1) Then
                        ArEndY(j) = sumaReda
                        ArTotalY(j) = sumaReda
                        ArDiffY(j) = sumaReda - ArLineY(j - 1)
                        ArLineY(j) = sumaReda

                        ' Both levels are non-negative. On a rise, End becomes the previous level
                        ' and EndRise the increase, so together they reach the final level. On a
                        ' fall, End keeps the final level and EndFall holds the drop, so together
                        ' they reach the previous level. Example: 9 then 12 gives End 9 and
                        ' EndRise 3; 12 then 9 gives End 9 and EndFall 3.
                        If ArLineY(j) >= 0 AndAlso ArLineY(j - 1) >= 0 Then
                            If ArLineY(j) >= ArLineY(j - 1) Then
                                TempMinMax = ArLineY(j) - ArLineY(j - 1)
                                ArEndRiseY(j) = TempMinMax
                                ArBaseY(j) = 0
                                ArEndY(j) = ArLineY(j - 1)
                            Else
                                TempMinMax = ArLineY(j - 1) - ArLineY(j)
                                ArEndFallY(j) = TempMinMax
                            End If
                        ElseIf ArLineY(j) < 0 AndAlso ArLineY(j - 1) < 0 Then
                            ArEndY(j) = 0
                            If ArLineY(j) >= ArLineY(j - 1) Then
                                TempMinMax = -ArLineY(j) + ArLineY(j - 1)
                                ArRiseY(j) = TempMinMax
                                ArBaseY(j) = ArLineY(j)
                            Else
                                TempMinMax = -ArLineY(j - 1) + ArLineY(j)
                                ArFallY(j) = TempMinMax
                                ArBaseY(j) = ArLineY(j - 1)
                            End If
                        Else
                            ArEndY(j) = 0
                            If ArLineY(j) >= ArLineY(j - 1) Then
                                TempMinMax = ArLineY(j)
                                ArCrossRiseY(j) = TempMinMax
                                ArRiseY(j) = ArLineY(j - 1)
                            Else
                                TempMinMax = ArLineY(j - 1)
                                ArCrossFallY(j) = TempMinMax
                                ArFallY(j) = ArLineY(j)
                            End If
                        End If
                        j = j + 1
                    Else
                        ' For a middle column, the level, total and change are recorded, then the
                        ' same sign cases split the column into pieces.
                        ArLineY(j) = sumaReda
                        ArTotalY(j) = sumaReda
                        ArDiffY(j) = sumaReda - ArLineY(j - 1)

                        ' Both levels are non-negative. Base is the lower of the two and Rise or
                        ' Fall the positive gap, so Base plus the gap reaches the higher level.
                        ' Example: 10 then 14 gives Base 10 and Rise 4; 14 then 9 gives Base 9 and
                        ' Fall 5.
                        If ArLineY(j) >= 0 AndAlso ArLineY(j - 1) >= 0 Then
                            If ArLineY(j) >= ArLineY(j - 1) Then
                                TempMinMax = ArLineY(j) - ArLineY(j - 1)
                                ArRiseY(j) = TempMinMax
                                ArBaseY(j) = ArLineY(j - 1)
                            Else
                                TempMinMax = ArLineY(j - 1) - ArLineY(j)
                                ArFallY(j) = TempMinMax
                                ArBaseY(j) = ArLineY(j)
                            End If
                        ElseIf ArLineY(j) < 0 AndAlso ArLineY(j - 1) < 0 Then
                            If ArLineY(j) >= ArLineY(j - 1) Then
                                TempMinMax = -ArLineY(j) + ArLineY(j - 1)
                                ArRiseY(j) = TempMinMax
                                ArBaseY(j) = ArLineY(j)
                            Else
                                TempMinMax = -ArLineY(j - 1) + ArLineY(j)
                                ArFallY(j) = TempMinMax
                                ArBaseY(j) = ArLineY(j - 1)
                            End If
                        Else
                            If ArLineY(j) >= ArLineY(j - 1) Then
                                TempMinMax = ArLineY(j)
                                ArCrossRiseY(j) = TempMinMax
                                ArRiseY(j) = ArLineY(j - 1)
                            Else
                                TempMinMax = ArLineY(j - 1)
                                ArCrossFallY(j) = TempMinMax
                                ArFallY(j) = ArLineY(j)
                            End If
                        End If
                        j = j + 1
                    End If
                Next

                ' Only the start series is labelled with the graph name.
                uStart.X.CopyDataIn(ArStartX)
                uStart.Y.CopyDataIn(ArStartY)
                uStart.Label = Me.GraphName

                uRise.X.CopyDataIn(ArRiseX)
                uRise.Y.CopyDataIn(ArRiseY)

                uFall.X.CopyDataIn(ArFallX)
                uFall.Y.CopyDataIn(ArFallY)

                uBase.X.CopyDataIn(ArBaseX)
                uBase.Y.CopyDataIn(ArBaseY)

                uEnd.X.CopyDataIn(ArEndX)
                uEnd.Y.CopyDataIn(ArEndY)

                uEndFall.X.CopyDataIn(ArEndFallX)
                uEndFall.Y.CopyDataIn(ArEndFallY)

                uEndRise.X.CopyDataIn(ArEndRiseX)
                uEndRise.Y.CopyDataIn(ArEndRiseY)

                uCrossRise.X.CopyDataIn(ArCrossRiseX)
                uCrossRise.Y.CopyDataIn(ArCrossRiseY)

                uCrossFall.X.CopyDataIn(ArCrossFallX)
                uCrossFall.Y.CopyDataIn(ArCrossFallY)

                uDiff.X.CopyDataIn(ArDiffX)
                uDiff.Y.CopyDataIn(ArDiffY)

                uTotal.X.CopyDataIn(ArTotalX)
                uTotal.Y.CopyDataIn(ArTotalY)
                ' Total and Diff hold every column's level and change but are excluded from
                ' display.
                uTotal.Display = SeriesDisplayEnum.Exclude

                uDiff.Display = SeriesDisplayEnum.Exclude

            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Builds one series of visible-row sums per column unless a mode flag hands the work
        ''' elsewhere. The flags are checked in the order waterfall, Pareto, standard deviation, and
        ''' the first true flag wins. The delegates receive Me.Grid rather than gg.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_ColumnAsOnePoint(ByVal gg As C1FlexGrid)
            If Me.IsWatterFalls Then
                Call Me.SetChartDataFor2DGraph_WatterFall(Me.Grid)
                Exit Sub
            End If

            If Me.IsPareto Then
                Call Me.SetChartDataFor2DGraph_Pareto(Me.Grid)
                Exit Sub
            End If

            If Me.IsStDev Then
                Call Me.SetChartDataFor2DGraph_StDev(Me.Grid)
                Exit Sub
            End If

            ' In the plain case the summing matches the other builders: one series goes in group
            ' 0, and group 1 is cleared and left empty.
            Try
                If Me.Data Is Nothing Then Exit Sub
                If Not Me.Data.Rank = 2 Then Exit Sub

                mvarDataSeries = Me.Data.GetUpperBound(0) - Me.Data.GetLowerBound(0) + 1
                mvarDataPoints = Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1) + 1

                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                Dim u As ChartDataSeries
                u = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                Dim ArX(mvarDataPoints - 1) As Double
                Dim ArY(mvarDataPoints - 1) As Double

                Dim i, ii As Integer

                Dim j As Integer
                j = 0
                For i = 1 To mvarDataPoints
                    ArX(i - 1) = CType(i, Double)
                Next

                Dim sumaReda As Double
                Dim TempDouble As Double
                For ii = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                    sumaReda = 0
                    For i = 1 To mvarDataSeries
                        ' Series i is tied to grid row Rows.Fixed - 1 + i; hidden rows are left
                        ' out of every column's sum.
                        If Not (Me.Grid Is Nothing) AndAlso (Me.Grid.Rows(Me.Grid.Rows.Fixed - 1 + i).Visible = False) Then Continue For
                        Try
                            TempDouble = Me.Data.GetValue(i, ii)
                            sumaReda = sumaReda + TempDouble
                        Catch ex As Exception

                        End Try

                    Next
                    ' ArY is filled in column order through j, so a zero-based or one-based second
                    ' dimension gives the same layout.
                    ArY(j) = sumaReda
                    j = j + 1
                Next

                u.X.CopyDataIn(ArX)
                u.Y.CopyDataIn(ArY)
                ' The series label is the graph name; axis value labels were cleared above and are
                ' not rebuilt here.
                u.Label = Me.GraphName


            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Builds two series, one per measure, unless scatter, measure-as-label or separate-points
        ''' mode is set; these are checked in that order. Each point is summed from that measure's
        ''' own sub-query data, and the sum is written back into Me.Data.
        ''' </summary>
        Private Sub SetChartDataFor2DGraph_PairMeasure(ByVal gg As C1FlexGrid)
            If Me.IsItScatter Then
                Call Me.SetChartDataFor2DGraph_Scatter(gg)
                Exit Sub
            End If

            If Me.IsMeasureAsLabel Then
                Call Me.SetChartDataFor2DGraph_MeasureAsLabels(gg)
                Exit Sub
            End If

            If Me.MeasurePairSeparatePoints Then
                Call Me.SetChartDataFor2DGraph_PairMeasure_Unstacked(gg)
                Exit Sub
            End If

            Try
                If Me.Data Is Nothing Then Exit Sub
                If Not Me.Data.Rank = 2 Then Exit Sub

                mvarDataSeries = Me.Data.GetUpperBound(0) - Me.Data.GetLowerBound(0) + 1
                ' The computed count is overridden at once: this build always makes exactly two
                ' series, whatever the size of Data's first dimension.
                mvarDataSeries = 2
                mvarDataPoints = Me.Data.GetUpperBound(1) - Me.Data.GetLowerBound(1) + 1

                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                Dim sumaReda As Double
                Dim brojMemberaUReduProracun As Integer
                Dim UniqueNameUReduProracun As String
                sumaReda = 0
                brojMemberaUReduProracun = 0
                UniqueNameUReduProracun = ""

                Dim ii As Integer

                ' X runs over the group count, so Groups.Count must not exceed mvarDataPoints;
                ' otherwise the write into ArX fails and the outer handler ends the build.
                brojMemberaUReduProracun = Me.Groups.Count

                Dim IndexMeasure As Integer
                For ii = 1 To mvarDataSeries
                    If ii = 1 Then
                        IndexMeasure = Me.Measure1index
                    ElseIf ii = 2 Then
                        IndexMeasure = Me.Measure2index
                    End If

                    Dim u As ChartDataSeries
                    ' ii - 1 places measure 1 in group 0 and measure 2 in group 1.
                    u = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(ii - 1).ChartData.SeriesList.AddNewSeries()

                    Dim ArX(mvarDataPoints - 1) As Double
                    Dim ArY(mvarDataPoints - 1) As Double


                    Dim i As Integer

                    Dim j As Integer
                    For i = 1 To brojMemberaUReduProracun
                        ArX(i - 1) = CType(i, Double)
                    Next

                    j = 0

                    Dim iIndexMember As Integer
                    ' iIndexMember advances only past real groups, so the sub-query data is read
                    ' at a compact column index. Example: groups real, dummy, real read columns 1,
                    ' none, 2, and the dummy point gets 0.
                    iIndexMember = 0
                    Try
                        ' If the lookup fails, UniqueNameUReduProracun keeps the previous
                        ' measure's name, or its initial value on the first pass.
                        UniqueNameUReduProracun = Me.QueryMeasuresInMDX(IndexMeasure).MeasureName
                    Catch ex As Exception

                    End Try

                    For i = Me.Data.GetLowerBound(1) To Me.Data.GetUpperBound(1)
                        sumaReda = 0
                        Dim bPreskoci As Boolean
                        bPreskoci = False
                        Try
                            Dim t As GroupSetter
                            t = Nothing
                            ' Column i is paired with Groups item i - 1. A missing or dummy setter
                            ' marks the column to be skipped. If the lookup throws, bPreskoci
                            ' stays False and the column is read at the current iIndexMember
                            ' without advancing it.
                            t = Me.GroupSetters.Item(Me.Groups.Item(i - 1), UniqueNameUReduProracun)
                            If t Is Nothing Then
                                bPreskoci = True
                            Else
                                If t.IsItDummy = True Then
                                    bPreskoci = True
                                Else
                                    iIndexMember = iIndexMember + 1
                                End If
                            End If


                        Catch ex As Exception

                        End Try
                        If Not bPreskoci Then
                            ' Sums the sub-query rows from 1 to the upper bound with the same
                            ' hidden-row filter. CDbl is not guarded here, so a cell that will not
                            ' convert ends the whole build through the outer handler.
                            For indrow As Integer = 1 To Me.QueryGraphSviMemberiKojeImam(IndexMeasure).Data.GetUpperBound(0)
                                If Not (Me.Grid Is Nothing) AndAlso (Me.Grid.Rows(Me.Grid.Rows.Fixed - 1 + indrow).Visible = False) Then Continue For
                                sumaReda = sumaReda + CDbl(Me.QueryGraphSviMemberiKojeImam(IndexMeasure).Data.GetValue(indrow, iIndexMember))
                            Next
                        End If

                        ' Writes the sum into Me.Data at row IndexMeasure + 1, column i, so
                        ' afterwards Data holds the per-measure totals; skipped columns are
                        ' written as 0.
                        Me.Data.SetValue(sumaReda, IndexMeasure + 1, i)

                        ArY(j) = sumaReda
                        j = j + 1

                    Next

                    u.X.CopyDataIn(ArX)
                    u.Y.CopyDataIn(ArY)

                    ' Legend text is taken only when IndexMeasure is within LegendLabels.Count;
                    ' otherwise this code sets no label or tooltip for the series.
                    If IndexMeasure <= Me.LegendLabels.Count Then
                        u.Label = Me.LegendLabels.Item(IndexMeasure).Value
                        u.TooltipTextLegend = Me.LegendLabels.Item(IndexMeasure).Value
                    End If
                Next

            Catch ex As Exception

            End Try
        End Sub


    End Class

End Namespace
