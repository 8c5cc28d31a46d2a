' Builds the six-row segment grid for the ABC analysis form, lets the user restyle one segment's
' font and colours, and draws a per-item chart with a running total. PrepareSegmentGrid creates
' six styles per measure and shows one measure's set in the grid's colour column. The one-argument
' overload swaps in another measure's set. Selecting a row leads through CheckValues, which
' enables the settings panel and copies that row's style into three text boxes. The picker buttons
' edit those boxes, and the apply button writes them back into the style object before calling
' PrepareDistibutionGrid and OnRBRun. PrepareAxisXGraph fills the chart and uses
' ReturnFormatStringOptimised to scale its axis labels.
#Region "Using directives"
Imports System
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Chart
Imports GarroTix.Windows

Imports CubePlayer.Commands.Cube
Imports CubePlayer.Commands.DockingManager
Imports CubePlayer.BIAnalysis.Viewer.Query
Imports CubePlayer.BIAnalysis.Viewer.ABCAnalysis

Imports System.Drawing.Printing
Imports CubePlayer.DockingManager
Imports CubePlayer.Toolbox
Imports CubePlayer.Commands.Query
Imports CubePlayer.Interoperability
Imports CubePlayer.Interoperability.Query
Imports GarroTix.Strings
Imports CubePlayer.Commands.Report
Imports GarroTix.WinForms.Utilities
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Imports GarroTix.Reporting.CP3

Imports CubePlayer.BIAnalysis.Outlook.ReportingServices
Imports CubePlayer.BIAnalysis.Outlook.AdomdHelper
Imports CubePlayer.BIAnalysis.Outlook.ABCAnalysis
Imports GarroTix.Reporting.Core
Imports GarroTix.Reporting.CP3.Graphics
Imports GarroTix.WinForms.Actions
Imports C1.C1Excel
Imports GarroTix.WinForms.C1Export
Imports System.ServiceProcess

#End Region

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Partial Public Class FormABCAnalysisView
        Inherits C1RibbonForm

#Region "Private Class Members"

#Region "Colors & Font"
#End Region

#Region "Axis X Graph"
#End Region

#Region "Panel Segmentation and Range Settings"

        ''' <summary>
        ''' Declared WithEvents so the Handles clause below can hook its MouseUp. Row 0 is the
        ''' header and rows 1 to 6 are segments A to F. Column 2 of each segment row carries the
        ''' colour style that the settings panel reads and edits.
        ''' </summary>
        Protected Friend WithEvents GridRange As C1.Win.C1FlexGrid.C1FlexGrid
#End Region

#Region "Segmentation Grid"

        ''' <summary>
        ''' Rebuilds the grid from scratch: it clears content and styles, defines header and column
        ''' styles, creates the per-measure segment styles, then lays out 7 rows by 3 columns.
        ''' Errors are shown in a message box, and CheckValues runs afterwards in either case so the
        ''' panel matches whatever selection results.
        ''' </summary>
        Private Sub PrepareSegmentGrid()

            Try
                GridHelperClass.ClearGrid(GridRange)
                GridHelperClass.ClearGridStyles(GridRange)
                With GridRange

                    ' With the highlight style cleared, the selected row keeps its own styles, so
                    ' the colour cell shows the segment style unaltered.
                    .Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)

                    .Styles.EmptyArea.BackColor = Color.LightSteelBlue

                    Dim StyleHeader As C1.Win.C1FlexGrid.CellStyle
                    Dim StyleHeader0 As C1.Win.C1FlexGrid.CellStyle
                    Dim StyleColHeader As C1.Win.C1FlexGrid.CellStyle
                    Dim StyleXColsHeader As C1.Win.C1FlexGrid.CellStyle
                    Dim StyleCol As C1.Win.C1FlexGrid.CellStyle

                    'Headers Xcells style
                    StyleHeader = .Styles.Add("FixedRow")
                    StyleHeader.Font = New Font(.Font, FontStyle.Regular)
                    StyleHeader.BackColor = Color.DarkBlue
                    StyleHeader.ForeColor = Color.White
                    StyleHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                    'Headers Xcells style
                    StyleHeader0 = .Styles.Add("FixedRow0")
                    StyleHeader0.Font = New Font(.Font, FontStyle.Regular)
                    StyleHeader0.BackColor = Color.DarkBlue
                    StyleHeader0.ForeColor = Color.White
                    StyleHeader0.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                    'ColHeaders Cells style
                    StyleColHeader = .Styles.Add("FixedCol")
                    StyleColHeader.Font = New Font(.Font, FontStyle.Regular)
                    StyleColHeader.BackColor = Color.DarkBlue
                    StyleColHeader.ForeColor = Color.White
                    StyleColHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                    'XAsis Col
                    StyleXColsHeader = .Styles.Add("XAxisCol")
                    StyleXColsHeader.Font = New Font(.Font, FontStyle.Regular)
                    StyleXColsHeader.BackColor = Color.White
                    StyleXColsHeader.ForeColor = SystemColors.ControlText
                    StyleXColsHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                    'Color col
                    StyleCol = GridRange.Styles.Add("ColorCol")
                    StyleCol.Font = New Font(GridRange.Font, FontStyle.Regular)
                    StyleCol.BackColor = Color.White
                    StyleCol.ForeColor = SystemColors.ControlText
                    StyleCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                    StyleCol.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter


                    'Add styles for Measures
                    Dim MyStyle As C1.Win.C1FlexGrid.CellStyle
                    Dim MyStyleA As C1.Win.C1FlexGrid.CellStyle
                    Dim MyStyleB As C1.Win.C1FlexGrid.CellStyle
                    Dim MyStyleC As C1.Win.C1FlexGrid.CellStyle
                    Dim MyStyleD As C1.Win.C1FlexGrid.CellStyle
                    Dim MyStyleE As C1.Win.C1FlexGrid.CellStyle


                    ' Each measure gets its own six styles, named by its Caption plus a letter,
                    ' and keeps them in StyleA to StyleF. The local variable names run one letter
                    ' behind: MyStyle holds A, MyStyleA holds B, and so on up to MyStyleE holding
                    ' F.
                    For Each ABCAnalysisMeasure As ABCAnalysisMeasure In ABCAnalysisMeasures

                        'Add Styles for A
                        MyStyle = .Styles.Add(ABCAnalysisMeasure.Caption & "AStyle")
                        MyStyle.Font = New Font(.Font, FontStyle.Regular)
                        MyStyle.BackColor = Color.LightPink
                        MyStyle.ForeColor = SystemColors.ControlText
                        MyStyle.Border.Color = SystemColors.ControlDark
                        MyStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        ABCAnalysisMeasure.StyleA = MyStyle

                        'Add Styles for B
                        MyStyleA = .Styles.Add(ABCAnalysisMeasure.Caption & "BStyle")
                        MyStyleA.Font = New Font(.Font, FontStyle.Regular)
                        MyStyleA.BackColor = Color.LightBlue
                        MyStyleA.ForeColor = SystemColors.ControlText
                        MyStyleA.Border.Color = SystemColors.ControlDark
                        MyStyleA.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        ABCAnalysisMeasure.StyleB = MyStyleA

                        'Add Styles for C
                        MyStyleB = .Styles.Add(ABCAnalysisMeasure.Caption & "CStyle")
                        MyStyleB.Font = New Font(.Font, FontStyle.Regular)
                        MyStyleB.BackColor = Color.Moccasin
                        MyStyleB.ForeColor = SystemColors.ControlText
                        MyStyleB.Border.Color = SystemColors.ControlDark
                        MyStyleB.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        ABCAnalysisMeasure.StyleC = MyStyleB

                        'Add Styles for D
                        MyStyleC = .Styles.Add(ABCAnalysisMeasure.Caption & "DStyle")
                        MyStyleC.Font = New Font(.Font, FontStyle.Regular)
                        MyStyleC.BackColor = Color.LightSteelBlue
                        MyStyleC.ForeColor = SystemColors.ControlText
                        MyStyleC.Border.Color = SystemColors.ControlDark
                        MyStyleC.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        ABCAnalysisMeasure.StyleD = MyStyleC

                        'Add Styles for E
                        MyStyleD = .Styles.Add(ABCAnalysisMeasure.Caption & "EStyle")
                        MyStyleD.Font = New Font(.Font, FontStyle.Regular)
                        MyStyleD.BackColor = Color.LightYellow
                        MyStyleD.ForeColor = SystemColors.ControlText
                        MyStyleD.Border.Color = SystemColors.ControlDark
                        MyStyleD.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        ABCAnalysisMeasure.StyleE = MyStyleD

                        'Add Styles for F
                        MyStyleE = .Styles.Add(ABCAnalysisMeasure.Caption & "FStyle")
                        MyStyleE.Font = New Font(.Font, FontStyle.Regular)
                        MyStyleE.BackColor = Color.LightGray
                        MyStyleE.ForeColor = SystemColors.ControlText
                        MyStyleE.Border.Color = SystemColors.ControlDark
                        MyStyleE.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        ABCAnalysisMeasure.StyleF = MyStyleE


                    Next ABCAnalysisMeasure

                    ' Redraw stays off while the layout changes. It is turned back on at the end,
                    ' or by the Catch block if a step throws.
                    .Redraw = False
                    ' Dropping the counts to zero first discards any earlier layout before the
                    ' fixed 7 by 3 shape is set.
                    .Rows.Count = 0
                    .Rows.Fixed = 0
                    .Cols.Count = 0
                    .Cols.Fixed = 0

                    .Rows.Count = 7
                    .Cols.Count = 3

                    .Rows.Fixed = 1
                    .Cols.Fixed = 1

                    ' These widths are only starting values; the AutoSizeCol loop below resizes
                    ' every column to its content.
                    .Cols(0).Width = 30
                    .Cols(1).Width = 130
                    .Cols(2).Width = 130

                    .Rows(0).Style = StyleHeader
                    .Cols(0).Style = StyleColHeader
                    .Cols(1).Style = StyleXColsHeader
                    ' Column 2 gets the plain ColorCol style as a base, and each segment row then
                    ' gets its own segment style through SetCellStyle.
                    .Cols(2).Style = StyleCol

                    .Item(0, 0) = "No"
                    .Item(0, 1) = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
                    .Item(0, 2) = "Colors"


                    ' Each segment row holds its number, its caption and an empty colour cell.
                    ' With no text in that cell, only its style's back colour is visible there.
                    .Item(1, 0) = 1
                    .Item(1, 1) = "A Segment"
                    .Item(1, 2) = ""
                    .SetCellStyle(1, 2, ABCAnalysisMeasure.StyleA)

                    .Item(2, 0) = 2
                    .Item(2, 1) = "B Segment"
                    .Item(2, 2) = ""
                    .SetCellStyle(2, 2, ABCAnalysisMeasure.StyleB)

                    .Item(3, 0) = 3
                    .Item(3, 1) = "C Segment"
                    .Item(3, 2) = ""
                    .SetCellStyle(3, 2, ABCAnalysisMeasure.StyleC)

                    .Item(4, 0) = 4
                    .Item(4, 1) = "D Segment"
                    .Item(4, 2) = ""
                    .SetCellStyle(4, 2, ABCAnalysisMeasure.StyleD)

                    .Item(5, 0) = 5
                    .Item(5, 1) = "E Segment"
                    .Item(5, 2) = ""
                    .SetCellStyle(5, 2, ABCAnalysisMeasure.StyleE)

                    .Item(6, 0) = 6
                    .Item(6, 1) = "F Segment"
                    .Item(6, 2) = ""
                    .SetCellStyle(6, 2, ABCAnalysisMeasure.StyleF)


                    ' Selecting row 1 means the CheckValues call after the Try finds a segment
                    ' row, enables the panel and loads segment A's style.
                    .Row = 1

                    ' The corner cell gets its own header style on top of the row and column
                    ' styles.
                    .SetCellStyle(0, 0, StyleHeader0)

                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next i

                    .Redraw = True

                End With

            Catch ex As Exception
                ' Redraw is restored here because the failure may have happened after it was
                ' switched off.
                GridRange.Redraw = True
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            CheckValues()
        End Sub

        ''' <summary>
        ''' Points the six colour cells at another measure's styles without rebuilding the grid. It
        ''' assumes the full overload has already created rows 1 to 6. It then selects row 1 and
        ''' refreshes the panel through CheckValues, like the full overload.
        ''' </summary>
        Private Sub PrepareSegmentGrid(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)
            Try

                With GridRange
                    .Redraw = False
                    .SetCellStyle(1, 2, MyABCAnalysisMeasure.StyleA)
                    .SetCellStyle(2, 2, MyABCAnalysisMeasure.StyleB)
                    .SetCellStyle(3, 2, MyABCAnalysisMeasure.StyleC)
                    .SetCellStyle(4, 2, MyABCAnalysisMeasure.StyleD)
                    .SetCellStyle(5, 2, MyABCAnalysisMeasure.StyleE)
                    .SetCellStyle(6, 2, MyABCAnalysisMeasure.StyleF)
                    .Row = 1
                    .Redraw = True
                End With
            Catch ex As Exception
                GridRange.Redraw = True
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            CheckValues()

        End Sub

        Private Sub OnGridRangeMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridRange.MouseUp
            ' A click can change the current row, so the panel is refreshed for whatever row is
            ' now selected. When no segment row is selected, the panel is disabled.
            CheckValues()
        End Sub

#End Region

#Region "Range Settings"

        ''' <summary>
        ''' Copies the selected segment's colour-cell style into the panel's three boxes. The fore
        ''' colour is kept as the BackColor of its text box, so that box shows it as a swatch, and
        ''' OnButtonApplyRange reads it back from there. Rows outside 1 to 6 are ignored, and any
        ''' exception is swallowed, leaving the boxes unchanged.
        ''' </summary>
        Private Sub InitialiseSelectedItem()

            Try
                With GridRange


                    If .Row > 0 And .Row <= 6 Then
                        Dim MyStyle As C1.Win.C1FlexGrid.CellStyle

                        MyStyle = .GetCellStyle(.Row, 2)

                        TextBoxMinimumFontHeader.Font = MyStyle.Font
                        TextBoxMinimumBackColorHeader.BackColor = MyStyle.BackColor
                        TextBoxMinimumForeColorHeader.BackColor = MyStyle.ForeColor

                    End If


                End With

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Row is 0 for the header and below 0 when nothing is selected. Both cases lock the
        ''' settings panel, so Apply cannot target a non-segment row. Errors are swallowed.
        ''' </summary>
        Private Sub CheckValues()
            Try

                If GridRange.Row <= 0 Then
                    PanelRangeSettings.Enabled = False
                Else
                    PanelRangeSettings.Enabled = True

                    InitialiseSelectedItem()

                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Writes the three panel values into the selected row's style object itself rather than a
        ''' copy. Every cell using that style, and any measure property holding it, therefore take
        ''' the change. PrepareDistibutionGrid and OnRBRun are called only after the style is
        ''' updated. Rows outside 1 to 6 do nothing.
        ''' </summary>
        Private Sub OnButtonApplyRange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApplyRange.Click
            Try

                With GridRange
                    If .Row > 0 And .Row <= 6 Then

                        .Redraw = False

                        Dim MyStyle As C1.Win.C1FlexGrid.CellStyle

                        MyStyle = .GetCellStyle(.Row, 2)

                        MyStyle.Font = TextBoxMinimumFontHeader.Font
                        MyStyle.BackColor = TextBoxMinimumBackColorHeader.BackColor
                        MyStyle.ForeColor = TextBoxMinimumForeColorHeader.BackColor

                        PrepareDistibutionGrid()

                        OnRBRun(Nothing, EventArgs.Empty)

                        .Redraw = True

                    End If

                End With
            Catch ex As Exception
                GridRange.Redraw = True
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Any result other than Cancel accepts the dialog's font. The text box then shows the
        ''' family name and carries the font itself, which is where InitialiseSelectedItem stores
        ''' the segment font and where OnButtonApplyRange reads it.
        ''' </summary>
        Private Sub OnLabelSelectMinimumFontHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectFont.Click
            DialogSelectFont.Font = Me.TextBoxMinimumFontHeader.Font
            If Me.DialogSelectFont.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                Me.TextBoxMinimumFontHeader.Text = Me.DialogSelectFont.Font.FontFamily.Name
                Me.TextBoxMinimumFontHeader.Font = Me.DialogSelectFont.Font
            End If
        End Sub

        ''' <summary>
        ''' Both colour buttons share DialogSelectColor. Seeding it with the box's current colour
        ''' makes the dialog open on the existing value, and only OK replaces it.
        ''' </summary>
        Private Sub OnLabelSelectMinimumbackColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor.Click
            DialogSelectColor.ShowHelp = True
            DialogSelectColor.Color = Me.TextBoxMinimumBackColorHeader.BackColor
            If Me.DialogSelectColor.ShowDialog = DialogResult.OK Then
                Me.TextBoxMinimumBackColorHeader.BackColor = Me.DialogSelectColor.Color
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as the back colour picker, but the result goes into the BackColor of the
        ''' fore colour box, which holds the segment's text colour.
        ''' </summary>
        Private Sub OnLabelSelectMinimumForeColorHeader(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click
            DialogSelectColor.ShowHelp = True
            DialogSelectColor.Color = Me.TextBoxMinimumForeColorHeader.BackColor
            If Me.DialogSelectColor.ShowDialog = DialogResult.OK Then
                Me.TextBoxMinimumForeColorHeader.BackColor = Me.DialogSelectColor.Color
            End If
        End Sub

#End Region

#End Region

#Region "Private Methods"

#Region "Combining Graph 2D Analysis"

        ''' <summary>
        ''' Draws the cells as one series in chart group 0 and their running total as an area series
        ''' in group 1. Both series use X positions 0 to Count - 1, labelled with the cell captions.
        ''' The Y axis is set up twice; the second pass widens its maximum to cover the cumulative
        ''' total. Any exception is swallowed, so a failure leaves the chart partly set up.
        ''' </summary>
        Private Sub PrepareAxisXGraph(ByRef MyABCAnalysisCells As ABCAnalysisCells, MyHeader As String)
            Try

                Dim i As Integer
                Dim j As Integer

                Dim MyABCAnalysisCell As ABCAnalysisCell
                Dim StartIndex As Integer
                Dim EndIndex As Integer

                Dim MyStringCollectionLables As StringCollection
                Dim MyGraphMin As Double
                Dim MyGraphMax As Double

                Dim MySeries As ChartDataSeries


                'Declare the components for series Data
                Dim MyIsStacked As Boolean


                Dim MyLabel As ValueLabel

                Dim MinorTotal As Double

                Dim MyX As Double()
                Dim MyY As Double()
                Dim My1X As Double()

                Dim MyTotalY As Double()

                MyStringCollectionLables = New StringCollection()
                MyIsStacked = False

                StartIndex = 0
                EndIndex = 0

                StartIndex = 1
                ' The arrays are sized by the cell count. With no cells they are empty, the loops
                ' do nothing, and the min and max keep their starting values, so the Y axis gets
                ' Min 0 and Max Double.MinValue.
                EndIndex = MyABCAnalysisCells.Count

                With Me.Graph2DSeriesX

                    MySeries = .ChartGroups(0).ChartData.SeriesList.AddNewSeries()


                    'Series Data Points
                    ReDim MyX(0 To EndIndex - 1)
                    ReDim MyY(0 To EndIndex - 1)

                    ReDim My1X(0 To EndIndex - 1)

                    ReDim MyTotalY(0 To EndIndex - 1)

                    '-------------------------------------------

                    'Series Data set

                    MyGraphMin = Double.MaxValue
                    ' Starting at the opposite extremes means the first cell replaces both the min
                    ' and the max.
                    MyGraphMax = Double.MinValue
                    MinorTotal = 0

                    For i = 0 To EndIndex - 1
                        MyX(i) = i
                    Next i

                    For i = 0 To EndIndex - 1
                        MyY(i) = 0
                    Next i

                    '------------------------------------
                    For i = 0 To EndIndex - 1
                        My1X(i) = i
                    Next i

                    For i = 0 To EndIndex - 1
                        MyTotalY(i) = 0
                    Next i

                    j = 0

                    For Each MyABCAnalysisCell In MyABCAnalysisCells


                        MyY(j) = MyABCAnalysisCell.Value

                        MyGraphMin = Math.Min(MyGraphMin, MyY(j))
                        MyGraphMax = Math.Max(MyGraphMax, MyY(j))

                        'Prepare for 1stacked

                        MinorTotal += MyY(j)
                        ' MyTotalY is the running total: values 50, 30 and 20 give 50, 80 and 100,
                        ' and MinorTotal ends as the grand total 100.
                        MyTotalY(j) = MinorTotal


                        'Lables
                        j += 1
                        ' Captions are collected in the same order as the values, so label j
                        ' matches point j.
                        MyStringCollectionLables.Add(MyABCAnalysisCell.Caption)

                    Next MyABCAnalysisCell

                    MySeries.X.CopyDataIn(MyX)
                    MySeries.Y.CopyDataIn(MyY)

                    'Series Data Style
                    With .Header
                        .Text = MyHeader
                        .Visible = True
                    End With

                    MyIsStacked = .ChartGroups.Group0.Stacked

                    '2 default setup for x
                    'Series Data Style

                    With .ChartArea.AxisX

                        .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels 'AnnotationMethodEnum.ValueLabels

                        .AutoOrigin = True
                        .AutoMajor = True
                        .AutoMinor = True

                        .AutoMin = True
                        .AutoMax = True

                        .Thickness = 1
                        .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                        .TickMinor = C1.Win.C1Chart.TickMarksEnum.None ' TickMarksEnum.None
                        .OnTop = False

                        .ValueLabels.Clear()

                        If Not MyStringCollectionLables Is Nothing AndAlso MyStringCollectionLables.Count > 0 Then

                            For j = 0 To EndIndex - 1

                                If j < MyStringCollectionLables.Count Then
                                    MyLabel = .ValueLabels.AddNewLabel()
                                    ' Each label sits at the numeric X value of its point, so the
                                    ' axis shows captions instead of numbers. A rotation of 90
                                    ' then stands them vertically.
                                    MyLabel.NumericValue = j
                                    MyLabel.Text = MyStringCollectionLables.Item(j)
                                End If
                            Next

                            .AnnotationRotation = 90
                        End If

                    End With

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

                        ' A negative value lowers the axis minimum to the data minimum and stops
                        ' the origin moving away from 0. Otherwise the axis starts at 0.
                        If MyGraphMin < 0 Then
                            .Min = MyGraphMin
                            .AutoOrigin = False
                        Else
                            .Min = 0
                        End If

                        ' Max is fixed to the largest single value rather than auto-scaled, and
                        ' the label format is chosen from the resulting range.
                        .Max = MyGraphMax
                        .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

                        .Thickness = 1

                        .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                        .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside

                        .GridMajor.Visible = True
                        .GridMinor.Visible = False
                    End With

                    'Prepare AxisY2 1 stacked


                    With Me.Graph2DSeriesX

                        .ChartGroups(1).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area
                        .ChartGroups(1).Visible = True

                        ' The cumulative series is appended to group 1 with the same X positions
                        ' as the values series in group 0.
                        MySeries = .ChartGroups(1).ChartData.SeriesList.AddNewSeries()

                        'Copy data
                        MySeries.X.CopyDataIn(My1X)
                        MySeries.Y.CopyDataIn(MyTotalY)

                        .ChartArea.AxisY2.Visible = False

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

                            If MyGraphMin < 0 Then
                                .Min = MyGraphMin
                                .AutoOrigin = False
                            Else
                                .Min = 0
                            End If

                            ' With values 50, 30 and 20, the total 100 exceeds the single maximum
                            ' 50, so the axis tops out at 100. Negative values can make the total
                            ' smaller than the single maximum, and then the single maximum is
                            ' kept.
                            If MinorTotal > MyGraphMax Then
                                .Max = MinorTotal
                            Else
                                .Max = MyGraphMax
                            End If


                            .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)

                            .Thickness = 1

                            .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                            .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside

                        End With


                    End With


                End With


            Catch ex As Exception
                'it happens that error will have to be encountered
                'almost all index error can be avoided as ant error encountered due to unhandled 
                'Case that arrives cannot be properly handled, must be encountered normally
                'therefore the handle handler has no implementation
            End Try
        End Sub

        ''' <summary>
        ''' Picks a .NET numeric format for axis labels from the larger magnitude of the two bounds.
        ''' MyMaxMin is Max when both bounds are non-negative, and -Min when both are negative. It
        ''' is -Min when Min is negative and further from zero than Max, and Max otherwise.
        ''' </summary>
        Public Function ReturnFormatStringOptimised(ByVal Max As Double, Min As Double) As String
            Dim MyMaxMin As Double
            MyMaxMin = Max
            If Max >= 0 AndAlso Min >= 0 Then
                MyMaxMin = Max
            ElseIf Min < 0 AndAlso Max < 0 Then
                MyMaxMin = Min * -1
            ElseIf Min < 0 AndAlso Max >= 0 AndAlso Min * -1 > Max Then
                MyMaxMin = Min * -1
            End If

            ' Below 1000 the format shows two decimals. A comma just before the decimal point
            ' divides by 1000, and two commas divide by a million. Max 45,000 gives 45.00 K and
            ' Max 2,500,000 gives 2.50 M. A magnitude of exactly 0 fails the first case and falls
            ' to the M format.
            Select Case True
                Case MyMaxMin > 0 And MyMaxMin < 1000
                    Return "#,#0.00"
                Case MyMaxMin >= 1000 And MyMaxMin < 1000000
                    Return "#,#0,.00 K"
                Case Else
                    Return "#,#0,,.00 M"
            End Select
        End Function
#End Region


#End Region


    End Class

End Namespace
