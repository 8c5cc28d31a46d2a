' Builds the segment colour grid of the ABC analysis form, lets the user edit the font and colours
' of one segment, and draws the 2D value chart. The parameterless PrepareSegmentGrid creates six
' named styles per measure and lays out a 7-by-3 grid, with rows 1 to 6 for segments A to F. The
' overload later re-points the colour cells to another measure's styles, so it needs that layout
' to exist already. The selected GridRange row drives the rest: CheckValues enables the settings
' panel, InitialiseSelectedItem loads that row's style into three text boxes, and the apply button
' writes the values back. PrepareAxisXGraph plots per-cell values and running totals, with
' ReturnFormatStringOptimised choosing the axis number format.
Imports Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Strings

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class StaticFormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Private Sub PrepareSegmentGrid()

        Try

            ' Both the grid contents and its custom styles are cleared first, because the code
            ' below adds the named styles again on every call.
            QueryContext.GridHelperClass.ClearGrid(Me.GridRange)
            QueryContext.GridHelperClass.ClearGridStyles(Me.GridRange)

            Me.GridRange.Styles.Highlight.Clear(StyleElementFlags.All)
            ' The empty-area colour fills the grid space beyond the three columns.
            Me.GridRange.Styles.EmptyArea.BackColor = Color.LightSteelBlue

            With GridRange
                Dim MyStyle As CellStyle
                Dim MyFixedRowStyle As CellStyle
                Dim MyColFixedStyle As CellStyle
                Dim MyXAxisColStyle As CellStyle
                Dim MyColumn2Style As CellStyle
                Dim MyColumn3Style As CellStyle
                Dim MyColumn4Style As CellStyle
                Dim MyColumn5Style As CellStyle
                Dim MyColumn6Style As CellStyle
                Dim MyColumn7Style As CellStyle
                Dim MyColumn8Style As CellStyle

                ' FixedRow styles the header row, and FixedRow0 has the same look but is applied
                ' only to the corner cell 0,0 further down.
                MyFixedRowStyle = .Styles.Add("FixedRow")

                MyFixedRowStyle.Font = New Font(.Font, FontStyle.Regular)
                MyFixedRowStyle.BackColor = Color.DarkBlue
                MyFixedRowStyle.ForeColor = Color.White
                MyFixedRowStyle.TextAlign = TextAlignEnum.CenterCenter

                MyStyle = .Styles.Add("FixedRow0")

                MyStyle.Font = New Font(.Font, FontStyle.Regular)
                MyStyle.BackColor = Color.DarkBlue
                MyStyle.ForeColor = Color.White
                MyStyle.TextAlign = TextAlignEnum.CenterCenter

                MyColFixedStyle = .Styles.Add("FixedCol")

                MyColFixedStyle.Font = New Font(.Font, FontStyle.Regular)
                MyColFixedStyle.BackColor = Color.DarkBlue
                MyColFixedStyle.ForeColor = Color.White
                MyColFixedStyle.TextAlign = TextAlignEnum.LeftCenter

                MyXAxisColStyle = .Styles.Add("XAxisCol")

                MyXAxisColStyle.Font = New Font(.Font, FontStyle.Regular)
                MyXAxisColStyle.BackColor = Color.White
                MyXAxisColStyle.ForeColor = SystemColors.ControlText
                MyXAxisColStyle.TextAlign = TextAlignEnum.LeftCenter

                MyColumn2Style = Me.GridRange.Styles.Add("ColorCol")

                MyColumn2Style.Font = New Font(Me.GridRange.Font, FontStyle.Regular)

                MyColumn2Style.BackColor = Color.White
                MyColumn2Style.ForeColor = SystemColors.ControlText
                MyColumn2Style.TextAlign = TextAlignEnum.CenterCenter
                MyColumn2Style.ImageAlign = ImageAlignEnum.CenterCenter

                ' Each measure gets its own six segment styles, named from its Caption plus a
                ' letter, so a caption "Sales" yields "SalesAStyle" to "SalesFStyle". Because they
                ' are stored on the measure as StyleA to StyleF, the overload can switch the
                ' colour column to that measure's set.
                For Each MyABCAnalysisMeasure As StaticABCAnalysisMeasure In Me.StaticABCAnalysisMeasures

                    MyColumn3Style = .Styles.Add(MyABCAnalysisMeasure.Caption & "AStyle")
                    MyColumn3Style.Font = New Font(.Font, FontStyle.Regular)
                    MyColumn3Style.BackColor = Color.LightPink
                    MyColumn3Style.ForeColor = SystemColors.ControlText
                    MyColumn3Style.Border.Color = SystemColors.ControlDark
                    MyColumn3Style.TextAlign = TextAlignEnum.RightCenter
                    MyABCAnalysisMeasure.StyleA = MyColumn3Style

                    MyColumn4Style = .Styles.Add(MyABCAnalysisMeasure.Caption & "BStyle")
                    MyColumn4Style.Font = New Font(.Font, FontStyle.Regular)
                    MyColumn4Style.BackColor = Color.LightBlue
                    MyColumn4Style.ForeColor = SystemColors.ControlText
                    MyColumn4Style.Border.Color = SystemColors.ControlDark
                    MyColumn4Style.TextAlign = TextAlignEnum.RightCenter
                    MyABCAnalysisMeasure.StyleB = MyColumn4Style

                    MyColumn5Style = .Styles.Add(MyABCAnalysisMeasure.Caption & "CStyle")
                    MyColumn5Style.Font = New Font(.Font, FontStyle.Regular)
                    MyColumn5Style.BackColor = Color.Moccasin
                    MyColumn5Style.ForeColor = SystemColors.ControlText
                    MyColumn5Style.Border.Color = SystemColors.ControlDark
                    MyColumn5Style.TextAlign = TextAlignEnum.RightCenter
                    MyABCAnalysisMeasure.StyleC = MyColumn5Style

                    MyColumn6Style = .Styles.Add(MyABCAnalysisMeasure.Caption & "DStyle")
                    MyColumn6Style.Font = New Font(.Font, FontStyle.Regular)
                    MyColumn6Style.BackColor = Color.LightSteelBlue
                    MyColumn6Style.ForeColor = SystemColors.ControlText
                    MyColumn6Style.Border.Color = SystemColors.ControlDark
                    MyColumn6Style.TextAlign = TextAlignEnum.RightCenter
                    MyABCAnalysisMeasure.StyleD = MyColumn6Style

                    MyColumn7Style = .Styles.Add(MyABCAnalysisMeasure.Caption & "EStyle")
                    MyColumn7Style.Font = New Font(.Font, FontStyle.Regular)
                    MyColumn7Style.BackColor = Color.LightYellow
                    MyColumn7Style.ForeColor = SystemColors.ControlText
                    MyColumn7Style.Border.Color = SystemColors.ControlDark
                    MyColumn7Style.TextAlign = TextAlignEnum.RightCenter
                    MyABCAnalysisMeasure.StyleE = MyColumn7Style

                    MyColumn8Style = .Styles.Add(MyABCAnalysisMeasure.Caption & "FStyle")
                    MyColumn8Style.Font = New Font(.Font, FontStyle.Regular)
                    MyColumn8Style.BackColor = Color.LightGray
                    MyColumn8Style.ForeColor = SystemColors.ControlText
                    MyColumn8Style.Border.Color = SystemColors.ControlDark
                    MyColumn8Style.TextAlign = TextAlignEnum.RightCenter
                    MyABCAnalysisMeasure.StyleF = MyColumn8Style
                Next

                ' Redraw is off while the grid is reshaped. Setting the counts to zero first drops
                ' the old rows, columns and fixed settings, and the grid is then rebuilt as a
                ' header row plus six segment rows, with a fixed number column and two data
                ' columns.
                .Redraw = False
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0
                .Rows.Count = 7
                .Cols.Count = 3
                .Rows.Fixed = 1
                .Cols.Fixed = 1

                ' These widths are only a starting point, because AutoSizeCol in the loop below
                ' resizes every column afterwards.
                .Cols(0).Width = 30
                .Cols(1).Width = 130
                .Cols(2).Width = 130

                .Rows(0).Style = MyFixedRowStyle
                .Cols(0).Style = MyColFixedStyle
                .Cols(1).Style = MyXAxisColStyle
                .Cols(2).Style = MyColumn2Style

                .Item(0, 0) = "No"
                .Item(0, 1) = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
                .Item(0, 2) = "Colors"

                .Item(1, 0) = 1
                .Item(1, 1) = "A Segment"
                .Item(1, 2) = ""
                ' The colour cells hold empty text, so the segment colour shows only through the
                ' cell style. These styles come from the StaticABCAnalysisMeasure member, not from
                ' the measures in the loop.
                .SetCellStyle(1, 2, Me.StaticABCAnalysisMeasure.StyleA)

                .Item(2, 0) = 2
                .Item(2, 1) = "B Segment"
                .Item(2, 2) = ""
                .SetCellStyle(2, 2, Me.StaticABCAnalysisMeasure.StyleB)

                .Item(3, 0) = 3
                .Item(3, 1) = "C Segment"
                .Item(3, 2) = ""
                .SetCellStyle(3, 2, Me.StaticABCAnalysisMeasure.StyleC)

                .Item(4, 0) = 4
                .Item(4, 1) = "D Segment"
                .Item(4, 2) = ""
                .SetCellStyle(4, 2, Me.StaticABCAnalysisMeasure.StyleD)

                .Item(5, 0) = 5
                .Item(5, 1) = "E Segment"
                .Item(5, 2) = ""
                .SetCellStyle(5, 2, Me.StaticABCAnalysisMeasure.StyleE)

                .Item(6, 0) = 6
                .Item(6, 1) = "F Segment"
                .Item(6, 2) = ""
                .SetCellStyle(6, 2, Me.StaticABCAnalysisMeasure.StyleF)

                ' Selecting row 1 makes CheckValues at the end find a segment row, so the settings
                ' panel opens on segment A.
                .Row = 1
                .SetCellStyle(0, 0, MyStyle)

                'autosize each column
                Dim X As Integer
                For X = 0 To .Cols.Count - 1
                    .AutoSizeCol(X)
                Next X

                .Redraw = True
            End With

        Catch ex As Exception
            ' Redraw is restored here so that an error in the middle of the build does not leave
            ' the grid frozen. The message box uses the form title as its caption.
            Me.GridRange.Redraw = True
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' This runs whether or not the build succeeded, which keeps the panel in step with the row
        ' that is now selected.
        Me.CheckValues()

    End Sub

    ''' <summary>
    ''' Only the six colour cells in column 2 are re-pointed to the given measure's styles; texts,
    ''' widths and fixed rows are left alone. Rows 1 to 6 must already exist from the parameterless
    ''' version, and the measure's styles must already be assigned.
    ''' </summary>
    Private Sub PrepareSegmentGrid(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)

        Try

            With Me.GridRange

                .Redraw = False

                .SetCellStyle(1, 2, MyABCAnalysisMeasure.StyleA)
                .SetCellStyle(2, 2, MyABCAnalysisMeasure.StyleB)
                .SetCellStyle(3, 2, MyABCAnalysisMeasure.StyleC)
                .SetCellStyle(4, 2, MyABCAnalysisMeasure.StyleD)
                .SetCellStyle(5, 2, MyABCAnalysisMeasure.StyleE)
                .SetCellStyle(6, 2, MyABCAnalysisMeasure.StyleF)

                ' Row 1 is reselected so the panel shows segment A of the newly applied measure.
                .Row = 1

                .Redraw = True

            End With

        Catch ex As Exception
            Me.GridRange.Redraw = True
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Me.CheckValues()

    End Sub

    Private Sub OnGridRangeMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridRange.MouseUp
        ' A click can change the selected row, so the panel is re-enabled or refreshed after each
        ' mouse release.
        Me.CheckValues()
    End Sub

    Private Sub InitialiseSelectedItem()

        Dim MyCellStyle As CellStyle

        Try
            With Me.GridRange
                ' Only rows 1 to 6 are segment rows, so the header row and any other row are
                ' ignored.
                If (.Row > 0) AndAlso (.Row <= 6) Then

                    MyCellStyle = .GetCellStyle(.Row, 2)

                    ' The fore colour is shown as the back colour of its text box, which acts as a
                    ' colour swatch. The apply button reads it back from BackColor for the same
                    ' reason.
                    Me.TextBoxMinimumFontHeader.Font = MyCellStyle.Font
                    Me.TextBoxMinimumBackColorHeader.BackColor = MyCellStyle.BackColor
                    Me.TextBoxMinimumForeColorHeader.BackColor = MyCellStyle.ForeColor

                End If
            End With
        Catch ex As Exception
        End Try

    End Sub

#Region " Check values changed "

    Private Sub CheckValues()

        Try

            ' Row 0 is the header, so any row number not above 0 disables the settings panel
            ' instead of loading a style.
            If Me.GridRange.Row > 0 Then
                Me.PanelRangeSettings.Enabled = True
                Me.InitialiseSelectedItem()
            Else
                Me.PanelRangeSettings.Enabled = False
            End If

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Button range modification"

    Private Sub OnButtonApplyRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonApplyRange.Click

        Dim MyCellStyle As CellStyle

        Try
            With Me.GridRange
                If (.Row > 0) AndAlso (.Row <= 6) Then

                    .Redraw = False

                    ' The three values are written into the style returned for the selected row's
                    ' colour cell. No SetCellStyle call follows, so the change takes effect
                    ' through that returned style object.
                    MyCellStyle = .GetCellStyle(.Row, 2)

                    MyCellStyle.Font = Me.TextBoxMinimumFontHeader.Font
                    MyCellStyle.BackColor = Me.TextBoxMinimumBackColorHeader.BackColor
                    MyCellStyle.ForeColor = Me.TextBoxMinimumForeColorHeader.BackColor

                    ' After the style edit, PrepareDistibutionGrid runs, and then OnRBRun is
                    ' invoked directly with Nothing and an empty EventArgs, as a handler call with
                    ' no real sender.
                    Me.PrepareDistibutionGrid()
                    Me.OnRBRun(Nothing, EventArgs.Empty)

                    .Redraw = True
                End If
            End With
        Catch ex As Exception
            Me.GridRange.Redraw = True
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region "Button font header"

    Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectFont.Click

        DialogSelectFont.Font = TextBoxMinimumFontHeader.Font
        ' Any dialog result other than Cancel is accepted. The text box shows only the family name
        ' as text, but it carries the whole font, including size and style, which the apply button
        ' copies.
        If Not (DialogSelectFont.ShowDialog = DialogResult.Cancel) Then
            TextBoxMinimumFontHeader.Text = DialogSelectFont.Font.FontFamily.Name
            TextBoxMinimumFontHeader.Font = DialogSelectFont.Font
        End If

    End Sub

#End Region

#Region "Button background color header"

    Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click

        ' The same DialogSelectColor instance serves both the back colour and fore colour buttons.
        ' It is preloaded with the current swatch, so the dialog opens on the existing colour, and
        ' it shows its help button.
        DialogSelectColor.ShowHelp = True
        DialogSelectColor.Color = TextBoxMinimumBackColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then
            TextBoxMinimumBackColorHeader.BackColor = DialogSelectColor.Color
        End If

    End Sub

#End Region

#Region "Button ForeColor Header"

    Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click

        DialogSelectColor.ShowHelp = True
        ' The fore colour is read from and stored in the swatch's BackColor, matching
        ' InitialiseSelectedItem and the apply button.
        DialogSelectColor.Color = TextBoxMinimumForeColorHeader.BackColor
        If DialogSelectColor.ShowDialog() = DialogResult.OK Then
            TextBoxMinimumForeColorHeader.BackColor = DialogSelectColor.Color
        End If

    End Sub

#End Region

#Region "Prepare ABCAGraph 2D "

    ''' <summary>
    ''' Adds two series to Graph2DSeriesX: the value of each cell in chart group 0, and the running
    ''' total as bars in group 1. Both series use AxisY, and points follow the order of the
    ''' collection.
    ''' </summary>
    Private Sub PrepareAxisXGraph(ByRef MyABCAnalysisCells As StaticABCAnalysisCells, ByVal MyHeader As String)

        Try

            Dim MyStringCollection As New StringCollection

            Dim FoundMax As Boolean = False
            Dim Num_Values As Integer = 0
            Dim Num_Points As Integer = 0

            Num_Points = 1
            Num_Values = MyABCAnalysisCells.Count

            ' Despite its name, Min_Pos ends as the smallest value and Min_Neg ends as the
            ' largest, starting from Double.MaxValue and Double.MinValue (the most negative
            ' double). With an empty collection they keep these start values.
            Dim Min_Pos As Double = Double.MaxValue
            Dim Min_Neg As Double = Double.MinValue

            ' The constant is used only as the index of chart group 0, which holds the per-cell
            ' series.
            Const STACKED_CHART_TYPE As Integer = 0

            Dim MySeries1 As C1.Win.C1Chart.ChartDataSeries = _
                Me.Graph2DSeriesX.ChartGroups(STACKED_CHART_TYPE).ChartData.SeriesList.AddNewSeries()
            ' The arrays have upper bound Num_Values - 1, so an empty collection gives zero-length
            ' arrays rather than an error.
            Dim x_data(Num_Values - 1) As Double
            Dim y_data(Num_Values - 1) As Double

            Dim j As Integer

            Dim MyMeasureRange As Double = 0.0#

            ' X positions are the 0-based point indices, which match the NumericValue given to
            ' each axis label below.
            For j = 0 To Num_Values - 1
                x_data(j) = j
            Next j
            For j = 0 To Num_Values - 1
                y_data(j) = 0.0#
            Next j

            Dim MyMovingX(Num_Values - 1) As Double
            Dim MyMovingY(Num_Values - 1) As Double

            For j = 0 To Num_Values - 1
                MyMovingX(j) = j
            Next j
            For j = 0 To Num_Values - 1
                MyMovingY(j) = 0.0#
            Next j

            Dim c As Integer = 0
            ' For example, values 50, 30 and 20 give y_data of 50, 30, 20 and running totals of
            ' 50, 80, 100, with Min_Pos at 20, Min_Neg at 50 and MyMeasureRange at 100. Captions
            ' are collected in the same order, so label i names point i.
            For Each ABCAnalysisCell As StaticABCAnalysisCell In MyABCAnalysisCells
                With ABCAnalysisCell
                    y_data(c) = .Value
                    Min_Pos = Math.Min(Min_Pos, y_data(c))
                    Min_Neg = Math.Max(Min_Neg, y_data(c))
                    MyMeasureRange += y_data(c)
                    MyMovingY(c) = MyMeasureRange
                    c += 1
                    MyStringCollection.Add(.Caption)
                End With
            Next

            MySeries1.X.CopyDataIn(x_data)
            MySeries1.Y.CopyDataIn(y_data)

            With Me.Graph2DSeriesX.Header
                .Text = MyHeader
                .Visible = True
            End With

            FoundMax = Me.Graph2DSeriesX.ChartGroups.Group0.Stacked

            With Me.Graph2DSeriesX.ChartArea.AxisX
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True
                .Thickness = 1
                .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                .TickMinor = C1.Win.C1Chart.TickMarksEnum.None
                .OnTop = False

                Dim MyValueLabel As C1.Win.C1Chart.ValueLabel
                .ValueLabels.Clear()
                ' One value label is added per point at its index, using that point's caption, and
                ' the labels are rotated 90 degrees.
                If Not MyStringCollection Is Nothing AndAlso MyStringCollection.Count > 0 Then
                    For I As Integer = 0 To Num_Values - 1
                        If I < MyStringCollection.Count Then
                            MyValueLabel = .ValueLabels.AddNewLabel
                            MyValueLabel.NumericValue = I
                            MyValueLabel.Text = MyStringCollection(I)
                        End If
                    Next
                    .AnnotationRotation = 90
                End If

            End With

            With Me.Graph2DSeriesX.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = False
                .Origin = 0
                .Compass = C1.Win.C1Chart.CompassEnum.West
                .OnTop = False
                ' The axis minimum is 0 unless some value is negative, in which case it is the
                ' smallest value and AutoOrigin is turned off. The maximum is the largest single
                ' value, which is 50 in the example.
                If Min_Pos < 0 Then
                    .Min = Min_Pos
                    .AutoOrigin = False
                Else
                    .Min = 0
                End If
                .Max = Min_Neg
                .AnnoFormatString = Me.ReturnFormatStringOptimised(.Max, .Min)
                .Thickness = 1
                .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
                .GridMajor.Visible = True
                .GridMinor.Visible = False
            End With

            With Me.Graph2DSeriesX

                ' Group 1 draws the running totals as bars. With AxisY2 hidden, these bars share
                ' AxisY with the per-cell series.
                .ChartGroups(1).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
                .ChartGroups(1).Visible = True

                Dim MyMovingSeries As C1.Win.C1Chart.ChartDataSeries = _
                    .ChartGroups(1).ChartData.SeriesList.AddNewSeries()

                MyMovingSeries.X.CopyDataIn(MyMovingX)
                MyMovingSeries.Y.CopyDataIn(MyMovingY)

                .ChartArea.AxisY2.Visible = False
                ' AxisY is set up again here, replacing the settings made above. Max is now the
                ' larger of the total and the largest value, so in the example 100 beats 50, and
                ' ReturnFormatStringOptimised(100, 0) gives "#,#0.00". For an empty collection the
                ' total of 0 exceeds Double.MinValue, so Max becomes 0.
                With .ChartArea.AxisY
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                    .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = False
                    .Origin = 0
                    .Compass = C1.Win.C1Chart.CompassEnum.West
                    .OnTop = False
                    If Min_Pos < 0 Then
                        .Min = Min_Pos
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If
                    If MyMeasureRange > Min_Neg Then
                        .Max = MyMeasureRange
                    Else
                        .Max = Min_Neg
                    End If
                    .AnnoFormatString = Me.ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
                End With

            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns a .NET custom numeric format string scaled to the larger magnitude of the two
    ''' bounds, either as a plain value, in thousands with K, or in millions with M.
    ''' </summary>
    Public Function ReturnFormatStringOptimised(ByVal Max As Double, ByVal Min As Double) As String

        'this function takes as input a max and min,
        'selects either max or min (depending on positive or negative) and then assigns a string to 
        'this value
        'It is used when assigning the annoFormatString

        Dim MaxTemp As Double

        MaxTemp = Max

        ' MaxTemp becomes the larger absolute value of the two bounds. Max 250000 with Min -3000
        ' gives 250000, and Max -10 with Min -500 gives 500. When Max is below 0 but Min is not,
        ' no branch matches, MaxTemp keeps the negative Max, and the result is "n".
        If Max >= 0 AndAlso Min >= 0 Then
            MaxTemp = Max
        ElseIf Min < 0 AndAlso Max < 0 Then
            MaxTemp = Min * -1
        ElseIf Min < 0 AndAlso Max >= 0 Then
            If Min * -1 > Max Then
                MaxTemp = Min * -1
            End If
        End If

        Select Case True

            ' A comma just before the decimal point divides by 1000 in .NET custom formats. So
            ' 250000 with "#,#0,.00 K" prints as "250.00 K", and 2500000 with "#,#0,,.00 M" prints
            ' as "2.50 M".
            Case MaxTemp > 0 AndAlso MaxTemp < 1000
                Return "#,#0.00"

            Case MaxTemp >= 1000 AndAlso MaxTemp < 1000000
                Return "#,#0,.00 K"

            Case MaxTemp >= 1000000
                Return "#,#0,,.00 M"

            ' A MaxTemp of 0 or below, such as when both bounds are 0, gets the standard "n"
            ' format with group separators.
            Case Else
                Return "n"

        End Select

    End Function

#End Region

End Class
End Namespace
