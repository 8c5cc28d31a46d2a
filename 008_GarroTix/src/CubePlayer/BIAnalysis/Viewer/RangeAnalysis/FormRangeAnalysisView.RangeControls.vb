' Loads a range measure's settings into the ribbon controls of the range analysis form, and resets
' and refills its results grid. InitialiseRangeControls presses one low segment button, one high
' segment button and one reference-value button. It then works out the reference value from the
' measure's descriptive statistics and writes the statistics, that value and the measure's colours
' to labels and colour pickers. PrepareRangeAnalysisGrid resets the grid and stops if the query
' result holds no measures; otherwise it fills rows from the results table source's grid control
' and then prepares the 3D graph. Both methods catch any exception and show its message in an
' error box owned by the form, and neither passes the exception on.
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Command
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Imports GarroTix.CP3.Expressions

Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Licensing
Imports GarroTix.ReportingServices
Imports GarroTix.Common.AlphaImageList

Imports GarroTixABCAnalysis

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ArbPivotGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cube.Constants.CubeConstants

Imports GarroTix.Controls.MSOlap80.Designers.MdxEditor

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Cube

Imports CubePlayer.BIAnalysis.Viewer.Connectivity
Imports CubePlayer.BIAnalysis.Viewer.Connectivity.Cube
Imports CubePlayer.BIAnalysis.Viewer.Connectivity.QueryContext

Imports CubePlayer.BIAnalysis.Viewer.Connectivity.Cube.CubeMeasures
Imports CubePlayer.BIAnalysis.Viewer.Connectivity.Cube.CubeDimensions

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

    Partial Public Class FormRangeAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm


        ''' <summary>
        ''' Reads MyRangeMeasure and sets every segment, reference-value and colour control from it.
        ''' The measure is passed ByRef but is only read here. The steps must run in this order
        ''' because the reference value is worked out from whichever parameter button the
        ''' BalanceValueType switch has just pressed.
        ''' </summary>
        Private Sub InitialiseRangeControls(ByRef MyRangeMeasure As RangeMeasure)

            ' Set before the first button change, so every Pressed assignment below happens while
            ' the flag is True.
            mvarFirstPass = True

            Try

                ' Segments
                ' ********
                RTBLASegments_5.Pressed = False
                RTBLASegments_10.Pressed = False
                RTBLASegments_15.Pressed = False
                RTBLASegments_20.Pressed = False
                RTBLASegments_25.Pressed = False
                ' All five low buttons are released first, so exactly one ends up pressed. Only 5,
                ' 10, 15, 20 and 25 have a button. Any other LowSegments value, such as 0 or 12,
                ' falls to Case Else and presses the 5 button, so the ribbon can show 5 while the
                ' measure holds a different count.
                Select Case MyRangeMeasure.LowSegments
                    Case Is = 5
                        RTBLASegments_5.Pressed = True
                    Case Is = 10
                        RTBLASegments_10.Pressed = True
                    Case Is = 15
                        RTBLASegments_15.Pressed = True
                    Case Is = 20
                        RTBLASegments_20.Pressed = True
                    Case Is = 25
                        RTBLASegments_25.Pressed = True
                    Case Else
                        RTBLASegments_5.Pressed = True
                End Select
                RTBHASegments_5.Pressed = False
                RTBHASegments_10.Pressed = False
                RTBHASegments_15.Pressed = False
                RTBHASegments_20.Pressed = False
                RTBHASegments_25.Pressed = False
                ' The high segment buttons follow the same rule: all are released, then one is
                ' pressed, and an unsupported HighSegments value such as 30 is shown as 5.
                Select Case MyRangeMeasure.HighSegments
                    Case Is = 5
                        RTBHASegments_5.Pressed = True
                    Case Is = 10
                        RTBHASegments_10.Pressed = True
                    Case Is = 15
                        RTBHASegments_15.Pressed = True
                    Case Is = 20
                        RTBHASegments_20.Pressed = True
                    Case Is = 25
                        RTBHASegments_25.Pressed = True
                    Case Else
                        RTBHASegments_5.Pressed = True
                End Select


                ' Reference Value
                ' ***************
                RBParameters_Mean.Pressed = False
                RBParameters_Median.Pressed = False
                RBParameters_0315_Average.Pressed = False
                RBParameters_1685_Average.Pressed = False
                RBParameters_005_Average.Pressed = False
                RBParameters_195Average.Pressed = False

                RBParameters_Average_STdDev.Pressed = False
                RBParameters_Average_And_StdDev.Pressed = False

                RBParameters_Average_3_StdDev.Pressed = False
                RBParameters_Average_And_3_StdDev.Pressed = False

                RBParameters_20_Maximum.Pressed = False
                RBParameters_40_Maximum.Pressed = False
                RBParameters_60_Maximum.Pressed = False
                RBParameters_80_Maximum.Pressed = False

                ' All fourteen reference buttons were released above, and this switch presses
                ' exactly one of them. Any BalanceValueType that is not listed falls to Case Else
                ' and presses Mean.
                Select Case MyRangeMeasure.BalanceValueType
                    Case RangeMeasure.BalanceValueTypeEnum.AvgWithPercentageHigh
                        RBParameters_1685_Average.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.AvgWithPercentageLow
                        RBParameters_0315_Average.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.AvgWithPercentageSegmentHigh
                        RBParameters_195Average.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.AvgWithPercentageSegmentLow
                        RBParameters_005_Average.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.Maximum20
                        RBParameters_20_Maximum.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.Maximum40
                        RBParameters_40_Maximum.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.Maximum60
                        RBParameters_60_Maximum.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.Maximum80
                        RBParameters_80_Maximum.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.Mean
                        RBParameters_Mean.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.Median
                        RBParameters_Median.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.MeanAvgAndStDev
                        RBParameters_Average_And_StdDev.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.MeanAvgStDev
                        RBParameters_Average_STdDev.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.MeanAvgAndStDevX3
                        RBParameters_Average_And_3_StdDev.Pressed = True
                    Case RangeMeasure.BalanceValueTypeEnum.MeanAvgStDevX3
                        RBParameters_Average_3_StdDev.Pressed = True
                    Case Else
                        RBParameters_Mean.Pressed = True
                End Select

                ' The four statistics labels use four decimals, a leading zero, a minus sign
                ' rather than parentheses for negatives, and digit grouping. A Max of 1234.5 shows
                ' as "Max : 1,234.5000" with the current culture's separators, and a value of
                ' -0.25 shows as "-0.2500".
                RLMinimum.Text = "Min : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.Min, 4, TriState.True, TriState.False, TriState.True)
                RLMaximum.Text = "Max : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.Max, 4, TriState.True, TriState.False, TriState.True)
                RLAverage.Text = "Avg   : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.MeanAverage, 4, TriState.True, TriState.False, TriState.True)
                RLStdDev.Text = "StdDev   : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.StdDev, 4, TriState.True, TriState.False, TriState.True)

                ' Select Case True runs the first case whose button is pressed. Because the switch
                ' above left exactly one pressed, that button decides both the value and the text
                ' of the RMParameters menu. The value starts at 0 and the matching case overwrites
                ' it.
                mvarReferenceValue = 0
                Select Case True
                    Case RBParameters_Mean.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage
                        RMParameters.Text = RBParameters_Mean.Text
                    Case RBParameters_Median.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.Median
                        RMParameters.Text = RBParameters_Median.Text
                    Case RBParameters_0315_Average.Pressed
                        ' The percentage cases scale the mean by a fixed factor: a mean of 200
                        ' gives about 63 here, and the 1.685 case below gives 337.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * 0.31499999999999995
                        RMParameters.Text = RBParameters_0315_Average.Text
                    Case RBParameters_1685_Average.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * 1.685
                        RMParameters.Text = RBParameters_1685_Average.Text
                    Case RBParameters_005_Average.Pressed
                        ' With a mean of 200 this gives about 10, and the 1.95 case below gives
                        ' 390.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * 0.050000000000000044
                        RMParameters.Text = RBParameters_005_Average.Text
                    Case RBParameters_195Average.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * 1.95
                        RMParameters.Text = RBParameters_195Average.Text
                    Case RBParameters_Average_STdDev.Pressed
                        ' The standard-deviation cases move the mean by one or three deviations. A
                        ' mean of 50 with a StdDev of 4 gives 46 here, 54 for Average_And_StdDev,
                        ' 38 for the three-deviation minus case and 62 for the plus case. The
                        ' result can be negative.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage - MyRangeMeasure.DescriptiveStatistics.StdDev
                        RMParameters.Text = RBParameters_Average_STdDev.Text
                    Case RBParameters_Average_And_StdDev.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage + MyRangeMeasure.DescriptiveStatistics.StdDev
                        RMParameters.Text = RBParameters_Average_And_StdDev.Text
                    Case RBParameters_Average_3_StdDev.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage - (3 * MyRangeMeasure.DescriptiveStatistics.StdDev)
                        RMParameters.Text = RBParameters_Average_3_StdDev.Text
                    Case RBParameters_Average_And_3_StdDev.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage + (3 * MyRangeMeasure.DescriptiveStatistics.StdDev)
                        RMParameters.Text = RBParameters_Average_And_3_StdDev.Text
                    Case RBParameters_20_Maximum.Pressed
                        ' The maximum cases take a fraction of Max, so a Max of 250 gives 50, 100,
                        ' 150 or 200 for the 20, 40, 60 and 80 buttons.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.Max * 0.2
                        RMParameters.Text = RBParameters_20_Maximum.Text
                    Case RBParameters_40_Maximum.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.Max * 0.4
                        RMParameters.Text = RBParameters_40_Maximum.Text
                    Case RBParameters_60_Maximum.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.Max * 0.6
                        RMParameters.Text = RBParameters_60_Maximum.Text
                    Case RBParameters_80_Maximum.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.Max * 0.8
                        RMParameters.Text = RBParameters_80_Maximum.Text
                End Select

                ' Shows the value chosen above in the same number format as the statistics labels.
                RLReferenceValue.Text = "Value : " & FormatNumber(mvarReferenceValue, 4, TriState.True, TriState.False, TriState.True)

                ' The three colour pickers are copied from the measure's low, high and reference
                ' colours.
                RCPLAColor.Color = MyRangeMeasure.LowColor
                RCPHAColor.Color = MyRangeMeasure.HighColor

                RCPReferenceColor.Color = MyRangeMeasure.ReferenceColor

            Catch ex As Exception
                ' Any exception stops the remaining steps and is shown in an error box owned by
                ' the form, captioned with the form's title. It is not rethrown, so the caller
                ' carries on.
                System.Windows.Forms.MessageBox.Show(Me, ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

            ' This runs after the Try/Catch, so the flag is cleared even when a step throws. An
            ' exception ends the remaining steps with a message, and later labels and colour
            ' pickers keep their previous values.
            mvarFirstPass = False

        End Sub

        ''' <summary>
        ''' Resets the results grid and, when there are measures to show, fills its rows and then
        ''' the 3D graph.
        ''' </summary>
        Private Sub PrepareRangeAnalysisGrid()

            Try

                ' These resets run before the checks, so an early return still leaves the grid in
                ' this reset state, with Highlight cleared and a light steel blue empty area.
                GridHelperClass.ClearGrid(GridQueryResults)
                GridHelperClass.ClearGridStyles(GridQueryResults)
                GridQueryResults.Styles.Highlight.Clear(StyleElementFlags.All)
                GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue

                ' Three separate checks stop the work when there is no result, no measure
                ' collection, or an empty one. Keeping them apart means QueryMeasures is read only
                ' after QueryTableResult is known to exist, and Count only after QueryMeasures is
                ' known to exist.
                If QueryTableResult Is Nothing Then
                    Return
                End If

                If QueryTableResult.QueryMeasures Is Nothing Then
                    Return
                End If

                If QueryTableResult.QueryMeasures.Count <= 0 Then
                    Return
                End If

                ' Rows come from the results table source's grid control. The graph is prepared
                ' only after the rows, so an exception while filling rows skips the graph.
                PrepareRangeAnalysisRows(CubePlayerResultsTableSource.GridQueryControl, GridQueryResults)

                PrepareGraph3D()

            Catch ex As Exception
                ' Errors from resetting, filling or graphing are reported the same way as in
                ' InitialiseRangeControls and are not passed on.
                System.Windows.Forms.MessageBox.Show(Me, ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

        End Sub

    End Class

End Namespace
