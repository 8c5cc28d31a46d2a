' Builds the stored settings for small inline charts ("mini graphs") on a cell-sized C1Chart.
' CreateDefault and CreateDefault_Only map a graph-type command string to layout flags. They draw
' those flags onto a scratch chart prepared by InitializeC1GraphSettingsForMinigraph_BASE, save
' that chart as a string, and pack it with measure bounds and display keys into a new
' C1GraphConfiguration. CreateDefault_Only also carries layout keys over from an older
' configuration and can take a caller's saved chart string. LoadSettings and LoadSchema show modal
' dialogs and turn the user's choice into a chart string or a semicolon-separated colour list,
' returning Nothing on cancel.
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports GarroTix.MiniGraph


Namespace GarroTix.CubePlayer.Viewer
    ''' <summary>
    ''' Every public member is Shared, so callers use the helpers without creating an instance. The
    ''' scratch charts these methods build are serialized to strings and disposed, so a caller
    ''' receives strings or configuration objects, never a live chart.
    ''' </summary>
    Public Class MiniGraphConfigurator

        Private MGFormatDefinition As MGDefinition

        ''' <summary>
        ''' Builds a configuration in four steps. A first Select sets layout flags from the command
        ''' string. The flags are drawn onto a scratch chart whose serialized form becomes
        ''' SavedGraph. Typed properties and SetValue keys are then written. A second Select adds
        ''' display keys for each type. MeasureMax and MeasureMin are stored unchanged under
        ''' measure_max and measure_min, and nothing here checks that the maximum exceeds the
        ''' minimum.
        ''' </summary>
        Public Shared Function CreateDefault(ByVal measureName As String, ByVal cmd_graphType As String, ByVal MeasureMax As Double,
                                             ByVal MeasureMin As Double) As IMiniGraphConfiguration
            ' C1 is only a scratch chart used to produce the saved layout string; it is disposed
            ' as soon as that string is taken.
            Dim C1 As New C1Chart
            Dim res As IMiniGraphConfiguration
            Dim SavedGraph As String = Nothing

            ' These locals are the defaults for any command string, and the Select below changes
            ' only the ones a type needs. A string that matches no case, such as "pie", keeps
            ' every default and leaves graphType at the enum's zero value.
            Dim MinMax As Boolean = True
            Dim MergeRows As Boolean = False
            Dim MergeColumns As Boolean = True

            Dim Grayscale As Boolean = False
            Dim Inverted As Boolean = False

            Dim Spread As Boolean = False
            Dim IsStacked As Boolean = False
            ' Width becomes the bar ClusterWidth on the saved chart: 80 by default, raised to 90
            ' for data bars.
            Dim Width As Integer = 80
            ' e is written under the exception_use key. Only the pin case clears it here, and the
            ' second Select writes exception_use as True again for pin, so pin ends with True.
            Dim e As Boolean = True
            ' autoOrigin goes to AxisX.AutoOrigin on the saved chart; only pin turns it off.
            Dim autoOrigin As Boolean = True

            ' Xaxis starts False here, unlike CreateDefault_Only where it starts True; it feeds
            ' the Xaxis key that the second Select may raise again.
            Dim Xaxis As Boolean = False

            Dim graphType As MiniGraphType

            ' Matching is on the exact command string. "data_bar" and "data_bar_percent" share one
            ' branch. "bar_horizontal" is the only type that sets Spread, which becomes
            ' Is100Percent on the chart group.
            Select Case cmd_graphType
                Case "numeric"
                    ' Numeric display turns off min_max_y; it is the only type that does so here.
                    graphType = MiniGraphType.GRAPH_NUMERIC
                    MergeColumns = True
                    MinMax = False
                Case "bar"
                    graphType = MiniGraphType.GRAPH_BAR
                Case "bar_stacked"
                    graphType = MiniGraphType.GRAPH_BAR
                    IsStacked = True
                ' Horizontal bars are stacked, scaled to 100 percent and drawn on an inverted
                ' chart area, so the chart's axes are swapped.
                Case "bar_horizontal"
                    graphType = MiniGraphType.GRAPH_BAR
                    IsStacked = True
                    Spread = True
                    Inverted = True
                ' Line keeps every default except the type, so it differs from plain "bar" only in
                ' graphType; display keys come from the second Select.
                Case "line"
                    graphType = MiniGraphType.GRAPH_LINE
                Case "area"
                    graphType = MiniGraphType.GRAPH_AREA
                    IsStacked = True
                ' Both data-bar strings produce the same chart and flags. They are told apart
                ' later only by the raw string stored under cp_graph_type.
                Case "data_bar", "data_bar_percent"
                    graphType = MiniGraphType.GRAPH_DATABAR
                    Width = 90
                    MergeColumns = True
                    MergeRows = False
                    Inverted = True
                ' Pin reuses the line graph type and is distinguished from "line" by cp_graph_type
                ' and the pin_relative key set below.
                Case "pin"
                    graphType = MiniGraphType.GRAPH_LINE
                    MinMax = True
                    e = False
                    autoOrigin = False
                    Xaxis = True
                    Inverted = False
            End Select


            ' The base look is applied first, so the per-type values written next override it on
            ' the same chart.
            InitializeC1GraphSettingsForMinigraph_BASE(C1)

            ' All five layout values land on the first chart group or the chart area; this chart
            ' has no other group configured here.
            C1.ChartGroups(0).Bar.ClusterWidth = Width
            C1.ChartGroups(0).Is100Percent = Spread
            C1.ChartGroups(0).Stacked = IsStacked
            C1.ChartArea.Inverted = Inverted
            C1.ChartArea.AxisX.AutoOrigin = autoOrigin
            ' SaveChartToString must run before Dispose, since the string is the only part of the
            ' chart that survives this method.
            SavedGraph = C1.SaveChartToString()
            C1.Dispose()


            ' graphType.ToString() yields the enum member name. For example "bar", "bar_stacked"
            ' and "bar_horizontal" all give "GRAPH_BAR", so they share one Key; cp_graph_type
            ' keeps the raw string that separates them.
            res = New C1GraphConfiguration(graphType.ToString())

            ' cnf and res refer to the same object, so every write through cnf appears in the
            ' returned configuration.
            Dim cnf As IMiniGraphConfiguration = res
            cnf.MiniGraphType = graphType
            cnf.SetValue("version", 1)
            cnf.SetValue("measure", measureName)
            ' min_max_y mirrors MinMax: False for "numeric", True for every other string, matched
            ' or not.
            cnf.SetValue("min_max_y", MinMax)
            ' This flag starts True. The bar, line, data-bar and pin branches below switch it off,
            ' leaving it True for numeric, bar_stacked, bar_horizontal, area and unmatched
            ' strings.
            cnf.SetValue("single_serie_negative_points_in_red", True)
            ' This value never survives, because the Xaxis key is written again from the Xaxis
            ' local further down.
            cnf.SetValue("Xaxis", True)

            ' Key and MiniGraphType both come from graphType; MiniGraphType is assigned twice with
            ' the same value.
            cnf.Key = graphType.ToString()
            cnf.MiniGraphType = graphType
            cnf.SavedGraph = SavedGraph

            ' These typed properties take the flag values from the first Select; changing the
            ' locals after this point does not reach cnf.
            cnf.MergeRows = MergeRows
            cnf.MergeColumns = MergeColumns
            cnf.Grayscale = Grayscale
            cnf.Stacked = IsStacked
            cnf.Inverted = Inverted
            cnf.Spread = Spread
            ' cp_graph_type keeps the original command string, which is the only record of the
            ' exact variant once several strings share one graph type.
            cnf.SetValue("cp_graph_type", cmd_graphType)
            cnf.SetValue("exception_use", e)
            cnf.SetValue("measure_max", MeasureMax)
            cnf.SetValue("measure_min", MeasureMin)
            ' After this write, the Xaxis key is True only for pin. The branches below raise it to
            ' True for bar, bar_stacked, line and area, so numeric, bar_horizontal and both data
            ' bars end with False.
            cnf.SetValue("Xaxis", Xaxis)

            ' Second pass for display keys. The chart string and typed properties were already
            ' written, so only the SetValue calls in these branches change the result. "numeric"
            ' has an empty branch and keeps the base keys.
            Select Case cmd_graphType
                Case "numeric"
                Case "bar"
                    cnf.SetValue("Xaxis", True)
                    cnf.SetValue("outline", True)
                    Xaxis = True
                    cnf.SetValue("single_serie_negative_points_in_red", False)
                    cnf.SetValue("minmax_dots", True)
                    cnf.SetValue("exception_use", True)
                    ' A fixed height of 30 with manual_hight set is given to bar, line, area and
                    ' pin only. 30D is a Decimal literal, which matches the Decimal type
                    ' CreateDefault_Only uses when it reads hight back.
                    cnf.SetValue("hight", 30D)
                    cnf.SetValue("manual_hight", True)

                Case "bar_stacked"
                    cnf.SetValue("Xaxis", True)
                    cnf.SetValue("outline", True)
                    Xaxis = True
                ' The horizontal-bar branch writes no keys, so this type ends with the base keys:
                ' Xaxis False and red negatives on.
                Case "bar_horizontal"
                    graphType = MiniGraphType.GRAPH_BAR
                    IsStacked = True
                    Spread = True
                    Inverted = True
                ' Line gets the same display keys as plain bar: outline, min/max dots, exception
                ' use, fixed height and red negatives off.
                Case "line"
                    cnf.SetValue("Xaxis", True)
                    Xaxis = True
                    cnf.SetValue("outline", True)
                    cnf.SetValue("exception_use", True)
                    cnf.SetValue("single_serie_negative_points_in_red", False)
                    cnf.SetValue("minmax_dots", True)
                    cnf.SetValue("hight", 30D)
                    cnf.SetValue("manual_hight", True)

                ' Area keeps red negatives on and gets no min/max dots, unlike bar and line.
                Case "area"
                    cnf.SetValue("Xaxis", True)
                    Xaxis = True
                    cnf.SetValue("outline", True)
                    cnf.SetValue("exception_use", True)
                    cnf.SetValue("hight", 30D)
                    cnf.SetValue("manual_hight", True)

                ' For data bars only exception_use and the red-negatives flag change in the
                ' configuration.
                Case "data_bar", "data_bar_percent"
                    graphType = MiniGraphType.GRAPH_DATABAR
                    Width = 90
                    MergeColumns = True
                    MergeRows = False
                    Inverted = True
                    cnf.SetValue("exception_use", True)
                    cnf.SetValue("single_serie_negative_points_in_red", False)
                ' Pin ends with red negatives off, min/max dots, outline, Xaxis True, pin_relative
                ' and a fixed height of 30. exception_use True replaces the False written earlier
                ' from e.
                Case "pin"
                    graphType = MiniGraphType.GRAPH_LINE
                    MinMax = True
                    e = False
                    autoOrigin = False
                    Xaxis = True
                    Inverted = False
                    cnf.SetValue("single_serie_negative_points_in_red", False)
                    cnf.SetValue("minmax_dots", True)
                    cnf.SetValue("exception_use", True)
                    MergeColumns = True
                    cnf.SetValue("Xaxis", True)
                    cnf.SetValue("outline", True)
                    Xaxis = True
                    cnf.SetValue("pin_relative", True)
                    cnf.SetValue("hight", 30D)
                    cnf.SetValue("manual_hight", True)
            End Select


            Return res

        End Function
        ''' <summary>
        ''' Uses the same type-to-flag mapping as CreateDefault, then copies layout keys from OldCfg
        ''' and may replace the fresh chart string with the caller's saved one. Xaxis starts True,
        ''' pin is inverted with MergeColumns off, and there is no second per-type pass. Keys such
        ''' as outline, minmax_dots and hight therefore come only from OldCfg.
        ''' </summary>
        Public Shared Function CreateDefault_Only(ByVal OldCfg As IMiniGraphConfiguration, ByVal measureName As String, ByVal cmd_graphType As String, ByVal MeasureMax As Double,
                     ByVal MeasureMin As Double, Optional savedGraphSettings As String = Nothing) As IMiniGraphConfiguration
            ' Scratch chart used only to serialize the default layout for this type; it is
            ' disposed once the string is saved.
            Dim C1 As New C1Chart
            Dim res As IMiniGraphConfiguration
            Dim SavedGraph As String = Nothing

            Dim MinMax As Boolean = True
            Dim MergeRows As Boolean = False
            Dim MergeColumns As Boolean = True

            Dim Grayscale As Boolean = False
            Dim Inverted As Boolean = False

            Dim Spread As Boolean = False
            Dim IsStacked As Boolean = False
            ' Xaxis is True on every path in this method; its only use is as the value written for
            ' the red-negatives key.
            Dim Xaxis As Boolean = True
            Dim Width As Integer = 80
            Dim e As Boolean = True
            Dim autoOrigin As Boolean = True

            Dim graphType As MiniGraphType

            ' Same mapping as in CreateDefault except for the pin branch; an unmatched string
            ' again keeps all defaults and the enum's zero value.
            Select Case cmd_graphType
                Case "numeric"
                    graphType = MiniGraphType.GRAPH_NUMERIC
                    MergeColumns = True
                    MinMax = False
                Case "bar"
                    graphType = MiniGraphType.GRAPH_BAR
                Case "bar_stacked"
                    graphType = MiniGraphType.GRAPH_BAR
                    IsStacked = True
                Case "bar_horizontal"
                    graphType = MiniGraphType.GRAPH_BAR
                    IsStacked = True
                    Spread = True
                    Inverted = True
                Case "line"
                    graphType = MiniGraphType.GRAPH_LINE
                Case "area"
                    graphType = MiniGraphType.GRAPH_AREA
                    IsStacked = True
                Case "data_bar", "data_bar_percent"
                    graphType = MiniGraphType.GRAPH_DATABAR
                    Width = 90
                    MergeColumns = True
                    MergeRows = False
                    Inverted = True
                ' Pin here is built inverted and without merged columns, whereas CreateDefault
                ' builds pin uninverted with merged columns.
                Case "pin"
                    graphType = MiniGraphType.GRAPH_LINE
                    Xaxis = True
                    MinMax = True
                    e = False
                    autoOrigin = False
                    Inverted = True
                    MergeColumns = False
            End Select


            ' The base look is applied first so the per-type cluster width, stacking, 100-percent
            ' and inversion values override it.
            InitializeC1GraphSettingsForMinigraph_BASE(C1)

            C1.ChartGroups(0).Bar.ClusterWidth = Width
            C1.ChartGroups(0).Is100Percent = Spread
            C1.ChartGroups(0).Stacked = IsStacked
            C1.ChartArea.Inverted = Inverted
            C1.ChartArea.AxisX.AutoOrigin = autoOrigin
            ' The string is taken before Dispose. It stays as SavedGraph unless a caller-supplied
            ' chart string replaces it below.
            SavedGraph = C1.SaveChartToString()
            C1.Dispose()


            ' The graph type name is both the constructor argument and the Key, as in
            ' CreateDefault.
            res = New C1GraphConfiguration(graphType.ToString())

            Dim cnf As IMiniGraphConfiguration = res
            cnf.MiniGraphType = graphType
            cnf.SetValue("version", 1)
            cnf.SetValue("measure", measureName)
            cnf.SetValue("min_max_y", MinMax)
            cnf.SetValue("single_serie_negative_points_in_red", Xaxis)

            cnf.Key = graphType.ToString()
            cnf.MiniGraphType = graphType
            cnf.SavedGraph = SavedGraph

            cnf.MergeRows = MergeRows
            cnf.MergeColumns = MergeColumns
            cnf.Grayscale = Grayscale
            cnf.Stacked = IsStacked
            cnf.Inverted = Inverted
            cnf.Spread = Spread
            ' The raw command string is stored so the exact variant, such as "data_bar_percent",
            ' stays recoverable.
            cnf.SetValue("cp_graph_type", cmd_graphType)
            cnf.SetValue("exception_use", e)
            cnf.SetValue("measure_max", MeasureMax)
            cnf.SetValue("measure_min", MeasureMin)

            ' Any exception in the copy or the chart reload is caught and dropped. cnf is then
            ' returned with the keys written before the failure and the default SavedGraph.
            Try
                ' With no OldCfg the copy is skipped entirely. In that case MeasureFormat, trend
                ' and the legend keys are never written.
                If (OldCfg IsNot Nothing) Then

                    ' Each key is read with a fixed type: Boolean, Decimal, Integer or String.
                    ' What GetValue returns for a key the old configuration lacks depends on its
                    ' implementation.
                    cnf.SetValue("manual_width", OldCfg.GetValue(Of Boolean)("manual_width"))
                    cnf.SetValue("width", OldCfg.GetValue(Of Decimal)("width"))
                    cnf.SetValue("manual_hight", OldCfg.GetValue(Of Boolean)("manual_hight"))
                    cnf.SetValue("hight", OldCfg.GetValue(Of Decimal)("hight"))
                    cnf.SetValue("Xaxis", OldCfg.GetValue(Of Boolean)("Xaxis"))
                    cnf.SetValue("Yaxis", OldCfg.GetValue(Of Boolean)("Yaxis"))
                    cnf.SetValue("legend", OldCfg.GetValue(Of Boolean)("legend"))
                    cnf.SetValue("outline", OldCfg.GetValue(Of Boolean)("outline"))
                    cnf.SetValue("overlap", OldCfg.GetValue(Of Decimal)("overlap"))
                    cnf.SetValue("barwidth", OldCfg.GetValue(Of Decimal)("barwidth"))
                    cnf.SetValue("singleseriecolor", OldCfg.GetValue(Of Integer)("singleseriecolor"))
                    cnf.SetValue("single_serie_color", OldCfg.GetValue(Of Boolean)("single_serie_color"))
                    cnf.SetValue("Ynumbers", OldCfg.GetValue(Of Boolean)("Ynumbers"))
                    cnf.SetValue("Yfontsize", OldCfg.GetValue(Of Decimal)("Yfontsize"))
                    cnf.SetValue("manual_background", OldCfg.GetValue(Of Boolean)("manual_background"))
                    ' trend is copied only when the old value is neither Nothing nor empty;
                    ' otherwise the key is left unset rather than cleared.
                    If (Not String.IsNullOrEmpty(OldCfg.GetValue(Of String)("trend"))) Then

                        cnf.SetValue("trend", OldCfg.GetValue(Of String)("trend"))
                    End If
                    ' MeasureFormat falls back to "n" when the old value is Nothing or empty, so a
                    ' copied configuration always has a format string.
                    If (Not String.IsNullOrEmpty(OldCfg.GetValue(Of String)("MeasureFormat"))) Then

                        cnf.SetValue("MeasureFormat", OldCfg.GetValue(Of String)("MeasureFormat"))
                    Else
                        cnf.SetValue("MeasureFormat", "n")
                    End If
                    ' This reads legend from cnf, which was just copied from OldCfg. The legend
                    ' size keys are therefore written only when the old configuration showed a
                    ' legend.
                    If (cnf.GetValue(Of Boolean)("legend")) Then
                        ' The width is kept only when strictly between 0 and 500. For example 120
                        ' is kept, while 0, 500 or 650 become -1.
                        If ((OldCfg.GetValue(Of Decimal)("LegendWidth") > 0) AndAlso (OldCfg.GetValue(Of Decimal)("LegendWidth") < 500)) Then

                            cnf.SetValue("LegendWidth", OldCfg.GetValue(Of Decimal)("LegendWidth"))
                        Else
                            cnf.SetValue("LegendWidth", -1D)
                        End If

                        ' The font size is kept only when strictly between 5 and 21. For example
                        ' 12 or 5.5 is kept, while 5, 21 or 30 become 5.
                        If ((OldCfg.GetValue(Of Decimal)("LegendFontSize") > 5) AndAlso (OldCfg.GetValue(Of Decimal)("LegendFontSize") < 21)) Then

                            cnf.SetValue("LegendFontSize", OldCfg.GetValue(Of Decimal)("LegendFontSize"))
                        Else
                            cnf.SetValue("LegendFontSize", 5D)
                        End If

                    End If


                End If


                ' For "bar_horizontal" the freshly built default chart string is kept even when
                ' saved settings are passed in.
                If (cmd_graphType <> "bar_horizontal") Then
                    ' Loads the caller's chart, forces its stacking and inversion to this type's
                    ' values and re-serializes it. Any other styling in the saved chart, such as
                    ' cluster width, is kept as it was.
                    If (savedGraphSettings IsNot Nothing) Then

                        Dim c1g As New C1Chart

                        c1g.LoadChartFromString(savedGraphSettings)

                        c1g.ChartGroups(0).Stacked = IsStacked
                        c1g.ChartArea.Inverted = Inverted
                        ' savedGraphSettings is ByVal, so reassigning it changes only this
                        ' method's copy, not the caller's string.
                        savedGraphSettings = c1g.SaveChartToString()
                        c1g.Dispose()

                        cnf.SavedGraph = savedGraphSettings

                    End If
                End If

            Catch ex As Exception

            End Try

            ' cnf is the same object as res, now carrying the copied keys and possibly the
            ' replaced SavedGraph.
            Return cnf

        End Function
        ''' <summary>
        ''' Resets a chart to the bare mini-graph look: auto-scaled, hidden axes with no ticks or
        ''' labels, no header or footer, transparent backgrounds and thin margins. Every caller here
        ''' runs it before applying its own settings, so theirs take precedence.
        ''' </summary>
        Public Shared Sub InitializeC1GraphSettingsForMinigraph_BASE(ByVal c As C1Chart)

            c.ChartArea.AxisX.AutoMax = True
            c.ChartArea.AxisY.AutoMax = True
            c.ChartArea.AxisX.Origin = -1
            c.ChartArea.AxisX.Visible = False
            c.ChartArea.AxisY.Visible = False


            ' Tick marks and tick labels are cleared on both axes as well as hiding them, so
            ' turning an axis visible later still shows no ticks or labels unless these are set
            ' again.
            c.ChartArea.AxisX.TickMajor = C1.Win.C1Chart.TickMarksEnum.None
            c.ChartArea.AxisX.TickMinor = C1.Win.C1Chart.TickMarksEnum.None
            c.ChartArea.AxisX.TickLabels = C1.Win.C1Chart.TickLabelsEnum.None
            c.ChartArea.AxisY.TickMajor = C1.Win.C1Chart.TickMarksEnum.None
            c.ChartArea.AxisY.TickMinor = C1.Win.C1Chart.TickMarksEnum.None
            c.ChartArea.AxisY.TickLabels = C1.Win.C1Chart.TickLabelsEnum.None

            c.Header.Visible = False
            c.Footer.Visible = False
            c.Style.Border.Thickness = 1

            ' The chart, chart area and plot area are all made transparent so the host cell's
            ' background shows through.
            c.BackColor = Color.Transparent
            c.ChartArea.Style.BackColor = Color.Transparent
            c.ChartArea.PlotArea.BackColor = Color.Transparent

            c.ChartArea.Margins.Bottom = 2
            c.ChartArea.Margins.Left = 1
            c.ChartArea.Margins.Right = 2
            c.ChartArea.Margins.Top = 1
        End Sub
        ''' <summary>
        ''' Starts from the base look and copies each section of a CPGraph2DSetting onto a scratch
        ''' chart, then returns the chart as a string. The sections are chart style, chart area and
        ''' axes, plot area, header, footer, label style, legend and visual effects. A section whose
        ''' object is Nothing is skipped and keeps the base values. Integer codes are range-checked
        ''' before being cast to chart enums.
        ''' </summary>
        Public Shared Function InitializeC1GraphSettingsForMinigraph(ByVal gs As Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting) As String

            Dim c As New C1Chart
            InitializeC1GraphSettingsForMinigraph_BASE(c)
            ' The inner With gs takes precedence, so leading-dot members in this block refer to gs
            ' or its nested objects, and the chart is always addressed explicitly as c.
            With c
                With gs
                    ' Each style block first assigns a fallback and then overwrites it only if the
                    ' incoming code lies in the accepted range, so an out-of-range code leaves the
                    ' fallback in place.
                    If (Not .CPGraph2DChart Is Nothing AndAlso Not .CPGraph2DChart.CPGraph2DStyle Is Nothing) Then
                        With .CPGraph2DChart.CPGraph2DStyle
                            c.Style.BackColor = .BackColor1
                            c.Style.BackColor2 = .BackColor2
                            c.Style.Font = .Font
                            c.Style.ForeColor = .ForeColor
                            c.Style.Border.BorderStyle = BorderStyleEnum.None
                            ' Border style codes 0 to 11 are cast directly; a code such as 12 or
                            ' -1 leaves the border at None.
                            If ((.BorderStyle >= 0) AndAlso (.BorderStyle <= 11)) Then

                                c.Style.Border.BorderStyle = .BorderStyle()

                            End If
                            c.Style.Border.Color = .BorderColor
                            c.Style.Border.Thickness = .BorderWidth
                            c.Style.GradientStyle = GradientStyleEnum.None
                            ' Gradient codes 0 to 10 are accepted; anything else keeps
                            ' GradientStyleEnum.None.
                            If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                c.Style.GradientStyle = .Gradient()

                            End If
                            ' Hatch accepts -1 through 52, so the -1 fallback can also arrive from
                            ' the setting itself.
                            c.Style.HatchStyle = -1
                            If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                c.Style.HatchStyle = .Hatch()

                            End If
                            c.Style.HorizontalAlignment = AlignHorzEnum.Near
                            ' Horizontal alignment accepts 0 to 4 and falls back to Near; vertical
                            ' accepts 0 to 2 and falls back to Center; rotation accepts 0 to 3 and
                            ' falls back to Rotate0.
                            If ((.Horizontal >= 0) AndAlso (.Horizontal <= 4)) Then

                                c.Style.HorizontalAlignment = .Horizontal()

                            End If
                            c.Style.VerticalAlignment = AlignVertEnum.Center
                            If ((.Vertical >= 0) AndAlso (.Vertical <= 2)) Then

                                c.Style.VerticalAlignment = .Vertical()

                            End If
                            c.Style.Rotation = RotationEnum.Rotate0
                            If ((.Rotation >= 0) AndAlso (.Rotation <= 3)) Then

                                c.Style.Rotation = .Rotation()

                            End If
                        End With
                    End If
                    ' The chart area's style, X axis and Y axis are each optional, so a setting
                    ' can restyle the axes without touching the area's colours.
                    If (Not .CPGraph2DChartArea Is Nothing) Then
                        If (Not .CPGraph2DChartArea.CPGraph2DStyle Is Nothing) Then
                            ' Same fallback-then-range pattern as the chart style block, applied
                            ' to the chart area style.
                            With .CPGraph2DChartArea.CPGraph2DStyle
                                c.ChartArea.Style.BackColor = .BackColor1
                                c.ChartArea.Style.BackColor2 = .BackColor2
                                c.ChartArea.Style.Font = .Font
                                c.ChartArea.Style.ForeColor = .ForeColor
                                c.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.None
                                If ((.BorderStyle >= 0) AndAlso (.BorderStyle <= 11)) Then

                                    c.ChartArea.Style.Border.BorderStyle = .BorderStyle()

                                End If
                                c.ChartArea.Style.Border.Color = .BorderColor
                                c.ChartArea.Style.Border.Thickness = .BorderWidth
                                c.ChartArea.Style.GradientStyle = GradientStyleEnum.None
                                If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                    c.ChartArea.Style.GradientStyle = .Gradient()

                                End If
                                c.ChartArea.Style.HatchStyle = -1
                                If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                    c.ChartArea.Style.HatchStyle = .Hatch()

                                End If
                                c.ChartArea.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If ((.Horizontal >= 0) AndAlso (.Horizontal <= 4)) Then

                                    c.ChartArea.Style.HorizontalAlignment = .Horizontal()

                                End If
                                c.ChartArea.Style.VerticalAlignment = AlignVertEnum.Center
                                If ((.Vertical >= 0) AndAlso (.Vertical <= 2)) Then

                                    c.ChartArea.Style.VerticalAlignment = .Vertical()

                                End If
                                c.ChartArea.Style.Rotation = RotationEnum.Rotate0
                                If ((.Rotation >= 0) AndAlso (.Rotation <= 3)) Then

                                    c.ChartArea.Style.Rotation = .Rotation()

                                End If
                            End With
                        End If
                        If (Not .CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) Then
                            With .CPGraph2DChartArea.CPGraph2DChartAreaAxisX
                                c.ChartArea.AxisX.AnnotationRotation = 0
                                ' X-axis annotation rotation is accepted only from -45 to 45; for
                                ' example 60 leaves it at 0.
                                If ((.AnnotationRotation >= -45) AndAlso (.AnnotationRotation <= 45)) Then

                                    c.ChartArea.AxisX.AnnotationRotation = .AnnotationRotation()

                                End If
                                ' Compass code 0 maps to North and 1 to South; any other code
                                ' keeps South.
                                c.ChartArea.AxisX.Compass = CompassEnum.South
                                Select Case .Compass()
                                    Case 0
                                        c.ChartArea.AxisX.Compass = CompassEnum.North

                                    Case 1
                                        c.ChartArea.AxisX.Compass = CompassEnum.South

                                End Select
                                ' These booleans are copied without checks, so the setting can
                                ' make the X axis visible again even though the base look hid it.
                                c.ChartArea.AxisX.GridMajor.Visible = .GridMajor()
                                c.ChartArea.AxisX.GridMinor.Visible = .GridMinor()
                                c.ChartArea.AxisX.Reversed = .Reversed()
                                c.ChartArea.AxisX.Visible = .Visible()
                                c.ChartArea.AxisX.ScrollBar.Visible = .Scrollbar()
                            End With
                        End If
                        If (Not .CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing) Then
                            With .CPGraph2DChartArea.CPGraph2DChartAreaAxisY
                                c.ChartArea.AxisY.AnnotationRotation = 0
                                ' The Y axis accepts a wider rotation range, -140 to 140, than the
                                ' X axis.
                                If ((.AnnotationRotation >= -140) AndAlso (.AnnotationRotation <= 140)) Then

                                    c.ChartArea.AxisY.AnnotationRotation = .AnnotationRotation()

                                End If
                                ' Y compass code 0 maps to East and 1 to West; any other code
                                ' keeps East.
                                c.ChartArea.AxisY.Compass = CompassEnum.East
                                Select Case .Compass()
                                    Case 0
                                        c.ChartArea.AxisY.Compass = CompassEnum.East

                                    Case 1
                                        c.ChartArea.AxisY.Compass = CompassEnum.West

                                End Select
                                c.ChartArea.AxisY.GridMajor.Visible = .GridMajor()
                                c.ChartArea.AxisY.GridMinor.Visible = .GridMinor()
                                c.ChartArea.AxisY.Reversed = .Reversed()
                                c.ChartArea.AxisY.Visible = .Visible()
                                ' The Y scrollbar is always hidden, whereas the X axis copies its
                                ' scrollbar flag from the setting.
                                c.ChartArea.AxisY.ScrollBar.Visible = False
                            End With
                        End If
                    End If
                    If (Not .CPGraph2DPlotArea Is Nothing) Then
                        If (Not .CPGraph2DPlotArea.CPGraph2DStyle Is Nothing) Then
                            ' The plot area takes only colours, gradient and hatch; it has no
                            ' border, font or alignment values here.
                            With .CPGraph2DPlotArea.CPGraph2DStyle
                                c.ChartArea.PlotArea.BackColor = .BackColor1
                                c.ChartArea.PlotArea.BackColor2 = .BackColor2
                                c.ChartArea.PlotArea.ForeColor = .ForeColor
                                c.ChartArea.PlotArea.GradientStyle = GradientStyleEnum.None
                                If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                    c.ChartArea.PlotArea.GradientStyle = .Gradient()

                                End If
                                c.ChartArea.PlotArea.HatchStyle = -1
                                If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                    c.ChartArea.PlotArea.HatchStyle = .Hatch()

                                End If
                            End With
                        End If

                        If (Not .CPGraph2DPlotArea.CPGraph2DPlotAreaBar Is Nothing) Then
                            With .CPGraph2DPlotArea.CPGraph2DPlotAreaBar
                                ' Bar defaults are Rectangular appearance, overlap 0 and width 85
                                ' before the checks. Appearance accepts 0 to 3, and overlap and
                                ' width accept 0 to 100; for example a ClusterWidth of 120 leaves
                                ' 85.
                                c.ChartGroups.Group0.Bar.Appearance = BarAppearanceEnum.Rectangular
                                If ((.Appearance >= 0) AndAlso (.Appearance <= 3)) Then

                                    c.ChartGroups.Group0.Bar.Appearance = .Appearance()

                                End If
                                c.ChartGroups.Group0.Bar.ClusterOverlap = 0
                                c.ChartGroups.Group0.Bar.ClusterWidth = 85
                                If ((.ClusterOverlap >= 0) AndAlso (.ClusterOverlap <= 100)) Then

                                    c.ChartGroups.Group0.Bar.ClusterOverlap = .ClusterOverlap()

                                End If
                                If ((.ClusterWidth >= 0) AndAlso (.ClusterWidth <= 100)) Then

                                    c.ChartGroups.Group0.Bar.ClusterWidth = .ClusterWidth()

                                End If
                                c.ChartGroups.Group0.Bar.MultiRow = .Multirow()
                            End With
                        End If
                        If (Not .CPGraph2DPlotArea.CPGraph2DPlotAreaPie Is Nothing) Then
                            ' Pie InnerRadius and Offset accept 0 to 100 and Start accepts 0 to
                            ' 66; each falls back to 0.
                            With .CPGraph2DPlotArea.CPGraph2DPlotAreaPie
                                c.ChartGroups.Group0.Pie.InnerRadius = 0
                                c.ChartGroups.Group0.Pie.OtherOffset = 0
                                c.ChartGroups.Group0.Pie.Start = 0
                                If ((.InnerRadius >= 0) AndAlso (.InnerRadius <= 100)) Then

                                    c.ChartGroups.Group0.Pie.InnerRadius = .InnerRadius()

                                End If
                                If ((.Offset >= 0) AndAlso (.Offset <= 100)) Then

                                    c.ChartGroups.Group0.Pie.OtherOffset = .Offset()

                                End If
                                If ((.Start >= 0) AndAlso (.Start <= 66)) Then

                                    c.ChartGroups.Group0.Pie.Start = .Start()

                                End If
                            End With
                        End If
                        If (Not .CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle Is Nothing) Then
                            ' Alpha is checked against 0 to 255 so the CByte conversion cannot
                            ' overflow; for example 300 skips the loop.
                            If ((.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha >= 0) AndAlso (.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha <= 255)) Then

                                ' The alpha is applied only to series present in the first group
                                ' at this point; series added to the chart afterwards are not
                                ' touched.
                                If ((Not c.ChartGroups.Group0.ChartData Is Nothing) AndAlso (Not c.ChartGroups.Group0.ChartData.SeriesList Is Nothing)) Then
                                    Dim dataSereis As ChartDataSeries

                                    For Each dataSereis In c.ChartGroups.Group0.ChartData.SeriesList
                                        dataSereis.FillStyle.Alpha = CByte(.CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Alpha())
                                    Next
                                End If
                            End If
                            ' Boxed is copied whenever the fill style object exists, even when the
                            ' alpha is out of range.
                            c.ChartArea.PlotArea.Boxed = .CPGraph2DPlotArea.CPGraph2DPlotAreaFillStyle.Boxed()
                        End If
                    End If
                    If (Not .CPGraph2DHeader Is Nothing) Then
                        If (Not .CPGraph2DHeader.CPGraph2DStyle Is Nothing) Then
                            ' Same fallback-then-range pattern as the chart style block, applied
                            ' to the header.
                            With .CPGraph2DHeader.CPGraph2DStyle
                                c.Header.Style.BackColor = .BackColor1
                                c.Header.Style.BackColor2 = .BackColor2
                                c.Header.Style.Font = .Font
                                c.Header.Style.ForeColor = .ForeColor
                                c.Header.Style.Border.BorderStyle = BorderStyleEnum.None
                                If ((.BorderStyle >= 0) AndAlso (.BorderStyle <= 11)) Then

                                    c.Header.Style.Border.BorderStyle = .BorderStyle()

                                End If
                                c.Header.Style.Border.Color = .BorderColor
                                c.Header.Style.Border.Thickness = .BorderWidth
                                c.Header.Style.GradientStyle = GradientStyleEnum.None
                                If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                    c.Header.Style.GradientStyle = .Gradient()

                                End If
                                c.Header.Style.HatchStyle = -1
                                If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                    c.Header.Style.HatchStyle = .Hatch()

                                End If
                                c.Header.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If ((.Horizontal >= 0) AndAlso (.Horizontal <= 4)) Then

                                    c.Header.Style.HorizontalAlignment = .Horizontal()

                                End If
                                c.Header.Style.VerticalAlignment = AlignVertEnum.Center
                                If ((.Vertical >= 0) AndAlso (.Vertical <= 2)) Then

                                    c.Header.Style.VerticalAlignment = .Vertical()

                                End If
                                c.Header.Style.Rotation = RotationEnum.Rotate0
                                If ((.Rotation >= 0) AndAlso (.Rotation <= 3)) Then

                                    c.Header.Style.Rotation = .Rotation()

                                End If
                            End With
                        End If
                        If (Not .CPGraph2DHeader.CPGraph2DTitle Is Nothing) Then
                            With .CPGraph2DHeader.CPGraph2DTitle
                                ' A header whose title object is Enabled becomes visible,
                                ' overriding the base look that hid it.
                                c.Header.Visible = .Enabled()
                                ' Header compass codes 0 to 3 map to North, South, East and West;
                                ' any other code keeps East.
                                c.Header.Compass = CompassEnum.East
                                Select Case .Compass()
                                    Case 0
                                        c.Header.Compass = CompassEnum.North

                                    Case 1
                                        c.Header.Compass = CompassEnum.South

                                    Case 2
                                        c.Header.Compass = CompassEnum.East

                                    Case 3
                                        c.Header.Compass = CompassEnum.West

                                End Select
                                ' The title text is copied as is; an empty title with Enabled True
                                ' still shows an empty header.
                                c.Header.Text = .Title()
                            End With
                        End If
                    End If
                    ' The footer is handled exactly like the header: style block, then visibility,
                    ' compass and text from its title object.
                    If (Not .CPGraph2DFooter Is Nothing) Then
                        If (Not .CPGraph2DFooter.CPGraph2DStyle Is Nothing) Then
                            With .CPGraph2DFooter.CPGraph2DStyle
                                c.Footer.Style.BackColor = .BackColor1
                                c.Footer.Style.BackColor2 = .BackColor2
                                c.Footer.Style.Font = .Font
                                c.Footer.Style.ForeColor = .ForeColor
                                c.Footer.Style.Border.BorderStyle = BorderStyleEnum.None
                                If ((.BorderStyle >= 0) AndAlso (.BorderStyle <= 11)) Then

                                    c.Footer.Style.Border.BorderStyle = .BorderStyle()

                                End If
                                c.Footer.Style.Border.Color = .BorderColor
                                c.Footer.Style.Border.Thickness = .BorderWidth
                                c.Footer.Style.GradientStyle = GradientStyleEnum.None
                                If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                    c.Footer.Style.GradientStyle = .Gradient()

                                End If
                                c.Footer.Style.HatchStyle = -1
                                If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                    c.Footer.Style.HatchStyle = .Hatch()

                                End If
                                c.Footer.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If ((.Horizontal >= 0) AndAlso (.Horizontal <= 4)) Then

                                    c.Footer.Style.HorizontalAlignment = .Horizontal()

                                End If
                                c.Footer.Style.VerticalAlignment = AlignVertEnum.Center
                                If ((.Vertical >= 0) AndAlso (.Vertical <= 2)) Then

                                    c.Footer.Style.VerticalAlignment = .Vertical()

                                End If
                                c.Footer.Style.Rotation = RotationEnum.Rotate0
                                If ((.Rotation >= 0) AndAlso (.Rotation <= 3)) Then

                                    c.Footer.Style.Rotation = .Rotation()

                                End If
                            End With
                        End If
                        If (Not .CPGraph2DFooter.CPGraph2DTitle Is Nothing) Then
                            With .CPGraph2DFooter.CPGraph2DTitle
                                ' Footer visibility comes from Enabled, overriding the base look
                                ' that hid it.
                                c.Footer.Visible = .Enabled()
                                c.Footer.Compass = CompassEnum.East
                                Select Case .Compass()
                                    Case 0
                                        c.Footer.Compass = CompassEnum.North

                                    Case 1
                                        c.Footer.Compass = CompassEnum.South

                                    Case 2
                                        c.Footer.Compass = CompassEnum.East

                                    Case 3
                                        c.Footer.Compass = CompassEnum.West

                                End Select
                                c.Footer.Text = .Title()
                            End With
                        End If
                    End If
                    ' Only the default label style is set; no chart labels are created here.
                    If (Not .CPGraph2DChartLabel Is Nothing AndAlso Not .CPGraph2DChartLabel.CPGraph2DStyle Is Nothing) Then
                        With .CPGraph2DChartLabel.CPGraph2DStyle
                            c.ChartLabels.DefaultLabelStyle.BackColor = .BackColor1
                            c.ChartLabels.DefaultLabelStyle.BackColor2 = .BackColor2
                            c.ChartLabels.DefaultLabelStyle.Font = .Font
                            c.ChartLabels.DefaultLabelStyle.ForeColor = .ForeColor
                            c.ChartLabels.DefaultLabelStyle.Border.BorderStyle = BorderStyleEnum.None
                            If ((.BorderStyle >= 0) AndAlso (.BorderStyle <= 11)) Then

                                c.ChartLabels.DefaultLabelStyle.Border.BorderStyle = .BorderStyle()

                            End If
                            c.ChartLabels.DefaultLabelStyle.Border.Color = .BorderColor
                            c.ChartLabels.DefaultLabelStyle.Border.Thickness = .BorderWidth
                            c.ChartLabels.DefaultLabelStyle.GradientStyle = GradientStyleEnum.None
                            If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                c.ChartLabels.DefaultLabelStyle.GradientStyle = .Gradient()

                            End If
                            c.ChartLabels.DefaultLabelStyle.HatchStyle = -1
                            If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                c.ChartLabels.DefaultLabelStyle.HatchStyle = .Hatch()

                            End If
                            c.ChartLabels.DefaultLabelStyle.HorizontalAlignment = AlignHorzEnum.Near
                            If ((.Horizontal >= 0) AndAlso (.Horizontal <= 4)) Then

                                c.ChartLabels.DefaultLabelStyle.HorizontalAlignment = .Horizontal()

                            End If
                            c.ChartLabels.DefaultLabelStyle.VerticalAlignment = AlignVertEnum.Center
                            If ((.Vertical >= 0) AndAlso (.Vertical <= 2)) Then

                                c.ChartLabels.DefaultLabelStyle.VerticalAlignment = .Vertical()

                            End If
                            c.ChartLabels.DefaultLabelStyle.Rotation = RotationEnum.Rotate0
                            If ((.Rotation >= 0) AndAlso (.Rotation <= 3)) Then

                                c.ChartLabels.DefaultLabelStyle.Rotation = .Rotation()

                            End If
                        End With
                    End If
                    If (Not .CPGraph2DLegend Is Nothing) Then
                        If (Not .CPGraph2DLegend.CPGraph2DStyle Is Nothing) Then
                            ' Same fallback-then-range pattern as the chart style block, applied
                            ' to the legend.
                            With .CPGraph2DLegend.CPGraph2DStyle
                                c.Legend.Style.BackColor = .BackColor1
                                c.Legend.Style.BackColor2 = .BackColor2
                                c.Legend.Style.Font = .Font
                                c.Legend.Style.ForeColor = .ForeColor
                                c.Legend.Style.Border.BorderStyle = BorderStyleEnum.None
                                If ((.BorderStyle >= 0) AndAlso (.BorderStyle <= 11)) Then

                                    c.Legend.Style.Border.BorderStyle = .BorderStyle()

                                End If
                                c.Legend.Style.Border.Color = .BorderColor
                                c.Legend.Style.Border.Thickness = .BorderWidth
                                c.Legend.Style.GradientStyle = GradientStyleEnum.None
                                If ((.Gradient >= 0) AndAlso (.Gradient <= 10)) Then

                                    c.Legend.Style.GradientStyle = .Gradient()

                                End If
                                c.Legend.Style.HatchStyle = -1
                                If ((.Hatch >= -1) AndAlso (.Hatch <= 52)) Then

                                    c.Legend.Style.HatchStyle = .Hatch()

                                End If
                                c.Legend.Style.HorizontalAlignment = AlignHorzEnum.Near
                                If ((.Horizontal >= 0) AndAlso (.Horizontal <= 4)) Then

                                    c.Legend.Style.HorizontalAlignment = .Horizontal()

                                End If
                                c.Legend.Style.VerticalAlignment = AlignVertEnum.Center
                                If ((.Vertical >= 0) AndAlso (.Vertical <= 2)) Then

                                    c.Legend.Style.VerticalAlignment = .Vertical()

                                End If
                                c.Legend.Style.Rotation = RotationEnum.Rotate0
                                If ((.Rotation >= 0) AndAlso (.Rotation <= 3)) Then

                                    c.Legend.Style.Rotation = .Rotation()

                                End If
                            End With
                        End If
                        If (Not .CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing) Then
                            With .CPGraph2DLegend.CPGraph2DLegendProperty
                                ' Legend visibility and placement apply only when the legend
                                ' property object exists; compass codes 0 to 3 map as for the
                                ' header, with East as fallback.
                                c.Legend.Visible = .Enabled()
                                c.Legend.Compass = CompassEnum.East
                                Select Case .Compass()
                                    Case 0
                                        c.Legend.Compass = CompassEnum.North

                                    Case 1
                                        c.Legend.Compass = CompassEnum.South

                                    Case 2
                                        c.Legend.Compass = CompassEnum.East

                                    Case 3
                                        c.Legend.Compass = CompassEnum.West

                                End Select
                                ' Orientation codes 0 to 4 map to AutomaticVertical,
                                ' AutomaticHorizontal, Custom, Horizontal and Vertical; any other
                                ' code keeps AutomaticVertical.
                                c.Legend.Orientation = LegendOrientationEnum.AutomaticVertical
                                Select Case .Orientation()
                                    Case 0
                                        c.Legend.Orientation = LegendOrientationEnum.AutomaticVertical

                                    Case 1
                                        c.Legend.Orientation = LegendOrientationEnum.AutomaticHorizontal

                                    Case 2
                                        c.Legend.Orientation = LegendOrientationEnum.Custom

                                    Case 3
                                        c.Legend.Orientation = LegendOrientationEnum.Horizontal

                                    Case 4
                                        c.Legend.Orientation = LegendOrientationEnum.Vertical

                                End Select
                                c.Legend.Reversed = .Reversed()
                            End With
                        End If
                    End If
                    ' Only the first visual effects style is set. Its numeric values are copied
                    ' without range checks, with Angle and Rounding converted to Single.
                    If (Not .CPGraph2DVisualEffects Is Nothing) Then
                        c.VisualEffects.Styles(0).Enabled = .CPGraph2DVisualEffects.Enabled()
                        c.VisualEffects.Styles(0).Colors.Brightness = .CPGraph2DVisualEffects.Brightness()
                        c.VisualEffects.Styles(0).Colors.Saturation = .CPGraph2DVisualEffects.Saturation()
                        c.VisualEffects.Styles(0).Colors.HueShift = .CPGraph2DVisualEffects.HueShift()
                        c.VisualEffects.Styles(0).Angle = CSng(.CPGraph2DVisualEffects.Angle())
                        c.VisualEffects.Styles(0).Edge.Rounding = CSng(.CPGraph2DVisualEffects.Rounding())
                        c.VisualEffects.Styles(0).Edge.Width = .CPGraph2DVisualEffects.Width()
                        c.VisualEffects.Styles(0).Light.Focus = .CPGraph2DVisualEffects.Focus()
                        c.VisualEffects.Styles(0).Light.Intensity = .CPGraph2DVisualEffects.Intensity()
                        c.VisualEffects.Styles(0).Light.Scale = .CPGraph2DVisualEffects.Scale()
                        c.VisualEffects.Styles(0).Light.Shift = .CPGraph2DVisualEffects.Shift()
                        c.VisualEffects.Styles(0).Light.Size = .CPGraph2DVisualEffects.Size()
                        c.VisualEffects.Styles(0).Shadow.Offset = .CPGraph2DVisualEffects.Offset()
                        c.VisualEffects.Styles(0).Shadow.Transparency = .CPGraph2DVisualEffects.Transparency()
                        c.VisualEffects.Styles(0).Shadow.Soft = .CPGraph2DVisualEffects.Soft()
                        ' Light gradient codes 0 to 2 map to Center, Corner and Wide, and shape
                        ' codes 0 to 2 map to Circle, Hexagon and Square; other codes keep Center
                        ' and Circle.
                        c.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.Center
                        Select Case .CPGraph2DVisualEffects.Gradient()
                            Case 0
                                c.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.Center

                            Case 1
                                c.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.Corner

                            Case 2
                                c.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.Wide

                        End Select
                        c.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Circle
                        Select Case .CPGraph2DVisualEffects.Shape()
                            Case 0
                                c.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Circle

                            Case 1
                                c.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Hexagon

                            Case 2
                                c.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Square

                        End Select
                    End If
                End With
            End With
            ' The chart is serialized before disposal; the returned string is what callers store
            ' as SavedGraph or load into another chart.
            Dim savedChart As String = c.SaveChartToString()
            c.Dispose()
            Return savedChart

        End Function

        ''' <summary>
        ''' Shows the graph-settings dialog modally over paretForm. On OK it converts the chosen
        ''' setting to a chart string through InitializeC1GraphSettingsForMinigraph; on cancel it
        ''' returns Nothing. When the owner's Name is "FrmMiniGraphConfiguration", that form's
        ''' DaliSmoLoadali flag is set True after a successful choice.
        ''' </summary>
        Public Shared Function LoadSettings(ByVal paretForm As System.Windows.Forms.Form) As String

            Dim chosenSetting As Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting = Nothing
            Dim GraphSettingsDialog As New DialogLoadGraph2DSetting

            With GraphSettingsDialog
                ' Control state is initialised before ShowDialog so the dialog opens populated.
                .InitialiseControlState()
                .ShowDialog(paretForm)
                Dim cubeplayerform As FrmMiniGraphConfiguration
                If (.DialogOk()) Then

                    ' The chosen setting is read while the dialog is still alive, because the
                    ' dialog is disposed immediately afterwards.
                    chosenSetting = .CPGraph2DSetting()
                    ' The owner is recognised by its Name string, not by its type, before the
                    ' cast.
                    If paretForm IsNot Nothing AndAlso paretForm.Name = "FrmMiniGraphConfiguration" Then
                        cubeplayerform = CType(paretForm, FrmMiniGraphConfiguration)
                        cubeplayerform.DaliSmoLoadali = True
                    End If

                End If

                ' The dialog is detached from its owner and disposed on both the OK and cancel
                ' paths.
                paretForm.RemoveOwnedForm(GraphSettingsDialog)
                GraphSettingsDialog.Dispose()
                GraphSettingsDialog = Nothing

            End With
            ' Nothing tells the caller the dialog was cancelled; otherwise the conversion builds
            ' and disposes its own scratch chart.
            If chosenSetting Is Nothing Then
                Return Nothing
            Else
                Return InitializeC1GraphSettingsForMinigraph(chosenSetting)
            End If


        End Function

        ''' <summary>
        ''' Shows the colour-schema dialog modally over parentForm, using the same OK/cancel and
        ''' owner-flag handling as LoadSettings. On OK it returns the schema as "key=ARGB;" pairs:
        ''' PlotAreaColor, BackgroundColor, then data-point colours keyed by number up to 50. Cancel
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function LoadSchema(ByVal parentForm As System.Windows.Forms.Form) As String
            Dim st As String = Nothing

            Dim cgcs As Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema = Nothing

            Dim GraphSettingsDialog As New DialogLoadGraphSchema
            Dim cubeplayerform As FrmMiniGraphConfiguration
            With GraphSettingsDialog
                ' The dialog is initialised with Nothing before it is shown.
                .InitialiseControlState(Nothing)
                .ShowDialog(parentForm)

                If (.DialogOk()) Then

                    ' The schema is read before the dialog is disposed below.
                    cgcs = .QueryGraphColorSchema()
                    If parentForm IsNot Nothing AndAlso parentForm.Name = "FrmMiniGraphConfiguration" Then
                        cubeplayerform = CType(parentForm, FrmMiniGraphConfiguration)
                        cubeplayerform.DaliSmoLoadali = True
                    End If
                End If

                ' Detach and dispose run whether or not the user pressed OK.
                parentForm.RemoveOwnedForm(GraphSettingsDialog)
                GraphSettingsDialog.Dispose()
                GraphSettingsDialog = Nothing

            End With
            ' Nothing signals cancel; an empty string is never returned, because the first entry
            ' is always appended.
            If (cgcs Is Nothing) Then
                Return Nothing
            Else
                ' Each entry is "key=value;" with the colour as a signed ARGB integer. For example
                ' an opaque red plot area gives "PlotAreaColor=-65536;". The string ends with a
                ' semicolon, so splitting on ';' yields a trailing empty element.
                st = String.Empty
                st &= String.Format("PlotAreaColor={0};", cgcs.PlotAreaColor.ToArgb())
                st &= String.Format("BackgroundColor={0};", cgcs.BackgroundColor.ToArgb())
                ' Data-point keys are bare numbers, so a reader must tell them apart from the two
                ' named entries by key rather than by position.
                st &= String.Format("1={0};", cgcs.DataPoint1Color.ToArgb())
                st &= String.Format("2={0};", cgcs.DataPoint2Color.ToArgb())
                st &= String.Format("3={0};", cgcs.DataPoint3Color.ToArgb())
                st &= String.Format("4={0};", cgcs.DataPoint4Color.ToArgb())
                st &= String.Format("5={0};", cgcs.DataPoint5Color.ToArgb())
                st &= String.Format("6={0};", cgcs.DataPoint6Color.ToArgb())
                st &= String.Format("7={0};", cgcs.DataPoint7Color.ToArgb())
                st &= String.Format("8={0};", cgcs.DataPoint8Color.ToArgb())
                st &= String.Format("9={0};", cgcs.DataPoint9Color.ToArgb())
                st &= String.Format("10={0};", cgcs.DataPoint10Color.ToArgb())
                st &= String.Format("11={0};", cgcs.DataPoint11Color.ToArgb())
                st &= String.Format("12={0};", cgcs.DataPoint12Color.ToArgb())
                st &= String.Format("13={0};", cgcs.DataPoint13Color.ToArgb())
                st &= String.Format("14={0};", cgcs.DataPoint14Color.ToArgb())
                st &= String.Format("15={0};", cgcs.DataPoint15Color.ToArgb())
                st &= String.Format("16={0};", cgcs.DataPoint16Color.ToArgb())
                st &= String.Format("17={0};", cgcs.DataPoint17Color.ToArgb())
                st &= String.Format("18={0};", cgcs.DataPoint18Color.ToArgb())
                st &= String.Format("19={0};", cgcs.DataPoint19Color.ToArgb())
                st &= String.Format("20={0};", cgcs.DataPoint20Color.ToArgb())
                st &= String.Format("21={0};", cgcs.DataPoint21Color.ToArgb())
                st &= String.Format("22={0};", cgcs.DataPoint22Color.ToArgb())
                st &= String.Format("23={0};", cgcs.DataPoint23Color.ToArgb())
                st &= String.Format("24={0};", cgcs.DataPoint24Color.ToArgb())
                st &= String.Format("25={0};", cgcs.DataPoint25Color.ToArgb())
                st &= String.Format("26={0};", cgcs.DataPoint26Color.ToArgb())
                st &= String.Format("27={0};", cgcs.DataPoint27Color.ToArgb())
                st &= String.Format("28={0};", cgcs.DataPoint28Color.ToArgb())
                st &= String.Format("29={0};", cgcs.DataPoint29Color.ToArgb())
                st &= String.Format("30={0};", cgcs.DataPoint30Color.ToArgb())
                st &= String.Format("31={0};", cgcs.DataPoint31Color.ToArgb())
                st &= String.Format("32={0};", cgcs.DataPoint32Color.ToArgb())
                st &= String.Format("33={0};", cgcs.DataPoint33Color.ToArgb())
                st &= String.Format("34={0};", cgcs.DataPoint34Color.ToArgb())
                st &= String.Format("35={0};", cgcs.DataPoint35Color.ToArgb())
                st &= String.Format("36={0};", cgcs.DataPoint36Color.ToArgb())
                st &= String.Format("37={0};", cgcs.DataPoint37Color.ToArgb())
                st &= String.Format("38={0};", cgcs.DataPoint38Color.ToArgb())
                st &= String.Format("39={0};", cgcs.DataPoint39Color.ToArgb())
                st &= String.Format("40={0};", cgcs.DataPoint40Color.ToArgb())
                st &= String.Format("41={0};", cgcs.DataPoint41Color.ToArgb())
                st &= String.Format("42={0};", cgcs.DataPoint42Color.ToArgb())
                st &= String.Format("43={0};", cgcs.DataPoint43Color.ToArgb())
                st &= String.Format("44={0};", cgcs.DataPoint44Color.ToArgb())
                st &= String.Format("45={0};", cgcs.DataPoint45Color.ToArgb())
                st &= String.Format("46={0};", cgcs.DataPoint46Color.ToArgb())
                st &= String.Format("47={0};", cgcs.DataPoint47Color.ToArgb())
                st &= String.Format("48={0};", cgcs.DataPoint48Color.ToArgb())
                st &= String.Format("49={0};", cgcs.DataPoint49Color.ToArgb())
                st &= String.Format("40={0};", cgcs.DataPoint40Color.ToArgb())
                st &= String.Format("41={0};", cgcs.DataPoint41Color.ToArgb())
                st &= String.Format("42={0};", cgcs.DataPoint42Color.ToArgb())
                st &= String.Format("43={0};", cgcs.DataPoint43Color.ToArgb())
                st &= String.Format("44={0};", cgcs.DataPoint44Color.ToArgb())
                st &= String.Format("45={0};", cgcs.DataPoint45Color.ToArgb())
                st &= String.Format("46={0};", cgcs.DataPoint46Color.ToArgb())
                st &= String.Format("47={0};", cgcs.DataPoint47Color.ToArgb())
                st &= String.Format("48={0};", cgcs.DataPoint48Color.ToArgb())
                st &= String.Format("49={0};", cgcs.DataPoint49Color.ToArgb())
                st &= String.Format("50={0};", cgcs.DataPoint50Color.ToArgb())

                Return st

            End If

        End Function


    End Class
End Namespace
