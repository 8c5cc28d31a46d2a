' Colours the ranges of a range measure from three colour pickers (low, reference, high),
' owner-draws proportional bars in the selected-range grid, and charts one range's rows as a line
' plus a running-total area. PrepareColors gives up to three ranges a picker colour directly; with
' more it builds two gradients through CreateGradientColors and stores them in
' RangeMeasure.RangeColors. Each picker's change handler calls InitialiseRangeAnalysis(False)
' unless mvarFirstPass is set or the measure already holds that colour. PrepareAxisXGraph reads
' each row's value for RangeMeasure.UniqueName, and both of its series share one Y axis whose
' bounds cover single values and running totals alike. PrepareColors and PrepareAxisXGraph catch
' and drop every exception, so a failure can leave the colours or the chart only partly set.
Imports GarroTix.Strings
Imports GarroTix.Common.Tooltips
Imports C1.Win.C1Chart
Imports GarroTix.Utility

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Graph Section "

    ''' <summary>
    ''' Does nothing when RangeMeasure is missing or has no ranges. With one to three ranges each
    ''' range's Style.BackColor is set from a picker; with more than three only RangeColors is
    ''' filled, and the ranges' own styles are not touched here. Any exception is swallowed.
    ''' </summary>
    Private Sub PrepareColors()

        Try

            If Not Me.RangeMeasure Is Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then

                ' Ranges run from low to high: the first range always takes the low colour, the
                ' last of two or three takes the high colour, and the reference colour appears
                ' only as the middle of three.
                Select Case Me.RangeMeasure.Ranges.Count
                    Case 1
                        Me.RangeMeasure.Ranges.Item(0).Style.BackColor = RCPLAColor.Color
                    Case 2
                        Me.RangeMeasure.Ranges.Item(0).Style.BackColor = RCPLAColor.Color
                        Me.RangeMeasure.Ranges.Item(1).Style.BackColor = RCPHAColor.Color
                    Case 3
                        Me.RangeMeasure.Ranges.Item(0).Style.BackColor = RCPLAColor.Color
                        Me.RangeMeasure.Ranges.Item(1).Style.BackColor = RCPReferenceColor.Color
                        Me.RangeMeasure.Ranges.Item(2).Style.BackColor = RCPHAColor.Color
                    Case Is > 3

                        Dim MyColors11() As Color
                        Dim MyColors22() As Color
                        Dim Cnt1 As Integer = 0
                        Dim Cnt2 As Integer = 0

                        ' Splits the ranges into two halves. For 5 ranges Cnt1 = 2 and Cnt2 = 2;
                        ' the sum 4 is less than 5, so Cnt2 becomes 3, and an odd count gives the
                        ' extra colour to the reference-to-high half. With more than three ranges
                        ' Cnt1 is at least 2, so neither array is empty.
                        Cnt1 = Me.RangeMeasure.Ranges.Count \ 2
                        Cnt2 = Me.RangeMeasure.Ranges.Count \ 2

                        If ((Cnt1 + Cnt2) < Me.RangeMeasure.Ranges.Count) Then
                            Cnt2 += (Me.RangeMeasure.Ranges.Count - (Cnt1 + Cnt2))
                        End If


                        ReDim MyColors11(Cnt1 - 1)
                        ReDim MyColors22(Cnt2 - 1)

                        ' The two gradients meet at the reference colour: the first ends on it and
                        ' the second starts one step past it, so it is not repeated. Because
                        ' CreateGradientColors skips its start colour, the low colour itself is
                        ' not in the result either.
                        CreateGradientColors(MyColors11, RCPLAColor.Color, RCPReferenceColor.Color)
                        CreateGradientColors(MyColors22, RCPReferenceColor.Color, RCPHAColor.Color)

                        If Not MyColors11 Is Nothing AndAlso Not MyColors22 Is Nothing Then

                            ' Copies the first half, then grows the array by one slot per
                            ' second-half colour with ReDim Preserve; the final length is Cnt1 +
                            ' Cnt2, which equals the range count.
                            Dim TotalArray() As Color = New Color(MyColors11.Length - 1) {}

                            For inI As Integer = MyColors11.GetLowerBound(0) To MyColors11.GetUpperBound(0)
                                TotalArray(inI) = MyColors11(inI)
                            Next
                            For inJ As Integer = MyColors22.GetLowerBound(0) To MyColors22.GetUpperBound(0)
                                ReDim Preserve TotalArray(TotalArray.GetUpperBound(0) + 1)
                                TotalArray(TotalArray.GetUpperBound(0)) = MyColors22(inJ)
                            Next
                            Me.RangeMeasure.RangeColors = TotalArray
                        End If

                End Select
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fills the caller's array in place, so it must already be sized; its length is the number of
    ''' steps. Each channel step is (end − start) / length, rounded to a whole number when stored in
    ''' an Integer, and element i becomes start + (i + 1) × step. The start colour is therefore
    ''' skipped and the last element lands on or near the end colour. For example, red from 0 to 100
    ''' over 4 slots gives a step of 25 and values 25, 50, 75, 100. The three-argument FromArgb
    ''' makes every colour opaque.
    ''' </summary>
    Private Sub CreateGradientColors(ByRef MyColors() As Color, ByVal MyStartColor As Color, ByVal MyEndColor As Color)

        Dim R1 As Integer
        Dim R2 As Integer
        Dim B1 As Integer
        Dim B2 As Integer
        Dim G1 As Integer
        Dim G2 As Integer

        Dim DiffR As Integer
        Dim DiffG As Integer
        Dim DiffB As Integer
        Dim Cnt As Integer

        R1 = MyStartColor.R
        G1 = MyStartColor.G
        B1 = MyStartColor.B

        R2 = MyEndColor.R
        G2 = MyEndColor.G
        B2 = MyEndColor.B

        ' Rounding can overshoot: red from 0 to 255 over 2 slots gives 127.5, which rounds to 128,
        ' so the values are 128 and then 256, and the clamp below cuts the second to 255.
        DiffR = (R2 - R1) / MyColors.Length
        DiffG = (G2 - G1) / MyColors.Length
        DiffB = (B2 - B1) / MyColors.Length

        For Cnt = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)
            R1 += DiffR : G1 += DiffG : B1 += DiffB

            If R1 > 255 Then R1 = 255
            If G1 > 255 Then G1 = 255
            If B1 > 255 Then B1 = 255
            If R1 < 0 Then R1 = 0
            If G1 < 0 Then G1 = 0
            If B1 < 0 Then B1 = 0

            MyColors(Cnt) = Color.FromArgb(R1, G1, B1)

        Next

    End Sub

    ''' <summary>
    ''' Ignored while mvarFirstPass is True. When a measure exists, the rebuild runs only if the
    ''' picked colour differs from its LowColor, so picking the colour already in use does nothing;
    ''' with no measure, every change rebuilds.
    ''' </summary>
    Private Sub RCPLAColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RCPLAColor.SelectedColorChanged
        If Me.mvarFirstPass = True Then Exit Sub

        If Not Me.RangeMeasure Is Nothing Then
            If Not Me.RangeMeasure.LowColor.Equals(Me.RCPLAColor.Color) Then InitialiseRangeAnalysis(False)
        Else
            InitialiseRangeAnalysis(False)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same rule as the low-colour handler, compared against HighColor.
    ''' </summary>
    Private Sub RCPHAColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RCPHAColor.SelectedColorChanged
        If Me.mvarFirstPass = True Then Exit Sub

        If Not Me.RangeMeasure Is Nothing Then
            If Not Me.RangeMeasure.HighColor.Equals(Me.RCPHAColor.Color) Then InitialiseRangeAnalysis(False)
        Else
            InitialiseRangeAnalysis(False)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same rule as the low-colour handler, compared against ReferenceColor.
    ''' </summary>
    Private Sub RCPReferenceColor_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RCPReferenceColor.SelectedColorChanged
        If Me.mvarFirstPass = True Then Exit Sub

        If Not Me.RangeMeasure Is Nothing Then
            If Not Me.RangeMeasure.ReferenceColor.Equals(Me.RCPReferenceColor.Color) Then InitialiseRangeAnalysis(False)
        Else
            InitialiseRangeAnalysis(False)
        End If

    End Sub

    ''' <summary>
    ''' In columns 2, 3 and 4 of GridRangeSelected, draws a horizontal bar whose width is the cell's
    ''' user data as a share of the column's UserData total, scaled to the column's displayed width.
    ''' Only non-fixed rows of columns that hold a total are painted here; all other cells keep the
    ''' grid's own drawing. The order is background and border, then two nested fills each inset by
    ''' one more pixel, then the cell content, so the text stays on top of the bar.
    ''' </summary>
    Private Sub OnGridRangeSelectedOwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridRangeSelected.OwnerDrawCell

        Dim tr As Rectangle

        Select Case e.Col
            Case 2
                If Me.GridRangeSelected.Cols(e.Col).UserData IsNot Nothing AndAlso e.Row >= Me.GridRangeSelected.Rows.Fixed Then
                    tr = e.Bounds
                    Dim tcInitialValue As Double = Me.GridRangeSelected.GetUserData(e.Row, e.Col)
                    Dim tcTotal As Double = Me.GridRangeSelected.Cols(e.Col).UserData

                    ' Math.Floor keeps the bar within its share: a width of 100 with value 1 of
                    ' total 3 gives 33.
                    tr.Width = Math.Floor((Me.GridRangeSelected.Cols(e.Col).WidthDisplay * tcInitialValue) / tcTotal)


                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Background Or C1.Win.C1FlexGrid.DrawCellFlags.Border)

                    tr.Inflate(-1, -1)
                    ' The column 2 bar is a light-blue outline with a paler blue inside.
                    Using tBrush As New SolidBrush(Color.FromArgb(193, 229, 255))
                        e.Graphics.FillRectangle(tBrush, tr)
                    End Using
                    tr.Inflate(-1, -1)
                    Using tBrush As New SolidBrush(Color.FromArgb(227, 239, 255))
                        e.Graphics.FillRectangle(tBrush, tr)
                    End Using

                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Content)


                End If

            Case 3
                If Me.GridRangeSelected.Cols(e.Col).UserData IsNot Nothing AndAlso e.Row >= Me.GridRangeSelected.Rows.Fixed Then
                    tr = e.Bounds
                    Dim tcInitialValue As Double = Me.GridRangeSelected.GetUserData(e.Row, e.Col)
                    Dim tcTotal As Double = Me.GridRangeSelected.Cols(e.Col).UserData
                    Dim tcColWidth As Integer = Me.GridRangeSelected.Cols(e.Col).WidthDisplay
                    tr.Width = Math.Floor((tcColWidth * tcInitialValue) / tcTotal)

                    ' Adds 2 pixels when at least 2 remain. A width of 100 with value 25 of total
                    ' 100 gives 25, then 27; after the two one-pixel insets the inner fill is 23
                    ' pixels wide.
                    If ((tr.Width < tcColWidth) AndAlso ((tcColWidth - tr.Width) >= 2)) Then
                        tr.Width = (tr.Width + 2)
                    End If

                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Background Or C1.Win.C1FlexGrid.DrawCellFlags.Border)

                    tr.Inflate(-1, -1)
                    ' The column 3 bar is a light-blue outline around a LightGoldenrodYellow fill.
                    Using tBrush As New SolidBrush(Color.FromArgb(193, 229, 255))
                        e.Graphics.FillRectangle(tBrush, tr)
                    End Using
                    tr.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, tr)

                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Content)

                End If
            Case 4
                If Me.GridRangeSelected.Cols(e.Col).UserData IsNot Nothing AndAlso e.Row >= Me.GridRangeSelected.Rows.Fixed Then
                    tr = e.Bounds
                    Dim tcInitialValue As Double = Me.GridRangeSelected.GetUserData(e.Row, e.Col)
                    Dim tcTotal As Double = Me.GridRangeSelected.Cols(e.Col).UserData
                    Dim tcColWidth As Integer = Me.GridRangeSelected.Cols(e.Col).WidthDisplay


                    ' Unlike columns 2 and 3, no Math.Floor is applied: the quotient is rounded
                    ' when stored in the Integer width, so 100 × 2 / 3 = 66.67 becomes 67.
                    tr.Width = (tcColWidth * tcInitialValue) / tcTotal

                    If ((tr.Width < tcColWidth) AndAlso ((tcColWidth - tr.Width) >= 2)) Then
                        tr.Width = (tr.Width + 2)
                    End If

                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Background Or C1.Win.C1FlexGrid.DrawCellFlags.Border)

                    tr.Inflate(-1, -1)
                    ' The column 4 bar is a red outline around a LightGoldenrodYellow fill.
                    e.Graphics.FillRectangle(Brushes.Red, tr)
                    tr.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, tr)

                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Content)

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Plots one range. Each row's value of RangeMeasure becomes a point of a red line series added
    ''' to chart group 0, and the cumulative sum becomes an area series added to group 1. X
    ''' positions are the row indexes 0 to n−1, labelled with the row captions. The Y axis starts at
    ''' 0 unless some value or total is negative. Series are added with AddNewSeries and the lists
    ''' are not cleared here. Errors are swallowed, which can leave the chart half configured.
    ''' </summary>
    Private Sub PrepareAxisXGraph(ByRef MyRange As Range, ByVal MyHeader As String)

        Dim MyCaptions As StringCollection
        Dim GraphX As Integer
        Dim GraphCnt As Integer
        Dim GraphSeries As C1.Win.C1Chart.ChartDataSeries
        Dim GraphMax As Double
        Dim GraphMin As Double
        Dim GraphIsStacked As Boolean = False

        Dim GraphRunningTotal As Double = 0

        Dim TempGraphX As Double() '... Array that contains the x Axis count
        Dim TempGraphY As Double() '... Array that contains the y Axis count
        Dim TempTotalGraphX As Double() '... Array that contains the x Axis count
        Dim TempTotalGraphY As Double() '... Array that contains the y Axis count

        Dim GraphP As RangeRow
        Dim GraphLabel As C1.Win.C1Chart.ValueLabel

        Dim GraphSeriesTotal As C1.Win.C1Chart.ChartDataSeries

        Try

            MyCaptions = New StringCollection
            GraphIsStacked = False
            GraphX = 0
            GraphCnt = 0

            GraphX = 1
            GraphCnt = MyRange.RangeRows.Count

            GraphSeries = Me.Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList.AddNewSeries
            ReDim TempGraphX(GraphCnt - 1)
            ReDim TempGraphY(GraphCnt - 1)
            ReDim TempTotalGraphX(GraphCnt - 1)
            ReDim TempTotalGraphY(GraphCnt - 1)

            GraphMin = Double.MaxValue
            GraphMax = Double.MinValue
            GraphRunningTotal = 0

            For Cnt3 As Integer = 0 To GraphCnt - 1
                TempGraphX(Cnt3) = Cnt3
            Next

            For Cnt3 As Integer = 0 To GraphCnt - 1
                TempGraphY(Cnt3) = 0
            Next

            For Cnt3 As Integer = 0 To GraphCnt - 1
                TempTotalGraphX(Cnt3) = Cnt3
            Next

            For Cnt3 As Integer = 0 To GraphCnt - 1
                TempTotalGraphY(Cnt3) = 0
            Next

            ' GraphCnt is reset and counted again in the loop; afterwards it equals the row count
            ' once more and drives the label loop below.
            GraphCnt = 0
            For Each GraphP In MyRange.RangeRows
                ' Min and max follow both the single value and the running total: for 5, −8, 2 the
                ' totals are 5, −3, −1, so GraphMin = −8 and GraphMax = 5.
                TempGraphY(GraphCnt) = GraphP.RangeRowMeasures(Me.RangeMeasure.UniqueName).Value
                GraphMin = Math.Min(GraphMin, TempGraphY(GraphCnt))
                GraphMax = Math.Max(GraphMax, TempGraphY(GraphCnt))
                GraphRunningTotal += TempGraphY(GraphCnt)
                TempTotalGraphY(GraphCnt) = GraphRunningTotal
                GraphMin = Math.Min(GraphMin, GraphRunningTotal)
                GraphMax = Math.Max(GraphMax, GraphRunningTotal)
                GraphCnt += 1
                MyCaptions.Add(GraphP.Caption)
            Next

            GraphSeries.X.CopyDataIn(TempGraphX)
            GraphSeries.Y.CopyDataIn(TempGraphY)

            If Me.Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
                For Each GraphSeries In Me.Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList
                    GraphSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                    GraphSeries.LineStyle.Thickness = 2
                    GraphSeries.LineStyle.Color = Color.Red
                    GraphSeries.SymbolStyle.Color = Color.Blue
                    GraphSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

                    GraphSeries.FillStyle.Color1 = MyRange.Style.BackColor
                Next
            End If

            With Me.Graph2DSeriesX.Header
                .Text = MyHeader
                .Visible = True
            End With
            GraphIsStacked = Me.Graph2DSeriesX.ChartGroups.Group0.Stacked

            With Me.Graph2DSeriesX.ChartArea.AxisX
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
                .ValueLabels.Clear()

                ' Adds one value label per row at that row's index, and turns the caption text 90
                ' degrees.
                If Not MyCaptions Is Nothing AndAlso MyCaptions.Count > 0 Then
                    For GraphX = 0 To GraphCnt - 1
                        If GraphX < MyCaptions.Count Then
                            GraphLabel = .ValueLabels.AddNewLabel
                            GraphLabel.NumericValue = GraphX
                            GraphLabel.Text = MyCaptions(GraphX)
                        End If
                    Next
                    .AnnotationRotation = 90
                End If
            End With

            With Me.Graph2DSeriesX.ChartArea.AxisY
                .AnnoMethod = AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.General
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = CompassEnum.Near
                .OnTop = False

                ' A negative minimum becomes the axis minimum and AutoOrigin is switched off,
                ' leaving the Origin of 0 set above; otherwise the axis starts at 0.
                If GraphMin < 0 Then
                    .Min = GraphMin
                    .AutoOrigin = False
                Else
                    .Min = 0
                End If
                .Max = GraphMax
                ' ReturnFormatStringOptimised builds the label format from the Max and Min just
                ' set.
                .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside
                .GridMajor.Visible = True
                .GridMinor.Visible = False
            End With

            '...Total Series
            With Me.Graph2DSeriesX
                ' Group 1 becomes a visible area chart; its one new series holds the running
                ' totals at the same X indexes as group 0.
                .ChartGroups(1).ChartType = Chart2DTypeEnum.Area
                .ChartGroups(1).Visible = True
                GraphSeriesTotal = .ChartGroups(1).ChartData.SeriesList.AddNewSeries
                GraphSeriesTotal.X.CopyDataIn(TempTotalGraphX)
                GraphSeriesTotal.Y.CopyDataIn(TempTotalGraphY)

                .ChartArea.AxisY2.Visible = False

                ' Sets up the same AxisY as above once more, so this block's Min, Max and format
                ' are the ones kept, while the grid settings from the first block stay because
                ' they are not touched here.
                With .ChartArea.AxisY
                    .AnnoMethod = AnnotationMethodEnum.Values
                    .AnnoFormat = FormatEnum.General
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = False
                    .Origin = 0
                    .Compass = CompassEnum.Near
                    .OnTop = False

                    If GraphMin < 0 Then
                        .Min = GraphMin
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If
                    ' Max is the larger of the highest running total and the largest single value:
                    ' for 3, -1, 4 it is 6, with Min -1.
                    If GraphRunningTotal > GraphMax Then
                        .Max = GraphRunningTotal
                    Else
                        .Max = GraphMax
                    End If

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
