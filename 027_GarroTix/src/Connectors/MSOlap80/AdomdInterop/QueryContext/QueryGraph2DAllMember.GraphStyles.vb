' Styles the series of a 2D chart so that they follow the rows of a grid. SetStylesForGraph walks
' the grid's data rows below the fixed header rows and pairs each visible row in turn with the
' next series of the first chart group. It gives that series a solid line plus a colour and symbol
' shape from a 50-slot cycle keyed to the row's grid position. Colours come from the colour scheme
' on mvarIQueryGraph2DStyle when one is set and from a built-in palette otherwise, and legend tags
' are looked up in LegendLabels. The grid rows and the chart's series must already exist, in
' matching visible order, before the method runs, because it creates nothing and only changes
' existing series.
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdSolution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdDimensionSource


Imports GarroTix.Orion
Imports GarroTix.Orion.PlayerManagement
Imports GarroTix.WinForms
Imports GarroTix.WinForms.C1FlexGridHelper

Imports GarroTix.Controls.ControlBase
Imports GarroTix.QueryEditor

Imports GarroTix.Utility

Imports GarroTix.Orion.Core

Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid


Imports System.Drawing
Imports System.Drawing.Printing
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.PaneFramework
Imports GarroTix.Common.PagerControl
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.DataCellFormats
Imports C1.Win.C1Input
Imports System.Windows.Forms
Imports System.Collections.Specialized.BitVector32
Imports Microsoft.VisualBasic.Compatibility
Imports C1.Win.C1Chart


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region "Private Members"

        ''' <summary>
        ''' Takes no arguments and returns nothing. Its whole effect is on series objects already
        ''' held by the first chart group of mvarIQueryGraph2DStyle.Chart2DControl. It reads Grid
        ''' for row order and visibility, QueryGraphColorSchema for colours, and LegendLabels and
        ''' IsItScatter for tags. Every colour and shape is worked out from a row's grid position
        ''' and the scheme, so calling it again with the same rows and scheme gives each series the
        ''' same colour and shape.
        ''' </summary>
        Private Sub SetStylesForGraph()

            ' This counts the series styled so far and limits how many get a legend tag. Hidden
            ' rows jump to skip past the increment at the end of the loop body, so only visible
            ' rows count.
            Dim intBar As Integer = 0
            ' This is the palette slot from 1 to 50 shared by both colour branches. It advances
            ' once for every data row, whether the row is visible or hidden. It is never 0 when
            ' the Select Case runs, so every styled series gets both a colour and a shape.
            Dim intBar2 As Integer = 0
            Dim intFixedRows As Integer = Grid.Rows.Fixed
            Dim intRowsCount As Integer = Grid.Rows.Count
            ' This is the index of the next series in SeriesList. It advances only on visible
            ' rows, so the k-th visible data row (counting from 0) is styled as series k.
            Dim intSeriesCount As Integer = 0

            ' Any exception stops styling at the series where it occurred. Series styled before
            ' that keep their new look, later ones keep their old look, and nothing is raised to
            ' the caller.
            Try
                ' Only the first chart group is styled. Series in any other group keep their
                ' current appearance.
                With mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0)

                    ' An empty series list leaves the chart unchanged and skips the row scan
                    ' entirely.
                    If .ChartData.SeriesList.Count > 0 Then

                        ' intMax is the last valid index into SeriesList, read once before the
                        ' scan. With four series it is 3, so the fifth visible row finds
                        ' intSeriesCount at 4 and ends the method. This line sits inside the Count
                        ' > 0 test, so intMax is at least 0 here.
                        Dim intMax As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count - 1
                        ' This is set only on the visible branch. Hidden rows jump to skip before
                        ' any later use in the loop body, so every styling step works on the
                        ' series taken for the current row and never on one left over from an
                        ' earlier row.
                        Dim scSeriesStyle As ChartDataSeries
                        ' The scan starts after the fixed header rows, so header rows never claim
                        ' a series or a palette slot.
                        For i As Integer = Grid.Rows.Fixed To Grid.Rows.Count - 1

                            ' This leaves the whole method, not just the loop, once every series
                            ' has been styled. If there are more visible rows than series, the
                            ' extra rows are never reached. If there are fewer, the series past
                            ' the last visible row keep whatever style they had before.
                            If intSeriesCount > intMax Then
                                ' Worked case: one fixed row, five visible data rows and three
                                ' series. Rows 1 to 3 take series 0 to 2. At row 4 intSeriesCount
                                ' is 3, above intMax of 2, so the method returns before row 4 is
                                ' styled or its slot is advanced. Returning from inside the Try
                                ' and With does not pass through the Catch.
                                Exit Sub
                            End If

                            ' Only a visible row takes a series. The visible-row order of the grid
                            ' must match the series order in SeriesList for colours to line up
                            ' with the grid.
                            If Grid.Rows(i).Visible Then
                                ' The check at the top of this pass keeps intSeriesCount between 0
                                ' and intMax, so this index stays inside SeriesList. The series is
                                ' chosen by its position in the list, not by matching its label to
                                ' anything in the row.
                                scSeriesStyle = .ChartData.SeriesList(intSeriesCount)
                                ' Counting right after the fetch keeps intSeriesCount equal to the
                                ' number of series handed out so far, which is the value the next
                                ' pass compares with intMax.
                                intSeriesCount += 1

                                ' The slot is advanced before styling, so the first data row gets
                                ' slot 1. The 51st data row, counting hidden ones, wraps back to
                                ' slot 1 and repeats the first colour and shape.
                                intBar2 += 1
                                ' Worked wrap: the 50th data row moves the slot from 49 to 50,
                                ' which passes this test. The 51st moves it to 51, which fails the
                                ' test and is reset to 1. The slot therefore stays within 1 to 50,
                                ' the range both colour blocks cover case by case.
                                If intBar2 > 50 Then
                                    intBar2 = 1
                                End If
                            Else

                                ' A hidden row still uses up a palette slot, so each row's colour
                                ' and shape follow its position in the grid, not its position
                                ' among the visible rows. With one fixed row and data rows 1 to 3
                                ' where row 2 is hidden, row 1 takes slot 1 and series 0, row 2
                                ' takes slot 2 and no series, and row 3 takes slot 3 and series 1.
                                ' Hiding or showing a row therefore never recolours the rows
                                ' around it.
                                intBar2 += 1
                                ' This reset mirrors the one in the visible branch. Both branches
                                ' must advance and wrap the slot in the same way. Otherwise hidden
                                ' rows could push it past 50, where neither colour block has a
                                ' case and a visible series would keep its previous colour and
                                ' shape.
                                If intBar2 > 50 Then
                                    intBar2 = 1
                                End If
                                ' Jumping here skips all styling and the legend counter, so a
                                ' hidden row changes nothing on the chart apart from using up its
                                ' palette slot.
                                GoTo skip
                            End If

                            ' For pie charts the series offset is set to 0, which draws every
                            ' slice against the centre of the pie instead of pulled out from it.
                            Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType
                                ' Pie is the only type listed, so every other chart type keeps
                                ' whatever Offset its series already have.
                                Case Chart2DTypeEnum.Pie
                                    scSeriesStyle.Offset = 0
                            End Select

                            ' Every styled series is set to a solid line of thickness 1, replacing
                            ' any earlier pattern or width.
                            scSeriesStyle.LineStyle.Pattern = LinePatternEnum.Solid
                            ' Pattern and thickness are set for every chart type, pie included,
                            ' and neither colour block touches them, so all series styled in one
                            ' run share this same line weight.
                            scSeriesStyle.LineStyle.Thickness = 1


                            Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType
                                Case Chart2DTypeEnum.XYPlot, Chart2DTypeEnum.Polar, Chart2DTypeEnum.Radar, Chart2DTypeEnum.Candle
                                    scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                            End Select


                            ' With a scheme set, slot n takes DataPointnColor from it. The same
                            ' colour goes to both the line and the symbol so that a series'
                            ' markers match its line.
                            If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                                ' Symbol shapes repeat every 15 slots in the order Dot, Box, Tri,
                                ' Diamond, Star, VerticalLine, HorizontalLine, Cross, Circle,
                                ' Square, InvertedTri, DiagCross, OpenTri, OpenDiamond,
                                ' OpenInvertedTri. Slot n has the same shape as slot n + 15, so
                                ' slot 17 is a Box like slot 2. Colours only repeat after slot 50,
                                ' so each colour and shape pair is distinct across one 50-slot
                                ' round.
                                Select Case intBar2
                                    ' Slot 1 belongs to the first data row after the fixed rows,
                                    ' and again to the 51st, 101st and so on.
                                    Case 1
                                        ' Worked case: with two fixed rows the first data row is
                                        ' grid row 2, so it owns slot 1. If it is visible, its
                                        ' series gets DataPoint1Color and a Dot. If row 2 is
                                        ' hidden, slot 1 goes unused and the first visible row
                                        ' starts at slot 2 or later.
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    ' With one fixed row, grid row 2 owns slot 2. If row 1 is
                                    ' hidden, row 2 is the first visible row and takes series 0,
                                    ' yet it still gets DataPoint2Color and a Box rather than the
                                    ' slot 1 pair.
                                    Case 2
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    ' A slot is reached only when the grid has at least that many
                                    ' data rows. Three data rows stop at this slot, and the scheme
                                    ' colours from slot 4 up are read only when more rows exist.
                                    Case 3
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint3Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint3Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    Case 4
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint4Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint4Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    ' With one fixed row, slot 5 is grid row 5 on the first round
                                    ' and grid row 55 after one wrap, since each wrap adds 50 rows
                                    ' to the row a slot belongs to.
                                    Case 5
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint5Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint5Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star
                                    Case 6
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint6Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint6Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.VerticalLine
                                    Case 7
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint7Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint7Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.HorizontalLine
                                    Case 8
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint8Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint8Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Cross
                                    Case 9
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint9Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint9Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Circle
                                    ' Slots 1 to 15 use each of the fifteen shapes once. Slot 10
                                    ' takes the tenth, Square, which comes back at slots 25 and
                                    ' 40.
                                    Case 10
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint10Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint10Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Square
                                    Case 11
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint11Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint11Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.InvertedTri
                                    Case 12
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint12Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint12Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.DiagCross
                                    Case 13
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint13Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint13Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenTri
                                    Case 14
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint14Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint14Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenDiamond
                                    ' Slot 15 closes the first round of shapes, so a grid with at
                                    ' most 15 data rows never shows the same symbol shape twice,
                                    ' whatever the chart type.
                                    Case 15
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint15Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint15Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenInvertedTri
                                    ' The shape cycle starts again here, so slot 16 reuses the Dot
                                    ' of slot 1 with a different scheme colour.
                                    Case 16
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint16Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint16Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    ' A slot's shape follows from (n − 1) mod 15. For slot 17 that
                                    ' is 1, which picks the second shape in the cycle, Box. The
                                    ' same sum gives Box at slots 2, 32 and 47.
                                    Case 17
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint17Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint17Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 18
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint18Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint18Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    Case 19
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint19Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint19Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    ' Worked case: one fixed row with rows 3 and 7 hidden. Grid
                                    ' row 20 is the 18th visible row and takes series 17, but it
                                    ' owns slot 20, so it gets DataPoint20Color and a Star.
                                    Case 20
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint20Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint20Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star
                                    Case 21
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint21Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint21Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.VerticalLine
                                    Case 22
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint22Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint22Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.HorizontalLine
                                    Case 23
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint23Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint23Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Cross
                                    ' Slot 24 is a Circle because (24 − 1) mod 15 is 8, which
                                    ' picks the ninth shape. Slots 9 and 39 share it.
                                    Case 24
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint24Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint24Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Circle
                                    Case 25
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint25Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint25Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Square
                                    Case 26
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint26Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint26Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.InvertedTri
                                    Case 27
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint27Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint27Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.DiagCross
                                    Case 28
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint28Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint28Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenTri
                                    Case 29
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint29Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint29Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenDiamond
                                    ' Slot 30 closes the second shape round, so slots 16 to 30
                                    ' repeat the shape order of slots 1 to 15 while each reads a
                                    ' different colour property.
                                    Case 30
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint30Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint30Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenInvertedTri
                                    ' Slot 31 opens the third shape round with a Dot. With one
                                    ' fixed row it belongs to grid row 31, and to row 81 after one
                                    ' wrap.
                                    Case 31
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint31Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint31Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    Case 32
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint32Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint32Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 33
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint33Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint33Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    Case 34
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint34Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint34Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    ' Worked case: with three fixed rows the first data row is row
                                    ' 3, and a row's slot is its index minus 2. Slot 35 therefore
                                    ' belongs to grid row 37.
                                    Case 35
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint35Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint35Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star
                                    Case 36
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint36Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint36Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.VerticalLine
                                    Case 37
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint37Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint37Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.HorizontalLine
                                    Case 38
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint38Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint38Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Cross
                                    Case 39
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint39Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint39Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Circle
                                    ' Slot 40 is a Square, since (40 − 1) mod 15 is 9, which picks
                                    ' the tenth shape. Reaching it takes a grid of at least 40
                                    ' data rows, hidden ones included.
                                    Case 40
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint40Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint40Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Square
                                    Case 41
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint41Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint41Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.InvertedTri
                                    Case 42
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint42Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint42Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.DiagCross
                                    Case 43
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint43Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint43Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenTri
                                    Case 44
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint44Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint44Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenDiamond
                                    Case 45
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint45Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint45Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenInvertedTri
                                    ' Slot 46 opens a fourth shape round that stops after five
                                    ' slots, at slot 50's Star. Across a full 50-slot round, Dot,
                                    ' Box, Tri, Diamond and Star therefore appear four times each
                                    ' and the other ten shapes three times.
                                    Case 46
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint46Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint46Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    Case 47
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint47Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint47Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 48
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint48Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint48Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    ' Slot 49 is the next-to-last slot. The data row after the one
                                    ' holding slot 50 wraps back to DataPoint1Color and a Dot.
                                    Case 49
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint49Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint49Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    ' This is the last slot. The next data row wraps to slot 1.
                                    Case 50
                                        scSeriesStyle.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint50Color
                                        scSeriesStyle.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint50Color
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star

                                End Select
                            Else
                                ' This palette is used when no colour scheme is set. Each integer
                                ' is read by ColorTranslator.FromOle as an OLE colour value. Each
                                ' slot uses the same shape as in the scheme branch above, so
                                ' switching between a scheme and this palette changes colours but
                                ' never shapes.
                                Select Case intBar2
                                    ' These integers are fixed in the code, so every chart drawn
                                    ' without a scheme uses the same colour for a given slot. Two
                                    ' grids with the same layout of fixed and data rows get
                                    ' matching series colours.
                                    Case 1
                                        ' Each FromOle call builds a Color from the integer. The
                                        ' line call and the symbol call pass the same integer, so
                                        ' the two colours are equal.
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(128)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(128)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    Case 2
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(166)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(166)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 3
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(242)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(242)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    Case 4
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(8947967)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(8947967)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    Case 5
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(16751615)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(16751615)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star
                                    ' As in the scheme branch, the slot depends only on grid
                                    ' position. With one fixed row and row 2 hidden, row 6 is the
                                    ' fifth visible row and takes series 4, but it is styled from
                                    ' slot 6.
                                    Case 6
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(16734719)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(16734719)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.VerticalLine
                                    Case 7
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(13959381)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(13959381)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.HorizontalLine
                                    Case 8
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(10420383)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(10420383)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Cross
                                    Case 9
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(3037952)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(3037952)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Circle
                                    Case 10
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(5283584)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(5283584)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Square
                                    Case 11
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(8716041)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(8716041)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.InvertedTri
                                    Case 12
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(13303701)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(13303701)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.DiagCross
                                    Case 13
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(11206655)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(11206655)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenTri
                                    Case 14
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(6488063)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(6488063)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenDiamond
                                    Case 15
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(56797)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(56797)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenInvertedTri
                                    ' As in the scheme branch, the shape cycle starts again at
                                    ' slot 16.
                                    Case 16
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(35980)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(35980)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    Case 17
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(17028)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(17028)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 18
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(28895)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(28895)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    Case 19
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(3381759)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(3381759)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    ' Worked case: with two fixed rows, slot 20 belongs to grid
                                    ' row 21, and to row 71 after one wrap. Both rows get this
                                    ' same fallback colour and a Star.
                                    Case 20
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(10801663)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(10801663)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star
                                    Case 21
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(12058551)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(12058551)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.VerticalLine
                                    Case 22
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(5898073)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(5898073)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.HorizontalLine
                                    Case 23
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(50176)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(50176)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Cross
                                    Case 24
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(32000)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(32000)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Circle
                                    Case 25
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(4671267)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(4671267)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Square
                                    Case 26
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(8421440)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(8421440)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.InvertedTri
                                    ' Slot 27 takes DiagCross, since (27 − 1) mod 15 is 11, which
                                    ' picks the twelfth shape, as in slots 12 and 42.
                                    Case 27
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(12303223)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(12303223)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.DiagCross
                                    Case 28
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(14277043)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(14277043)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenTri
                                    Case 29
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(13816530)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(13816530)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenDiamond
                                    Case 30
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(11579568)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(11579568)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenInvertedTri
                                    ' High slots are reached only while series remain. With 30
                                    ' series and no hidden rows, the method returns at the 31st
                                    ' data row before advancing the slot, so slot 31 and above go
                                    ' unused in that run.
                                    Case 31
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(8224125)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(8224125)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    Case 32
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(4868682)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(4868682)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 33
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(2576464)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(2576464)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    Case 34
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(4227200)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(4227200)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    Case 35
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(5548457)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(5548457)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star
                                    Case 36
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(9554120)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(9554120)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.VerticalLine
                                    Case 37
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(9934847)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(9934847)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.HorizontalLine
                                    Case 38
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(5329407)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(5329407)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Cross
                                    Case 39
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(855551)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(855551)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Circle
                                    Case 40
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(159)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(159)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Square
                                    Case 41
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(1)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(1)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.InvertedTri
                                    Case 42
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(3355443)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(3355443)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.DiagCross
                                    Case 43
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(7237230)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(7237230)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenTri
                                    Case 44
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(11382189)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(11382189)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenDiamond
                                    Case 45
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(12713860)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(12713860)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.OpenInvertedTri
                                    Case 46
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(16776960)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(16776960)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Dot
                                    Case 47
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(11776768)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(11776768)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Box
                                    Case 48
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(8684544)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(8684544)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Tri
                                    ' Worked wrap: with one fixed row, grid row 50 holds slot 50
                                    ' and grid row 51 takes slot 1 again. Row 51 then repeats slot
                                    ' 1's fallback colour and its Dot.
                                    Case 49
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(52942)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(52942)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Diamond
                                    ' This is the last fallback slot. The next data row wraps to
                                    ' slot 1 and its colour.
                                    Case 50
                                        scSeriesStyle.LineStyle.Color = ColorTranslator.FromOle(6029311)
                                        scSeriesStyle.SymbolStyle.Color = ColorTranslator.FromOle(6029311)
                                        scSeriesStyle.SymbolStyle.Shape = SymbolShapeEnum.Star

                                End Select
                            End If

                            ' Only the first LegendLabels.Count styled series get a tag. Scatter
                            ' charts get no tag at all, and any tag a series already carries is
                            ' left untouched.
                            If intBar < LegendLabels.Count AndAlso Not IsItScatter Then
                                ' The tag is looked up by the series label, not by the counter, so
                                ' the counter only limits how many series are tagged. It does not
                                ' pick which entry each series receives.
                                scSeriesStyle.Tag = LegendLabels(scSeriesStyle.Label)
                            End If

                            ' This is reached only by visible rows that were fully styled, so it
                            ' keeps the legend limit in step with styled series.
                            intBar += 1
skip:
                        Next
                    End If
                End With
            Catch ex As Exception

            End Try

        End Sub

#End Region

    End Class
End Namespace
