' The view's measure menu and distribution set-up, as FormDistributionAnalysisView has them for a
' query; here the measure is a StaticDistributionMeasure of the static report.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Math.Statistics
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class StaticFormDistributionAnalysisView

    ''' <summary>
    ''' One menu entry per numeric measure, the first one selected, then its distribution.
    ''' </summary>
    Private Sub InitialiseControlState()
        ' If there is no result, or it has no measures, no menu entry is added and no distribution
        ' is built.
        If QueryTableResult Is Nothing Then Exit Sub
        If QueryTableResult.QueryMeasures Is Nothing Then Exit Sub
        If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Sub

        ' The menu button gets the same image index, 30, as each entry button made below.
        RMSelectedMeasure.SmallImage = FormMain.MainForm.ImageList16Olap.Images(30)
        For Each MyQueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
            ' Only numeric measures get an entry. If none is numeric, the menu stays without
            ' entries, but InitialiseDistribution is still called.
            If MyQueryMeasure.IsNumeric Then
                ' Each entry gets its own StaticDistributionMeasure. Data and statistics cached on
                ' one measure later do not carry over to another.
                Dim MyMeasure As New StaticDistributionMeasure(MyQueryMeasure)
                Dim MyButton As New C1.Win.C1Ribbon.RibbonButton(MyMeasure.Caption, FormMain.MainForm.ImageList16Olap.Images(30))
                AddHandler MyButton.Click, AddressOf OnSelectedMeasure
                MyButton.Tag = MyMeasure
                RMSelectedMeasure.Items.Add(MyButton)
                ' The first numeric measure becomes the selection only while the menu's Tag is
                ' still empty, and a Tag set before this call is kept. For example, with measures
                ' Name, Sales and Cost, where Name is not numeric, Sales is selected.
                If RMSelectedMeasure.Tag Is Nothing Then
                    RMSelectedMeasure.Tag = MyMeasure
                    RMSelectedMeasure.Text = MyMeasure.Caption
                End If
            End If
        Next
        ' Runs once, after every entry is added, for whichever measure is current.
        InitialiseDistribution()
    End Sub

    ''' <summary>
    ''' Reads the selected measure's values and statistics (cached on the measure), takes the
    ''' reference value, segment counts and colours from the ribbon, splits the values into bands
    ''' below and above the reference, and rebuilds the grids and graph before running the view.
    ''' </summary>
    Private Sub InitialiseDistribution()
        Dim MyMeasure As StaticDistributionMeasure = Me.StaticDistributionMeasure
        If MyMeasure Is Nothing Then Exit Sub
        If QueryTableResult Is Nothing Then Exit Sub

        Try
            ' Values are read from the query grid only the first time. Later calls for the same
            ' measure, such as after a reference or segment change, reuse the cached array.
            If MyMeasure.Array Is Nothing Then MyMeasure.Array = QueryTableResult.GetMeasureData(MyMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl)
            ' With fewer than three values, the method exits and leaves the labels, grids and
            ' graph as they were.
            If MyMeasure.Array Is Nothing OrElse MyMeasure.Array.Length < 3 Then Exit Sub
            ' Statistics are computed once per measure and cached beside its values.
            If MyMeasure.DescriptiveStatistics Is Nothing Then
                Dim MyStatistics As New DescriptiveStatistics
                MyStatistics.SetData(MyMeasure.Array)
                MyMeasure.DescriptiveStatistics = MyStatistics
            End If
            Dim MyStats As DescriptiveStatistics = MyMeasure.DescriptiveStatistics

            ' Each figure shows four decimals with a leading digit, a minus sign rather than
            ' parentheses, and digit grouping. For example, a minimum of 1234.5 shows as "Min :
            ' 1,234.5000".
            RLMinimum.Text = "Min : " & FormatNumber(MyStats.Min, 4, TriState.True, TriState.False, TriState.True)
            RLMaximum.Text = "Max : " & FormatNumber(MyStats.Max, 4, TriState.True, TriState.False, TriState.True)
            RLAverage.Text = "Avg   : " & FormatNumber(MyStats.MeanAverage, 4, TriState.True, TriState.False, TriState.True)
            RLStdDev.Text = "StdDev   : " & FormatNumber(MyStats.StdDev, 4, TriState.True, TriState.False, TriState.True)

            ' Mean is the default. Select Case True takes the first pressed button in the order
            ' listed, so if none is pressed, the mean and its caption remain.
            mvarReferenceValue = MyStats.MeanAverage
            MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Mean
            RMParameters.Text = RBParameters_Mean.Text
            Select Case True
                Case RBParameters_Median.Pressed
                    mvarReferenceValue = MyStats.Median
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Median
                    RMParameters.Text = RBParameters_Median.Text
                Case RBParameters_0315_Average.Pressed
                    ' This gives 31.5% of the mean. For example, a mean of 200 gives 63.
                    mvarReferenceValue = MyStats.MeanAverage * (1 - 0.685)
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_68_LOW
                    RMParameters.Text = RBParameters_0315_Average.Text
                Case RBParameters_1685_Average.Pressed
                    ' This gives 168.5% of the mean. For example, a mean of 200 gives 337.
                    mvarReferenceValue = MyStats.MeanAverage * 1.685
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_68_HIGH
                    RMParameters.Text = RBParameters_1685_Average.Text
                Case RBParameters_005_Average.Pressed
                    ' This gives 5% of the mean. For example, a mean of 200 gives 10.
                    mvarReferenceValue = MyStats.MeanAverage * (1 - 0.95)
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_95_LOW
                    RMParameters.Text = RBParameters_005_Average.Text
                Case RBParameters_195Average.Pressed
                    mvarReferenceValue = MyStats.MeanAverage * 1.95
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Average_95_HIGH
                    RMParameters.Text = RBParameters_195Average.Text
                Case RBParameters_Average_STdDev.Pressed
                    mvarReferenceValue = MyStats.MeanAverage - MyStats.StdDev
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_1_LOW
                    RMParameters.Text = RBParameters_Average_STdDev.Text
                Case RBParameters_Average_And_StdDev.Pressed
                    mvarReferenceValue = MyStats.MeanAverage + MyStats.StdDev
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_1_HIGH
                    RMParameters.Text = RBParameters_Average_And_StdDev.Text
                Case RBParameters_Average_3_StdDev.Pressed
                    ' With a mean of 200 and a StdDev of 30, the reference is 200 - 90 = 110.
                    mvarReferenceValue = MyStats.MeanAverage - 3.0 * MyStats.StdDev
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_3_LOW
                    RMParameters.Text = RBParameters_Average_3_StdDev.Text
                Case RBParameters_Average_And_3_StdDev.Pressed
                    mvarReferenceValue = MyStats.MeanAverage + 3.0 * MyStats.StdDev
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.StdDev_3_HIGH
                    RMParameters.Text = RBParameters_Average_And_3_StdDev.Text
                Case RBParameters_20_Maximum.Pressed
                    ' This is a share of the maximum rather than of the mean. For example, a
                    ' maximum of 500 gives 100.
                    mvarReferenceValue = 0.2 * MyStats.Max
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_20
                    RMParameters.Text = RBParameters_20_Maximum.Text
                Case RBParameters_40_Maximum.Pressed
                    mvarReferenceValue = 0.4 * MyStats.Max
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_40
                    RMParameters.Text = RBParameters_40_Maximum.Text
                Case RBParameters_60_Maximum.Pressed
                    mvarReferenceValue = 0.6 * MyStats.Max
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_60
                    RMParameters.Text = RBParameters_60_Maximum.Text
                Case RBParameters_80_Maximum.Pressed
                    mvarReferenceValue = 0.8 * MyStats.Max
                    MyMeasure.StaticBalanceValueType = StaticDistributionMeasure.StaticBalanceValueTypeEnum.Max_80
                    RMParameters.Text = RBParameters_80_Maximum.Text
            End Select
            ' The label shows the reference value actually used, in the same four-decimal format
            ' as the statistics.
            RLReferenceValue.Text = "Value : " & FormatNumber(mvarReferenceValue, 4, TriState.True, TriState.False, TriState.True)

            ' Five segments apply below the reference unless a 10, 15, 20 or 25 button is pressed.
            ' The high side below uses the same rule.
            Dim MyLowSegments As Integer = 5
            Select Case True
                Case RTBLASegments_10.Pressed : MyLowSegments = 10
                Case RTBLASegments_15.Pressed : MyLowSegments = 15
                Case RTBLASegments_20.Pressed : MyLowSegments = 20
                Case RTBLASegments_25.Pressed : MyLowSegments = 25
            End Select
            Dim MyHighSegments As Integer = 5
            Select Case True
                Case RTBHASegments_10.Pressed : MyHighSegments = 10
                Case RTBHASegments_15.Pressed : MyHighSegments = 15
                Case RTBHASegments_20.Pressed : MyHighSegments = 20
                Case RTBHASegments_25.Pressed : MyHighSegments = 25
            End Select
            ' The chosen counts are stored on the measure together with the reference type and the
            ' colours.
            MyMeasure.LowSegments = MyLowSegments
            MyMeasure.HighSegments = MyHighSegments

            ' The first dimension of the result is used as the band count when colours are matched
            ' below. If the result is Nothing, the method exits before any colours or grids are
            ' touched.
            Dim MyRangeData(,) As Double = MyStats.GetSplittedFrequencyRanges(MyLowSegments, MyHighSegments, mvarReferenceValue)
            If MyRangeData Is Nothing Then Exit Sub
            MyMeasure.RangeData = MyRangeData

            ' The reference colour ends the lower gradient and starts the higher one, so both halves
            ' meet at the reference value.
            Dim MyLowColors(MyLowSegments - 1) As Color
            ' Each array holds exactly one colour per segment on its side. For example, 5 low and
            ' 10 high segments give 15 gradient colours.
            Dim MyHighColors(MyHighSegments - 1) As Color
            CreateGradientColors(MyLowColors, RCPLAColor.Color, RCPReferenceColor.Color)
            CreateGradientColors(MyHighColors, RCPReferenceColor.Color, RCPHAColor.Color)
            MyMeasure.LowColor = RCPLAColor.Color
            MyMeasure.HighColor = RCPHAColor.Color
            MyMeasure.ReferenceColor = RCPReferenceColor.Color
            ' Low gradient colours come first, then the high ones. For example, 5 + 5 colours for
            ' 12 bands leaves the last two bands in the high colour. If there are more colours
            ' than bands, the extra colours remain in the array.
            Dim MyColors As New List(Of Color)(MyLowColors)
            MyColors.AddRange(MyHighColors)
            ' One colour per band: any band beyond the two gradients takes the high colour.
            While MyColors.Count < MyRangeData.GetLength(0)
                MyColors.Add(RCPHAColor.Color)
            End While
            MyMeasure.RangeColors = MyColors.ToArray()

            ' The copied cells are in GridQueryResults before PrepareDistributionRanges receives
            ' it. The range grid and graph are rebuilt only after that call, and the run comes
            ' last.
            PrepareDistibutionGrid()
            MyMeasure.PrepareDistributionRanges(GridQueryResults, GridRange)
            PrepareRangeGrid()
            ClearGraph3D()
            PrepareGraph3D()
            ' The run handler is called directly, with no sender.
            OnRBRun(Nothing, EventArgs.Empty)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the measure's cells from the query grid into GridQueryResults, by display mode.
    ''' </summary>
    Private Sub PrepareDistibutionGrid()
        ' Both cells and styles are cleared, so no colouring from an earlier measure remains.
        QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
        QueryContext.GridHelperClass.ClearGridStyles(GridQueryResults)
        ' Fast and Personalized share one copy path. Any other display mode leaves the grid
        ' cleared and empty.
        Select Case QueryTableResult.DisplayMode
            Case QueryContext.DisplayModeEnum.Fast, QueryContext.DisplayModeEnum.Personalized
                PrepareDistibutionGridFast(StaticDistributionMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl, GridQueryResults)
            Case QueryContext.DisplayModeEnum.Full
                PrepareDistibutionGridFull(StaticDistributionMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl, GridQueryResults)
        End Select
    End Sub

    ''' <summary>
    ''' Lists the measure's bands in GridRange: number, low bound, a tick in the band's colour
    ''' (ticked bands are coloured), high bound and the cells found. Each row keeps its band.
    ''' </summary>
    Private Sub PrepareRangeGrid()
        ' The flag stays raised for the whole rebuild and is lowered after it, even when an
        ' exception is caught.
        mvarIsPreparingRangeGrid = True
        Try
            With GridRange
                ' Drawing is suspended while rows are added. The Catch turns it back on, so a
                ' failure does not leave the grid frozen.
                .Redraw = False
                ' The grid is reset to its single header row, and the FIELD_ constants index the
                ' five columns.
                .Rows.Count = 1
                .Cols.Count = 5
                .Rows.Fixed = 1
                .Cols.Fixed = 1
                .Item(0, FIELD_NUMBER) = "No"
                .Item(0, FIELD_RANGE_LOW) = "Low"
                .Item(0, FIELD_COLOR) = ""
                .Item(0, FIELD_RANGE_HIGH) = "High"
                .Item(0, FIELD_CELLS) = "Cells"
                ' A Boolean column displays each band's IsSelected as a check box.
                .Cols(FIELD_COLOR).DataType = GetType(Boolean)
                Dim MyIndex As Integer = 0
                For Each MyRange As StaticDistributionRange In StaticDistributionMeasure.StaticRanges
                    ' The counter starts at 1 because row 0 is the header, so it is both the row
                    ' index and the shown number. For example, the third band sits in row 3 with
                    ' No 3.
                    MyIndex += 1
                    .Rows.Count += 1
                    ' The row keeps its StaticDistributionRange, so a row can be traced back to
                    ' its band.
                    .Rows(MyIndex).UserData = MyRange
                    .Item(MyIndex, FIELD_NUMBER) = MyIndex
                    .Item(MyIndex, FIELD_RANGE_LOW) = MyRange.FormatedLowValue
                    .Item(MyIndex, FIELD_COLOR) = MyRange.IsSelected
                    ' The band's own style gives the check cell its colour.
                    .SetCellStyle(MyIndex, FIELD_COLOR, MyRange.Style)
                    .Item(MyIndex, FIELD_RANGE_HIGH) = MyRange.FormatedHighValue
                    .Item(MyIndex, FIELD_CELLS) = MyRange.StaticCells.Count
                Next
                ' Every column is sized to its content, the fixed number column included, after
                ' all rows exist.
                For MyCol As Integer = 0 To .Cols.Count - 1
                    .AutoSizeCol(MyCol)
                Next
                .Redraw = True
            End With
        Catch ex As Exception
            GridRange.Redraw = True
        End Try
        mvarIsPreparingRangeGrid = False
    End Sub

End Class
End Namespace
