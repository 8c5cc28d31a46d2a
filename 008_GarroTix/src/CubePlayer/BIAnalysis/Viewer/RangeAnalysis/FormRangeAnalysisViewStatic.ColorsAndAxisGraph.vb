' Assigns colours to the ranges of the static range analysis, paints proportional bars in the
' selected-range grid, and builds the X-series chart for one range. PrepareColors reads the low,
' reference and high colour pickers and, for more than three ranges, blends them through
' CreateGradientColors into RangeMeasureStatic.RangeColors. Each picker's change handler re-runs
' InitialiseRangeAnalysis(False) once the form's first pass is over and the picked colour differs
' from the one stored on RangeMeasureStatic. The grid draw handler scales each data cell in
' columns 2 to 4 against a maximum held in that column's UserData, and PrepareAxisXGraph plots a
' range's row values together with their running total.
Imports GarroTixCommonErrorInfo.ErrorHandling.FormErrorReport
Imports GarroTixCommonErrorInfo.ErrorHandling
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.C1Preview
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Core.OlapExplorer
Imports GarroTix.Orion.Core.Filters
Imports GarroTix.CPHelper
Imports GarroTix.CP3.Expressions
Imports GarroTixInteropAdomdQueryContext
Imports GarroTixInteropAdomdFunctionSource
Imports GarroTixInteropAdomdQueryDesigner
Imports C1.C1Excel
Imports CubePlayer.BIAnalysis.Calculations

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisViewStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " ---------------- Private Variables "
#End Region

#Region " ---------------- Control Event Handling "
    ''' <summary>
    ''' Colours the ranges from the three pickers; any exception is swallowed, so a failure leaves
    ''' the colours already set and no message is shown.
    ''' </summary>
    Private Sub PrepareColors()
        Try
            If RangeMeasureStatic IsNot Nothing AndAlso RangeMeasureStatic.RangesStatic.Count > 0 Then

                ' Up to three ranges get the picker colours directly on their styles, ordered low,
                ' reference, high; with two ranges the reference colour is not used.
                Select Case RangeMeasureStatic.RangesStatic.Count
                    Case 1
                        RangeMeasureStatic.RangesStatic(0).Style.BackColor = RCPLAColor.Color
                    Case 2
                        RangeMeasureStatic.RangesStatic(0).Style.BackColor = RCPLAColor.Color
                        RangeMeasureStatic.RangesStatic(1).Style.BackColor = RCPHAColor.Color
                    Case 3
                        RangeMeasureStatic.RangesStatic(0).Style.BackColor = RCPLAColor.Color
                        RangeMeasureStatic.RangesStatic(1).Style.BackColor = RCPReferenceColor.Color
                        RangeMeasureStatic.RangesStatic(2).Style.BackColor = RCPHAColor.Color
                    ' More than three ranges are split into a low half blended from low to
                    ' reference and a high half blended from reference to high; here only
                    ' RangeMeasureStatic.RangeColors is filled and no range style is touched.
                    Case Is > 3

                        Dim LowCount As Integer = 0
                        Dim HighCount As Integer = 0
                        LowCount = (RangeMeasureStatic.RangesStatic.Count \ 2)
                        HighCount = (RangeMeasureStatic.RangesStatic.Count \ 2)
                        ' Integer division drops the odd range, so the high half takes it: 5
                        ' ranges give LowCount 2 and HighCount 2, the sum 4 is short by one, and
                        ' HighCount becomes 3.
                        If (LowCount + HighCount) < RangeMeasureStatic.RangesStatic.Count Then
                            HighCount += (RangeMeasureStatic.RangesStatic.Count - (LowCount + HighCount))
                        End If

                        ' Both halves have at least two entries here because the count is at least
                        ' 4, so CreateGradientColors never divides by a zero length.
                        Dim LowColors(0 To LowCount - 1) As Color
                        Dim HighColors(0 To HighCount - 1) As Color
                        CreateGradientColors(LowColors, RCPLAColor.Color, RCPReferenceColor.Color)
                        CreateGradientColors(HighColors, RCPReferenceColor.Color, RCPHAColor.Color)

                        If LowColors IsNot Nothing AndAlso HighColors IsNot Nothing Then
                            ' Colors starts sized to the low half and is grown one slot per high
                            ' colour, giving low colours first and high colours after, one per
                            ' range.
                            Dim Colors(0 To LowCount - 1) As Color

                            For RangeRowIndex As Integer = LowColors.GetLowerBound(0) To LowColors.GetUpperBound(0)
                                Colors(RangeRowIndex) = LowColors(RangeRowIndex)
                            Next RangeRowIndex

                            ' For 5 ranges Colors grows from indices 0..1 to 0..4, each new last
                            ' slot taking the next high colour.
                            For RangeRowIndex As Integer = HighColors.GetLowerBound(0) To HighColors.GetUpperBound(0)
                                ReDim Preserve Colors(0 To Colors.GetUpperBound(0) + 1)
                                Colors(Colors.GetUpperBound(0)) = HighColors(RangeRowIndex)
                            Next RangeRowIndex

                            RangeMeasureStatic.RangeColors = Colors
                        End If
                End Select

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills every slot of MyColors with a step from MyStartColor towards MyEndColor on the red,
    ''' green and blue channels (startA holds the red channel); the result is always opaque.
    ''' </summary>
    Private Sub CreateGradientColors(ByRef MyColors() As Color, ByVal MyStartColor As Color, ByVal MyEndColor As Color)

        Dim startA As Integer = MyStartColor.R
        Dim startG As Integer = MyStartColor.G
        Dim startB As Integer = MyStartColor.B

        Dim endA As Integer = MyEndColor.R
        Dim endG As Integer = MyEndColor.G
        Dim endB As Integer = MyEndColor.B

        ' The step is the channel difference divided by the slot count and rounded by CInt, so
        ' rounding can leave the last colour a little off the end colour.
        Dim changeA As Integer = CInt((endA - startA) / MyColors.Length)
        Dim changeG As Integer = CInt((endG - startG) / MyColors.Length)
        Dim changeB As Integer = CInt((endB - startB) / MyColors.Length)

        Dim myIndex As Integer
        For myIndex = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

            ' The step is added before the first assignment, so slot 0 is one step past the start
            ' and the last slot lands near the end colour: red 0 to 100 over 2 slots gives 50 then
            ' 100.
            startA = startA + changeA
            startG += changeG
            startB += changeB
            ' Clamping keeps each channel in 0..255 so Color.FromArgb does not throw when rounded
            ' steps overshoot.
            If startA > 255 Then startA = 255
            If startG > 255 Then startG = 255
            If startB > 255 Then startB = 255
            If startA < 0 Then startA = 0
            If startG < 0 Then startG = 0
            If startB < 0 Then startB = 0
            MyColors(myIndex) = Color.FromArgb(startA, startG, startB)
        Next
    End Sub
    Private Sub RCPLAColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RCPLAColor.SelectedColorChanged
        ' Ignores picker changes made while the form is still on its first pass.
        If mvarFirstPass Then Exit Sub
        ' Without a range measure there is no stored colour to compare, so the analysis is always
        ' rebuilt; otherwise it is rebuilt only when the low colour actually changed.
        If Not RangeMeasureStatic Is Nothing Then
            Dim OldColor As Color
            OldColor = RangeMeasureStatic.LowColor
            If OldColor.Equals(RCPLAColor.Color) = False Then
                InitialiseRangeAnalysis(False)
            End If
        Else
            InitialiseRangeAnalysis(False)
        End If
    End Sub
    Private Sub RCPHAColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RCPHAColor.SelectedColorChanged
        If mvarFirstPass Then Exit Sub
        ' Same rule as the low picker, compared against the stored high colour.
        If Not RangeMeasureStatic Is Nothing Then
            Dim OldColor As Color
            OldColor = RangeMeasureStatic.HighColor
            If OldColor.Equals(RCPHAColor.Color) = False Then
                InitialiseRangeAnalysis(False)
            End If
        Else
            InitialiseRangeAnalysis(False)
        End If
    End Sub
    Private Sub RCPReferenceColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RCPReferenceColor.SelectedColorChanged
        If mvarFirstPass Then Exit Sub
        ' Same rule as the low picker, compared against the stored reference colour.
        If Not RangeMeasureStatic Is Nothing Then
            Dim OldColor As Color
            OldColor = RangeMeasureStatic.ReferenceColor
            If OldColor.Equals(RCPReferenceColor.Color) = False Then
                InitialiseRangeAnalysis(False)
            End If
        Else
            InitialiseRangeAnalysis(False)
        End If
    End Sub
    ''' <summary>
    ''' Draws a horizontal bar in data cells of columns 2, 3 and 4 whose width is the cell's
    ''' UserData divided by the column's UserData maximum, times the column's displayed width; other
    ''' columns and fixed rows fall through to default drawing.
    ''' </summary>
    Private Sub OnGridRangeSelectedOwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridRangeSelected.OwnerDrawCell
        Dim r As Rectangle
        Select Case e.Col

            Case 2

                ' A column without a maximum in its UserData, or a fixed header row, is left to
                ' the grid's own drawing.
                If Not GridRangeSelected.Cols.Item(2).UserData Is Nothing AndAlso e.Row >= GridRangeSelected.Rows.Fixed Then

                    r = e.Bounds
                    Dim CaptionPercent As Double = CType(GridRangeSelected.GetUserData(e.Row, 2), Double)
                    Dim MaxPercent As Double = CType(GridRangeSelected.Cols.Item(2).UserData, Double)
                    ' With a width of 100, a cell value of 30 and a maximum of 60, the bar is
                    ' Floor(100 * 30 / 60) = 50 pixels wide.
                    Dim CaptionWidth As Double = Math.Floor(GridRangeSelected.Cols.Item(2).WidthDisplay * CaptionPercent / MaxPercent)
                    r.Width = CInt(CaptionWidth)

                    ' Background and border are drawn first, then the bar, and the content last so
                    ' the text stays on top of the bar.
                    e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                    ' Each Inflate(-1, -1) shrinks the rectangle by one pixel per side, so the
                    ' second fill leaves a one-pixel ring of the outer colour around the inner
                    ' fill.
                    r.Inflate(-1, -1)
                    Using OuterBrush As New SolidBrush(Color.FromArgb(193, 229, 255))
                        e.Graphics.FillRectangle(OuterBrush, r)
                    End Using
                    r.Inflate(-1, -1)
                    Using InnerBrush As New SolidBrush(Color.FromArgb(227, 239, 255))
                        e.Graphics.FillRectangle(InnerBrush, r)
                    End Using
                    e.DrawCell(DrawCellFlags.Content)

                End If
            Case 3

                If Not GridRangeSelected.Cols.Item(3).UserData Is Nothing AndAlso e.Row >= GridRangeSelected.Rows.Fixed Then
                    Dim MaxWidth As Integer
                    Dim CurrentPercent As Double
                    Dim MaxPercent As Double
                    Dim CurrentWidth As Double
                    r = e.Bounds
                    CurrentPercent = CType(GridRangeSelected.GetUserData(e.Row, 3), Double)
                    MaxPercent = CType(GridRangeSelected.Cols.Item(3).UserData, Double)
                    MaxWidth = GridRangeSelected.Cols.Item(3).WidthDisplay
                    CurrentWidth = Math.Floor(MaxWidth * CurrentPercent / MaxPercent)
                    r.Width = CInt(CurrentWidth)
                    ' Bars shorter than the cell by at least two pixels are widened by two to make
                    ' up for the one-pixel insets; a bar at full width, or within a pixel of it,
                    ' is left alone.
                    If r.Width < MaxWidth Then
                        If MaxWidth - r.Width >= 2 Then r.Width = r.Width + 2
                    End If
                    e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                    r.Inflate(-1, -1)
                    Using OuterBrush As New SolidBrush(Color.FromArgb(193, 229, 255))
                        e.Graphics.FillRectangle(OuterBrush, r)
                    End Using
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, r)
                    e.DrawCell(DrawCellFlags.Content)

                End If

            Case 4

                If Not GridRangeSelected.Cols.Item(4).UserData Is Nothing AndAlso e.Row >= GridRangeSelected.Rows.Fixed Then
                    Dim MaxWidth As Integer
                    Dim MaxPercent As Double
                    Dim CurrentPercent As Double
                    Dim CurrentWidth As Double
                    r = e.Bounds
                    CurrentPercent = CType(GridRangeSelected.GetUserData(e.Row, 4), Double)
                    MaxPercent = CType(GridRangeSelected.Cols.Item(4).UserData, Double)
                    MaxWidth = GridRangeSelected.Cols.Item(4).WidthDisplay
                    ' Unlike columns 2 and 3 the width is not floored, so CInt rounds it to the
                    ' nearest pixel.
                    CurrentWidth = MaxWidth * CurrentPercent / MaxPercent
                    r.Width = CInt(CurrentWidth)
                    If r.Width < MaxWidth Then
                        If MaxWidth - r.Width >= 2 Then r.Width = r.Width + 2
                    End If
                    e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                    r.Inflate(-1, -1)
                    ' The red fill left after the second inset forms a one-pixel red outline
                    ' around the yellow bar.
                    e.Graphics.FillRectangle(Brushes.Red, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, r)
                    e.DrawCell(DrawCellFlags.Content)

                End If

        End Select
    End Sub
    ''' <summary>
    ''' Adds a line series of the range's row values to chart group 0 and a running-total area
    ''' series to group 1, then labels the axes; any exception is swallowed and leaves the chart
    ''' partly built.
    ''' </summary>
    Private Sub PrepareAxisXGraph(ByRef MyRange As RangeStatic, ByVal MyHeader As String)
        Try

            Dim CaptionList As New GarroTix.Strings.StringCollection
            Dim StackingExist As Boolean = False
            Dim RowIndex As Integer = 0
            Dim RowCount As Integer = 0
            Dim RangeRowStatic As RangeRowStatic
            Dim SeriesX As ChartDataSeries

            RowIndex = 1
            RowCount = MyRange.RangeRowsStatic.Count

            ' A new series is added on every call, so earlier series in group 0 stay on the chart.
            SeriesX = Graph2DSeriesX.ChartGroups.Item(0).ChartData.SeriesList.AddNewSeries()
            Dim XValues(0 To RowCount - 1) As Double
            Dim YValues(0 To RowCount - 1) As Double
            Dim YCumulativeValues(0 To RowCount - 1) As Double
            Dim YPerentages(0 To RowCount - 1) As Double
            Dim RangeMin As Double = Double.MaxValue
            Dim RangeMax As Double = Double.MinValue
            Dim myIndex As Integer
            Dim CumulativeValue As Double = 0
            Dim CumulativeMin As Double = Double.MaxValue
            Dim CumulativeMax As Double = Double.MinValue


            For myIndex = 0 To RowCount - 1
                XValues(myIndex) = myIndex
            Next
            For myIndex = 0 To RowCount - 1
                YValues(myIndex) = 0
            Next
            ' YCumulativeValues holds the row indices and serves as the X data for the
            ' running-total series; the running totals themselves go into YPerentages.
            For myIndex = 0 To RowCount - 1
                YCumulativeValues(myIndex) = myIndex
            Next
            For myIndex = 0 To RowCount - 1
                YPerentages(myIndex) = 0.0
            Next

            myIndex = 0
            For Each RangeRowStatic In MyRange.RangeRowsStatic
                ' Each row's value is looked up by the current range measure's unique name, and
                ' the value minimum, maximum and running total are tracked in the same pass.
                YValues(myIndex) = RangeRowStatic.RangeRowMeasuresStatic.Item(RangeMeasureStatic.UniqueName).Value
                RangeMin = Math.Min(RangeMin, YValues(myIndex))
                RangeMax = Math.Max(RangeMax, YValues(myIndex))
                CumulativeValue += YValues(myIndex)
                CumulativeMin = Math.Min(CumulativeMin, CumulativeValue)
                CumulativeMax = Math.Max(CumulativeMax, CumulativeValue)
                YPerentages(myIndex) = CumulativeValue
                myIndex += 1
                CaptionList.Add(RangeRowStatic.Caption)
            Next
            SeriesX.X.CopyDataIn(XValues)
            SeriesX.Y.CopyDataIn(YValues)

            ' The style is applied to every series in group 0, not just the one added above, and
            ' their fill takes the range's back colour.
            If Graph2DSeriesX.ChartGroups.Item(0).ChartData.SeriesList.Count > 0 Then
                For Each SeriesX In Graph2DSeriesX.ChartGroups.Item(0).ChartData.SeriesList
                    SeriesX.LineStyle.Pattern = LinePatternEnum.Solid
                    SeriesX.LineStyle.Thickness = 2
                    SeriesX.LineStyle.Color = Color.Red
                    SeriesX.SymbolStyle.Color = Color.Blue
                    SeriesX.SymbolStyle.Shape = SymbolShapeEnum.None
                    SeriesX.FillStyle.Color1 = MyRange.Style.BackColor
                Next
            End If

            With Graph2DSeriesX.Header
                .Text = MyHeader
                .Visible = True
            End With

            StackingExist = Graph2DSeriesX.ChartGroups.Group0.Stacked


            With Graph2DSeriesX.ChartArea.AxisX
                .AnnoMethod = AnnotationMethodEnum.ValueLabels
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True
                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.None
                .OnTop = False

                ' X labels are rebuilt from the row captions at the same indices used as X values,
                ' so label N names the Nth row.
                .ValueLabels.Clear()
                If CaptionList IsNot Nothing AndAlso CaptionList.Count > 0 Then

                    For Index As Integer = 0 To RowCount - 1
                        If Index < CaptionList.Count Then
                            Dim ValueLabel As C1.Win.C1Chart.ValueLabel
                            ValueLabel = .ValueLabels.AddNewLabel
                            ValueLabel.NumericValue = Index
                            ValueLabel.Text = CaptionList(Index)

                        End If
                    Next
                    ' Captions are rotated 90 degrees so long row names do not overlap.
                    .AnnotationRotation = 90
                End If

            End With


            With Graph2DSeriesX.ChartArea.AxisY
                .AnnoMethod = AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.West
                .OnTop = False
                ' The Y axis starts at zero unless a value is negative, in which case it starts at
                ' the lowest value and the origin is no longer automatic.
                If RangeMin < 0 Then
                    .Min = RangeMin
                    .AutoOrigin = False
                Else
                    .Min = 0
                End If
                .Max = RangeMax
                .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside

                .GridMajor.Visible = True
                .GridMinor.Visible = False

            End With

            With Graph2DSeriesX


                ' Group 1 is switched to an area chart and plots the running total against the row
                ' indices; the secondary Y axis is hidden.
                .ChartGroups.Item(1).ChartType = Chart2DTypeEnum.Area
                .ChartGroups.Item(1).Visible = True
                Dim MySeriesX As C1.Win.C1Chart.ChartDataSeries
                MySeriesX = .ChartGroups.Item(1).ChartData.SeriesList.AddNewSeries

                MySeriesX.X.CopyDataIn(YCumulativeValues)
                MySeriesX.Y.CopyDataIn(YPerentages)
                .ChartArea.AxisY2.Visible = False


                    ' This second setup of AxisY replaces the one above so the axis spans both the
                    ' row values and the running totals.
                    With .ChartArea.AxisY

                        .AnnoMethod = (AnnotationMethodEnum.Values)
                        .AnnoFormat = FormatEnum.NumericGeneral
                        .AutoOrigin = True
                        .AutoMajor = True
                        .AutoMinor = True
                        .AutoMin = True
                        .AutoMax = False
                        .Origin = 0
                        .Compass = CompassEnum.West
                        .OnTop = False
                        ' For values 3, -1, 4 the running totals are 3, 2, 6, so the minimum is
                        ' Min(-1, 2) = -1 and the origin is fixed.
                        If Math.Min(RangeMin, CumulativeMin) < 0 Then
                            .Min = Math.Min(RangeMin, CumulativeMin)
                            .AutoOrigin = False
                        Else
                            .Min = 0
                        End If
                        ' The larger of the value maximum and the running-total maximum wins; with
                        ' the same values it is 6 rather than 4.
                        If CumulativeMax > RangeMax Then
                            .Max = CumulativeMax
                        Else
                            .Max = RangeMax
                        End If
                        ' The label format is recomputed from the final axis bounds.
                        .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

                        .Thickness = 1
                        .TickMajor = TickMarksEnum.Outside
                        .TickMinor = TickMarksEnum.Outside

                    End With

            End With

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
End Namespace
