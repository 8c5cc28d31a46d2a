' Writes a chart's and a results grid's display settings as XML report elements and turns colours,
' fonts, names and column widths into report strings. The private Graph* and GradientStyle methods
' read the 2D chart control on CubePlayerResultsGraph2DSource and its CPGraph2DSetting object.
' Each writes its elements at whatever position the caller has left the XmlTextWriter.
' GraphLegendEnd is the exception: it closes two open elements, so the writer must be two levels
' deep when it is called. The shared helpers can be called without a form instance, and several of
' them convert colours through GetHTMLColor.
Imports System.Xml
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility.Documents


Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryResultsSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
        Implements ISavableDocument

        ''' <summary>
        ''' Writes the chart's font family, size, weight and text colour as four sibling elements at
        ''' the writer's current position.
        ''' </summary>
        Private Sub GraphFont(ByRef ThisReportWriter As XmlTextWriter)
            ThisReportWriter.WriteElementString("FontFamily", Me.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
            ' CInt rounds the size to a whole number before "pt" is added, so 8.25 becomes "8pt".
            ThisReportWriter.WriteElementString("FontSize", CInt(Me.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size).ToString + "pt")
            Dim WeightType As String = "Normal"
            ' Only an exact Bold style counts as bold; Bold combined with Italic matches neither
            ' test and stays "Normal".
            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold) Then WeightType = "Bold"
            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular) Then WeightType = "Normal"
            ThisReportWriter.WriteElementString("FontWeight", WeightType)
            ThisReportWriter.WriteElementString("Color", GetHTMLColor(Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
        End Sub

        ''' <summary>
        ''' Writes Type and Subtype for the first chart group only, so ChartGroups must hold at
        ''' least one group.
        ''' </summary>
        Private Sub GraphType(ByRef ThisReportWriter As XmlTextWriter)

            Dim GraphSubType As String = "Stacked"
            Dim GraphTypeName As String = "Column"

            ' Bar, Polar, Radar and any type not listed all become "Column", and XYPlot becomes
            ' "Line".
            Select Case Me.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType
                Case C1.Win.C1Chart.Chart2DTypeEnum.Area : GraphTypeName = "Area"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Bar : GraphTypeName = "Column"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Bubble : GraphTypeName = "Bubble"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Candle : GraphTypeName = "Candle"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Gantt : GraphTypeName = "Gantt"
                Case C1.Win.C1Chart.Chart2DTypeEnum.HiLo : GraphTypeName = "HiLo"
                Case C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose : GraphTypeName = "HiLoOpenClose"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Histogram : GraphTypeName = "Histogram"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Pie : GraphTypeName = "Pie"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Polar : GraphTypeName = "Column"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Radar : GraphTypeName = "Column"
                Case C1.Win.C1Chart.Chart2DTypeEnum.Step : GraphTypeName = "Step"
                Case C1.Win.C1Chart.Chart2DTypeEnum.XYPlot : GraphTypeName = "Line"
                Case Else : GraphTypeName = "Column"
            End Select

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).Stacked = True) Then
                GraphSubType = "Stacked"
            Else
                GraphSubType = "Plain"
            End If

            ' A pie is always written as "Plain", even when its group is stacked.
            If (GraphTypeName = "Pie") Then
                GraphSubType = "Plain"
            End If


            ThisReportWriter.WriteElementString("Type", GraphTypeName)
            ThisReportWriter.WriteElementString("Subtype", GraphSubType)

        End Sub

        ''' <summary>
        ''' Closes the element that is open on entry, writes Position and Layout into the parent
        ''' element, and then closes that parent as well.
        ''' </summary>
        Private Sub GraphLegendEnd(ByRef ThisReportWriter As XmlTextWriter)

            ' Any compass value other than North, South or West, including East, gives the
            ' "RightCenter" default.
            Dim StringBuilder As String = "RightCenter"

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.North) Then
                StringBuilder = "TopCenter"

            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.South) Then
                StringBuilder = "BottomCenter"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.West) Then
                StringBuilder = "LeftCenter"
            End If

            ThisReportWriter.WriteEndElement()
            ThisReportWriter.WriteElementString("Position", StringBuilder)

            Dim GraphDockArea As String = "Table"

            ' Orientation values 1 and 4 give "Column", 2 and 3 give "Row", and 0 or any other
            ' value keeps "Table".
            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(0, C1.Win.C1Chart.LegendOrientationEnum)) Then
                GraphDockArea = "Table"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(1, C1.Win.C1Chart.LegendOrientationEnum)) Then
                GraphDockArea = "Column"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(4, C1.Win.C1Chart.LegendOrientationEnum)) Then
                GraphDockArea = "Column"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(2, C1.Win.C1Chart.LegendOrientationEnum)) Then
                GraphDockArea = "Row"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(3, C1.Win.C1Chart.LegendOrientationEnum)) Then
                GraphDockArea = "Row"
            End If

            ThisReportWriter.WriteElementString("Layout", GraphDockArea)
            ThisReportWriter.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Writes TextAlign and VerticalAlign from the legend style's alignment.
        ''' </summary>
        Private Sub GraphTextAligne(ByRef ThisReportWriter As XmlTextWriter)

            ' Each test is independent and at most one can match, so an alignment that none of
            ' them names keeps "Left".
            Dim TextAlign As String = "Left"

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Center) Then
                TextAlign = "Center"
            End If

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.General) Then
                TextAlign = "General"
            End If

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Right) Then
                TextAlign = "Right"
            End If

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Left) Then
                TextAlign = "Left"
            End If

            ThisReportWriter.WriteElementString("TextAlign", TextAlign)

            ' Any vertical alignment other than Top or Bottom is written as "Middle".
            Dim VerticalAlign As String = "Middle"

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Top) Then
                VerticalAlign = "Top"
            End If

            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Bottom) Then
                VerticalAlign = "Bottom"
            End If

            ThisReportWriter.WriteElementString("VerticalAlign", VerticalAlign)
        End Sub

        ''' <summary>
        ''' Wraps the legend border style in a BorderStyle element that holds one Default child.
        ''' </summary>
        Private Sub GraphBorderStyle(ByRef ThisReportWriter As XmlTextWriter)

            Dim MyValue As String = "Solid"

            ' Value 3 has an empty branch, so it keeps "Solid", as does every value not tested
            ' below.
            If (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(3, C1.Win.C1Chart.BorderStyleEnum)) Then
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(10, C1.Win.C1Chart.BorderStyleEnum)) Then
                MyValue = "Double"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(5, C1.Win.C1Chart.BorderStyleEnum)) Then
                MyValue = "Inset"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(11, C1.Win.C1Chart.BorderStyleEnum)) Then
                MyValue = "Dotted"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(8, C1.Win.C1Chart.BorderStyleEnum)) Then
                MyValue = "Groove"
            ElseIf (Me.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(1, C1.Win.C1Chart.BorderStyleEnum)) Then
                MyValue = "None"
            End If

            ThisReportWriter.WriteStartElement("BorderStyle")
            ThisReportWriter.WriteElementString("Default", MyValue)
            ThisReportWriter.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Writes the chart background colour, the gradient end colour and the gradient type.
        ''' </summary>
        Private Sub GradientStyle(ByRef ThisReportWriter As XmlTextWriter)

            ' Outcomes of the chain below: 4 gives VerticalCenter, 2 HorizontalCenter, 8
            ' DiagonalRight, 6 DiagonalLeft, 9 and 10 Center, 3 TopBottom, 1 LeftRight, and any
            ' other value None.
            Dim GradientPosition As String = "None"

            If (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 4) Then
                GradientPosition = "VerticalCenter"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 2) Then
                GradientPosition = "HorizontalCenter"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 8) Then
                GradientPosition = "DiagonalRight"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 6) Then
                GradientPosition = "DiagonalLeft"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 10) Then
                GradientPosition = "Center"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 9) Then
                GradientPosition = "Center"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 3) Then
                GradientPosition = "TopBottom"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 4) Then
                GradientPosition = "TopBottom"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 1) Then
                GradientPosition = "LeftRight"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 2) Then
                GradientPosition = "LeftRight"
            ElseIf (Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 10) Then
                GradientPosition = "Center"
            End If

            ' BackColor1 is the start colour and BackColor2 the end colour of the gradient.
            ThisReportWriter.WriteElementString("BackgroundColor", GetHTMLColor(Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor1))
            ThisReportWriter.WriteElementString("BackgroundGradientEndColor", GetHTMLColor(Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor2))
            ThisReportWriter.WriteElementString("BackgroundGradientType", GradientPosition)

        End Sub

        ''' <summary>
        ''' Finds the header column that shows the level's dimension or hierarchy and returns its
        ''' displayed width scaled by 0.75, so 120 becomes 90.
        ''' </summary>
        Friend Shared Function GetColumnWidth(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource, ByRef MyLevel As Level) As Integer

            ' For ResultsGridParameters or any other mode, control falls off the end of the
            ' function, which returns the Integer default of 0.
            Select Case MyWindow.QueryTableResult.DisplayMode

                Case DisplayModeEnum.ResultsGridCubes, DisplayModeEnum.ResultsGridDimensions
                    Dim C1Flex As C1.Win.C1FlexGrid.C1FlexGrid = MyWindow.CubePlayerResultsTableSource.GridQueryControl
                    ' The last fixed row holds the header objects that the loop compares against
                    ' the level.
                    Dim RowCounter As Integer = C1Flex.Rows.Fixed - 1
                    Dim intReportColumn As Integer

                    For intReportColumn = 0 To C1Flex.Cols.Fixed - 1
                        If (C1Flex.GetUserData(RowCounter, intReportColumn) Is Nothing = False) Then
                            ' GetType() Is GetType(...) matches the exact type only, so objects of
                            ' a derived type are skipped.
                            If (C1Flex.GetUserData(RowCounter, intReportColumn).GetType() Is GetType(Dimension)) Then
                                If (DirectCast(C1Flex.GetUserData(RowCounter, intReportColumn), Dimension).UniqueName.Equals(MyLevel.Dimension.UniqueName) = True) Then
                                    Return CInt(C1Flex.Cols(intReportColumn).WidthDisplay * 0.75)
                                End If
                            ElseIf (C1Flex.GetUserData(RowCounter, intReportColumn).GetType() Is GetType(Heirarchy)) Then
                                If (DirectCast(C1Flex.GetUserData(RowCounter, intReportColumn), Heirarchy).UniqueName.Equals(MyLevel.Heirarchy.UniqueName) = True) Then
                                    Return CInt(C1Flex.Cols(intReportColumn).WidthDisplay * 0.75)
                                End If
                            End If

                        End If
                    Next

                    ' When nothing matches, the For loop leaves intReportColumn at Cols.Fixed.
                    ' With two fixed columns this returns the width of column 2, the first data
                    ' column.
                    Return CInt(C1Flex.Cols(intReportColumn).WidthDisplay * 0.75)

                Case DisplayModeEnum.ResultsGridParameters


            End Select

        End Function

        ''' <summary>
        ''' Swaps a decimal comma for a dot, so 9.75 under a comma-decimal culture still gives
        ''' "9.75pt".
        ''' </summary>
        Friend Shared Function GetFontSize(ByVal MyFont As Font) As String
            Return Replace(MyFont.SizeInPoints.ToString, ",", ".") + "pt"
        End Function

        ''' <summary>
        ''' Adds 2 to the font's line height and labels it in points. A Height of 13 gives "15pt".
        ''' </summary>
        Friend Shared Function GetFontHeight(ByVal MyFont As Font) As String
            Return (MyFont.Height + 2).ToString + "pt"
        End Function

        ''' <summary>
        ''' Treats a colour as empty when red, green and blue are all zero. Alpha is ignored, so
        ''' opaque black also counts as empty.
        ''' </summary>
        Friend Shared Function IsEmptyColor(ByVal MyColor As Color) As Boolean
            Dim CountRed As Boolean = (MyColor.R = 0)
            Dim CountGreen As Boolean = (MyColor.G = 0)
            Dim CountBlue As Boolean = (MyColor.B = 0)

            If (CountRed = True And CountGreen = True And CountBlue = True) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Turns a caption into an identifier-like name. Spaces, hyphens, dots, ampersands, percent
        ''' signs and semicolons become underscores, and the other listed characters are removed.
        ''' For example, "Net Sales (Q1)/EU" becomes "Net_Sales_Q1EU".
        ''' </summary>
        Friend Shared Function GetValidName(ByVal MyName As String) As String

            Dim MyString As String = MyName

            MyString = Replace(MyString, " ", "_")
            MyString = Replace(MyString, "(", "")
            MyString = Replace(MyString, ")", "")
            MyString = Replace(MyString, "#", "")
            MyString = Replace(MyString, "-", "_")
            MyString = Replace(MyString, ".", "_")
            MyString = Replace(MyString, "\", "")
            MyString = Replace(MyString, "/", "")
            MyString = Replace(MyString, ":", "")
            MyString = Replace(MyString, "*", "")
            MyString = Replace(MyString, "?", "")
            MyString = Replace(MyString, Chr(34), "")
            MyString = Replace(MyString, "<", "")
            MyString = Replace(MyString, ">", "")
            MyString = Replace(MyString, "|", "")
            MyString = Replace(MyString, "+", "")
            MyString = Replace(MyString, "$", "")
            MyString = Replace(MyString, "÷", "")
            MyString = Replace(MyString, "&", "_")
            MyString = Replace(MyString, "%", "_")
            MyString = Replace(MyString, ";", "_")

            Return MyString

        End Function

        ''' <summary>
        ''' Returns the row header background colour. If the grid has no TableRowHeaderStyle, one is
        ''' created and added to the grid's Styles, so later lookups and the grid itself see that
        ''' new style.
        ''' </summary>
        Friend Shared Function GetHTMLRowHeaderBackgroundColor(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As String

            Dim MyStyle As CellStyle

            If (MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle") Is Nothing = False) Then
                MyStyle = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle")
            Else
                MyStyle = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableRowHeaderStyle")
                MyStyle.Font = New Font(MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                MyStyle.BackColor = SystemColors.ControlLight
                MyStyle.ForeColor = SystemColors.ControlText
                ' Row headers are created centred, while the column header style below is created
                ' left-aligned.
                MyStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            End If

            Return GetHTMLColor(MyStyle.BackColor)

        End Function
        ''' <summary>
        ''' Works like the row header lookup but uses the TableColumnHeaderStyle name, so the two
        ''' colours can differ once either style has been changed.
        ''' </summary>
        Friend Shared Function GetHTMLColumnHeaderBackgroundColor(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As String

            Dim MyStyle As CellStyle

            If (MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle") Is Nothing = False) Then
                MyStyle = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle")
            Else
                MyStyle = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableColumnHeaderStyle")
                MyStyle.Font = New Font(MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                MyStyle.BackColor = SystemColors.ControlLight
                MyStyle.ForeColor = SystemColors.ControlText
                MyStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            End If

            Return GetHTMLColor(MyStyle.BackColor)

        End Function

        ''' <summary>
        ''' Reads DataStyle from this form's QueryTableSource grid, not from
        ''' CubePlayerResultsTableSource as the shared helpers do. If the style is missing, it is
        ''' created with a white background.
        ''' </summary>
        Private Function GetHTMLDataCellBackgroundColor() As String

            Dim MyStyle As CellStyle

            If (Me.QueryTableSource.GridQueryControl.Styles("DataStyle") Is Nothing = False) Then
                MyStyle = Me.QueryTableSource.GridQueryControl.Styles("DataStyle")
            Else
                MyStyle = Me.QueryTableSource.GridQueryControl.Styles.Add("DataStyle")
                MyStyle.Font = New Font(Me.QueryTableSource.GridQueryControl.Font, FontStyle.Regular)
                MyStyle.BackColor = Color.White
                MyStyle.ForeColor = SystemColors.ControlText
                MyStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If

            Return Me.GetHTMLColor(MyStyle.BackColor)

        End Function

        ''' <summary>
        ''' Builds an "#RRGGBB" string with two hex digits per channel. Hex gives uppercase digits,
        ''' and values 0–15 get a leading zero, so Color (10, 128, 255) gives "#0A80FF". Alpha is
        ''' dropped.
        ''' </summary>
        Friend Shared Function GetHTMLColor(ByVal MyColor As Color) As String

            Dim intRed As String = ""
            Dim intGreen As String = ""
            Dim intBlue As String = ""

            ' Without the padding, a channel of 10 would give "A", and the colour string would be
            ' too short to read back.
            If (MyColor.R <= 15) Then
                intRed = "0" + Hex(MyColor.R)
            Else
                intRed = Hex(MyColor.R)
            End If

            If (MyColor.G <= 15) Then
                intGreen = "0" + Hex(MyColor.G)
            Else
                intGreen = Hex(MyColor.G)
            End If

            If (MyColor.B <= 15) Then
                intBlue = "0" + Hex(MyColor.B)
            Else
                intBlue = Hex(MyColor.B)
            End If

            Return "#" + intRed + intGreen + intBlue

        End Function

    End Class

End Namespace
