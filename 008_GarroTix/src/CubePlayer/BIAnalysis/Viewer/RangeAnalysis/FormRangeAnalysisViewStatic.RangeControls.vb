' Brings the range-analysis ribbon into line with a RangeMeasureStatic settings object and
' rebuilds the range-analysis results grid. InitialiseRangeControls clears each toggle group and
' presses the button matching the settings. It then fills the statistics labels, works out a
' reference value from whichever balance button ended up pressed, and copies the three colours
' into the pickers. mvarFirstPass is True for the length of that sync and False afterwards, even
' when an error is caught. PrepareRangeAnalysisGrid wipes the grid, stops if there are no query
' measures, then builds rows and the 3D graph and enables merging on the fixed columns. Both
' methods show any exception in an error message box owned by the form and do not rethrow it.
Option Explicit On

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd.ParameterExtractor
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Partial Public Class FormRangeAnalysisViewStatic
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Controls "
#End Region

#Region " Private Members "
#End Region

#Region " Ribbon Methods "

        ''' <summary>
        ''' Reads the settings object only; although it is passed ByRef, the method never reassigns
        ''' it, so the caller's reference is unchanged.
        ''' </summary>
        Private Sub InitialiseRangeControls(ByRef MyRangeMeasure As RangeMeasureStatic)
            'Controls : Range Controls
            'Methods to Initialise Range Controls to current settings object

            mvarFirstPass = True
            ' Errors go to the Catch below, which leaves the remaining controls unsynced but still
            ' lets mvarFirstPass return to False.
            Try

                'Low Segments 5/10/15/20/25 
                'Init Ribbon Controls LOW
                RTBLASegments_5.Pressed = False
                RTBLASegments_10.Pressed = False
                RTBLASegments_15.Pressed = False
                RTBLASegments_20.Pressed = False
                RTBLASegments_25.Pressed = False

                ' Subtracting 5 turns the allowed counts 5, 10, 15, 20 and 25 into 0 to 20 in
                ' steps of 5; for example, LowSegments 15 gives 10 and presses the 15 button,
                ' while 12 or 30 falls to Case Else and presses 5 without changing the settings
                ' object.
                Select Case (MyRangeMeasure.LowSegments - 5)
                    Case 0
                        RTBLASegments_5.Pressed = True
                    Case 5
                        RTBLASegments_10.Pressed = True
                    Case 10
                        RTBLASegments_15.Pressed = True
                    Case 15
                        RTBLASegments_20.Pressed = True
                    Case 20
                        RTBLASegments_25.Pressed = True
                    Case Else
                        RTBLASegments_5.Pressed = True 'Default to 5
                End Select

                'High Segments
                'Init Ribbon Controls HIGH
                RTBHASegments_5.Pressed = False
                RTBHASegments_10.Pressed = False
                RTBHASegments_15.Pressed = False
                RTBHASegments_20.Pressed = False
                RTBHASegments_25.Pressed = False

                ' Same mapping for the high group; for example, HighSegments 25 gives 20 and
                ' presses the 25 button.
                Select Case (MyRangeMeasure.HighSegments - 5)
                    Case 0
                        RTBHASegments_5.Pressed = True
                    Case 5
                        RTBHASegments_10.Pressed = True
                    Case 10
                        RTBHASegments_15.Pressed = True
                    Case 15
                        RTBHASegments_20.Pressed = True
                    Case 20
                        RTBHASegments_25.Pressed = True
                    Case Else
                        RTBHASegments_5.Pressed = True 'Default to 5
                End Select

                'Clear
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

                ' Translates the stored balance type into a pressed button; AverageStdDev maps to
                ' the plus-one-deviation button and AverageStdDevMinus to the minus one, and any
                ' unlisted value falls back to Mean.
                Select Case MyRangeMeasure.BalanceValueType
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Average1685
                        RBParameters_1685_Average.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Average0315
                        RBParameters_0315_Average.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Average195
                        RBParameters_195Average.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Average05
                        RBParameters_005_Average.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Maximum25
                        RBParameters_20_Maximum.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Maximum50
                        RBParameters_40_Maximum.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Maximum75
                        RBParameters_60_Maximum.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Maximum95
                        RBParameters_80_Maximum.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Mean
                        RBParameters_Mean.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Median
                        RBParameters_Median.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.AverageStdDev
                        RBParameters_Average_And_StdDev.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.AverageStdDevMinus
                        RBParameters_Average_STdDev.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Average3StdDev
                        RBParameters_Average_And_3_StdDev.Pressed = True
                    Case RangeMeasureStatic.BalanceValueStaticTypeEnum.Average3StdDevMinus
                        RBParameters_Average_3_StdDev.Pressed = True
                    Case Else
                        RBParameters_Mean.Pressed = True
                End Select

                'Labels
                RLMinimum.Text = "Min : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.Min, 4, TriState.True, TriState.False, TriState.True)
                RLMaximum.Text = "Max : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.Max, 4, TriState.True, TriState.False, TriState.True)
                RLAverage.Text = "Avg   : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.MeanAverage, 4, TriState.True, TriState.False, TriState.True)
                RLStdDev.Text = "StdDev   : " & FormatNumber(MyRangeMeasure.DescriptiveStatistics.StdDev, 4, TriState.True, TriState.False, TriState.True)

                mvarReferenceValue = 0
                ' Select Case True takes the first pressed button, so the reference value follows
                ' the button state set above rather than reading BalanceValueType again.
                Select Case True
                    Case RBParameters_Mean.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage
                        ' The menu caption copies the chosen button's text so the ribbon shows the
                        ' active choice.
                        RMParameters.Text = RBParameters_Mean.Text
                    Case RBParameters_Median.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.Median
                        RMParameters.Text = RBParameters_Median.Text
                    Case RBParameters_0315_Average.Pressed
                        ' 1 - 0.685 is 0.315, so a mean of 200 gives 63.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * (1 - 0.685)
                        RMParameters.Text = RBParameters_0315_Average.Text
                    Case RBParameters_1685_Average.Pressed
                        ' A mean of 200 gives 337.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * 1.685
                        RMParameters.Text = RBParameters_1685_Average.Text
                    Case RBParameters_005_Average.Pressed
                        ' 1 - 0.95 is 0.05, so a mean of 200 gives 10.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * (1 - 0.95)
                        RMParameters.Text = RBParameters_005_Average.Text
                    Case RBParameters_195Average.Pressed
                        ' A mean of 200 gives 390.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage * 1.95
                        RMParameters.Text = RBParameters_195Average.Text
                    Case RBParameters_Average_STdDev.Pressed
                        ' With a mean of 200 and a standard deviation of 30 this gives 170; the
                        ' next branch adds instead and gives 230.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage - MyRangeMeasure.DescriptiveStatistics.StdDev
                        RMParameters.Text = RBParameters_Average_STdDev.Text
                    Case RBParameters_Average_And_StdDev.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage + MyRangeMeasure.DescriptiveStatistics.StdDev
                        RMParameters.Text = RBParameters_Average_And_StdDev.Text
                    Case RBParameters_Average_3_StdDev.Pressed
                        ' With the same figures three deviations give 200 - 90 = 110, and the next
                        ' branch gives 290.
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage - 3 * MyRangeMeasure.DescriptiveStatistics.StdDev
                        RMParameters.Text = RBParameters_Average_3_StdDev.Text
                    Case RBParameters_Average_And_3_StdDev.Pressed
                        mvarReferenceValue = MyRangeMeasure.DescriptiveStatistics.MeanAverage + 3 * MyRangeMeasure.DescriptiveStatistics.StdDev
                        RMParameters.Text = RBParameters_Average_And_3_StdDev.Text
                    Case RBParameters_20_Maximum.Pressed
                        ' Fractions of the maximum: a maximum of 500 gives 100 here, and 200, 300
                        ' and 400 for the 0.4, 0.6 and 0.8 branches.
                        mvarReferenceValue = 0.2 * MyRangeMeasure.DescriptiveStatistics.Max
                        RMParameters.Text = RBParameters_20_Maximum.Text
                    Case RBParameters_40_Maximum.Pressed
                        mvarReferenceValue = 0.4 * MyRangeMeasure.DescriptiveStatistics.Max
                        RMParameters.Text = RBParameters_40_Maximum.Text
                    Case RBParameters_60_Maximum.Pressed
                        mvarReferenceValue = 0.6 * MyRangeMeasure.DescriptiveStatistics.Max
                        RMParameters.Text = RBParameters_60_Maximum.Text
                    Case RBParameters_80_Maximum.Pressed
                        mvarReferenceValue = 0.8 * MyRangeMeasure.DescriptiveStatistics.Max
                        RMParameters.Text = RBParameters_80_Maximum.Text
                End Select
                ' Uses the same four-decimal format as the statistics labels.
                RLReferenceValue.Text = "Value : " & FormatNumber(mvarReferenceValue, 4, TriState.True, TriState.False, TriState.True)

                'Color
                RCPLAColor.Color = MyRangeMeasure.LowColor
                RCPHAColor.Color = MyRangeMeasure.HighColor
                RCPReferenceColor.Color = MyRangeMeasure.ReferenceColor

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(Me, ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
            ' Placed after the Try block so the flag is cleared whether or not the sync failed.
            mvarFirstPass = False
        End Sub

        ''' <summary>
        ''' Rebuilds the grid from the current QueryTableResult, using the rows from the results
        ''' source's query control.
        ''' </summary>
        Private Sub PrepareRangeAnalysisGrid()
            'Method to prepare the range analysis results grid
            Dim i As Integer
            Try

                'Clear all
                GridHelperClass.ClearGrid(GridQueryResults)
                GridHelperClass.ClearGridStyles(GridQueryResults)
                GridQueryResults.Styles.Highlight.Clear(StyleElementFlags.All)
                ' Gives the area beyond the last cell a fixed background colour.
                GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue

                'Check if contains query results
                If QueryTableResult Is Nothing Then Exit Sub
                If QueryTableResult.QueryMeasures Is Nothing Then Exit Sub
                If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Sub

                ' Rows are built before the 3D graph is prepared, and before the merge and sort
                ' settings below are applied.
                PrepareRangeAnalysisRows(CubePlayerResultsTableSource.GridQueryControl, GridQueryResults)
                PrepareGraph3D()

                ' In C1FlexGrid, RestrictCols merges a column's cells only where the cells to
                ' their left are merged too, so the fixed columns group as a hierarchy.
                GridQueryResults.AllowMerging = AllowMergingEnum.RestrictCols
                ' Sorting is limited to one column at a time.
                GridQueryResults.AllowSorting = AllowSortingEnum.SingleColumn


                'Prepare column merge
                For i = 0 To (Me.FixedColumnCount - 1)
                    GridQueryResults.Cols(i).AllowMerging = True
                Next

            Catch ex As Exception
                ' The error is only shown to the user, so the grid may stay partly built.
                System.Windows.Forms.MessageBox.Show(Me, ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

    End Class
End Namespace
