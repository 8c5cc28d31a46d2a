' Styles the data series of a C1 2D chart and lays out its X axis, working on the chart control
' held by mvarIQueryGraph2DStyle. PrepareStylesForGraph handles one series of the first chart
' group per call, chosen by its index. It sets the line pattern and thickness, the pie offset, and
' point symbols for some chart types. It also gives the series a color from a 50-slot cycle and
' takes its legend label and tag from LegendLabels. SetAxisXForGraph places the data points at
' whole-number X positions 1 through mvarDataPoints and, when enabled, names each position from
' DataLabels; for Pareto charts the names are reordered through the first series' Y3 values. Both
' methods index ChartGroups(0), so the chart must already hold that group and its series, with Y3
' filled for Pareto charts, before either is called.
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Graph
Imports C1.Win.C1Chart

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

        ''' <summary>
        ''' Styles only the series at position MyIndex in the first chart group, so a caller that
        ''' wants every series styled calls this once per index. The color slot is MyIndex Mod 50
        ''' plus one, so colors repeat every 50 series: index 0 gives slot 1, index 49 gives slot 50
        ''' and index 50 wraps back to slot 1. The whole body is inside a Try with an empty Catch.
        ''' Any exception ends the method with no error reported, and the series may be left only
        ''' partly styled.
        ''' </summary>
        Friend Sub PrepareStylesForGraph(ByVal MyIndex As Integer)
            Try
                ' FirstGraph starts equal to MyIndex and is the index used into LegendLabels, so
                ' series N receives legend entry N.
                Dim FirstGraph As Integer = MyIndex
                ' For a non-negative index, Mod 50 yields 0 to 49, and the increment below turns
                ' that into the 1-based slot used by both Select Case blocks.
                Dim GoldenLady As Integer = MyIndex Mod 50
                ' The chart must already have at least one chart group. With an empty series list
                ' there is nothing to style, so the method returns before indexing the series list.
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count <= 0 Then Exit Sub

                Dim ActiveDataSerie As C1.Win.C1Chart.ChartDataSeries = Nothing
                ' The series is taken only when the entry at MyIndex is not Nothing; otherwise
                ' ActiveDataSerie stays Nothing. An index at or past the list's Count is not
                ' checked here, and whatever the collection throws for it is absorbed by the
                ' Catch.
                If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(MyIndex) Is Nothing) Then ActiveDataSerie = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(MyIndex)
                ' Everything below works on ActiveDataSerie, so a Nothing entry means no colors,
                ' symbols or legend text are changed for this index.
                If Not (ActiveDataSerie Is Nothing) Then
                    'presetam culorile
                    GoldenLady += 1
                    ' The slot must stay within 1 to 50, the range both Select Case blocks cover.
                    ' A value outside it would match no Case and leave the series colors as they
                    ' were.
                    If GoldenLady > 50 Then
                        GoldenLady = 1
                    End If
                    ' Only the chart type of the first group is examined. A pie chart gets the
                    ' series Offset reset to 0, while every other chart type keeps whatever Offset
                    ' the series already had.
                    If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie Then
                        ActiveDataSerie.Offset = 0
                    End If

                    '27.04.2012
                    'solicitare: afisati liniile din grafic cu pattern "normal"
                    ActiveDataSerie.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                    ' Every series gets a solid line one unit thick whatever the chart type,
                    ' replacing any pattern or thickness set on it earlier.
                    ActiveDataSerie.LineStyle.Thickness = 1
                    ' Symbols are forced to small dots of size 2 only for XYPlot, Polar, Radar and
                    ' Candle. The empty Case Else leaves bar, pie and every other type with their
                    ' existing symbol style.
                    Select Case Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType
                        Case C1.Win.C1Chart.Chart2DTypeEnum.XYPlot, C1.Win.C1Chart.Chart2DTypeEnum.Polar, C1.Win.C1Chart.Chart2DTypeEnum.Radar, C1.Win.C1Chart.Chart2DTypeEnum.Candle
                            ' Shape and size are set together here, so these four types always end
                            ' up with the same dot regardless of the symbol style they had before.
                            ActiveDataSerie.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
                            ActiveDataSerie.SymbolStyle.Size = 2
                        Case Else
                    End Select

                    ' When a color schema is attached, slot N takes DataPointNColor from it;
                    ' otherwise the fixed table in the Else branch is used. In both branches the
                    ' line and the symbol get the same color, so markers match their line.
                    If Not (Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing) Then
                        ' The slot maps one-to-one onto the schema's numbered properties; for
                        ' example, MyIndex 52 gives 52 Mod 50 = 2, plus one is slot 3, which
                        ' selects DataPoint3Color.
                        Select Case GoldenLady
                            Case 1
                                ' The schema color is read at call time and assigned as a Color
                                ' value, so a later change to the schema does not recolor this
                                ' series until this method runs again for it.
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
                            Case 2
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
                            Case 3
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint3Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint3Color
                            Case 4
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint4Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint4Color
                            Case 5
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint5Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint5Color
                            Case 6
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint6Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint6Color
                            Case 7
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint7Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint7Color
                            Case 8
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint8Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint8Color
                            Case 9
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint9Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint9Color
                            Case 10
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint10Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint10Color
                            Case 11
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint11Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint11Color
                            Case 12
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint12Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint12Color
                            Case 13
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint13Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint13Color
                            Case 14
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint14Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint14Color
                            Case 15
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint15Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint15Color
                            Case 16
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint16Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint16Color
                            Case 17
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint17Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint17Color
                            Case 18
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint18Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint18Color
                            Case 19
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint19Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint19Color
                            Case 20
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint20Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint20Color
                            Case 21
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint21Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint21Color
                            Case 22
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint22Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint22Color
                            Case 23
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint23Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint23Color
                            Case 24
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint24Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint24Color
                            Case 25
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint25Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint25Color
                            Case 26
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint26Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint26Color
                            Case 27
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint27Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint27Color
                            Case 28
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint28Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint28Color
                            Case 29
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint29Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint29Color
                            Case 30
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint30Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint30Color
                            Case 31
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint31Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint31Color
                            Case 32
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint32Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint32Color
                            Case 33
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint33Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint33Color
                            Case 34
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint34Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint34Color
                            Case 35
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint35Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint35Color
                            Case 36
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint36Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint36Color
                            Case 37
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint37Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint37Color
                            Case 38
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint38Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint38Color
                            Case 39
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint39Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint39Color
                            Case 40
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint40Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint40Color
                            Case 41
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint41Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint41Color
                            Case 42
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint42Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint42Color
                            Case 43
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint43Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint43Color
                            Case 44
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint44Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint44Color
                            Case 45
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint45Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint45Color
                            Case 46
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint46Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint46Color
                            Case 47
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint47Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint47Color
                            Case 48
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint48Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint48Color
                            Case 49
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint49Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint49Color
                            ' Slot 50 is reached for MyIndex 49, 99, 149 and so on; the next index
                            ' after each of these starts again at DataPoint1Color.
                            Case 50
                                ActiveDataSerie.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint50Color
                                ActiveDataSerie.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint50Color
                        End Select

                    Else

                        ' Fallback palette used when no schema is attached. Each slot passes a
                        ' fixed integer to ColorTranslator.FromOle, which reads it as an OLE color
                        ' value, not as an ARGB value. Replacing a color here therefore means
                        ' supplying a new OLE integer, not a Color.ToArgb result.
                        Select Case GoldenLady

                            ' Uses the same slot numbering as the schema branch, so this case
                            ' colors the series at index 0, 50, 100 and so on.
                            Case 1
                                ' Each case converts its integer separately for the line and for
                                ' the symbol, so the two calls have to be edited together to keep
                                ' the marker and line colors matched.
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
                            Case 2
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
                            Case 3
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(242)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(242)
                            Case 4
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(8947967)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(8947967)
                            Case 5
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(16751615)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(16751615)
                            Case 6
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(16734719)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(16734719)
                            Case 7
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(13959381)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(13959381)
                            Case 8
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(10420383)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(10420383)
                            Case 9
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(3037952)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(3037952)
                            Case 10
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(5283584)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(5283584)
                            Case 11
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(8716041)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(8716041)
                            Case 12
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(13303701)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(13303701)
                            Case 13
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(11206655)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(11206655)
                            Case 14
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(6488063)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(6488063)
                            Case 15
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(56797)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(56797)
                            Case 16
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(35980)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(35980)
                            Case 17
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(17028)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(17028)
                            Case 18
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(28895)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(28895)
                            Case 19
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(3381759)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(3381759)
                            Case 20
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(10801663)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(10801663)
                            Case 21
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(12058551)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(12058551)
                            Case 22
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(5898073)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(5898073)
                            Case 23
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(50176)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(50176)
                            Case 24
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(32000)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(32000)
                            Case 25
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(4671267)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(4671267)
                            Case 26
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(8421440)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(8421440)
                            Case 27
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(12303223)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(12303223)
                            Case 28
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(14277043)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(14277043)
                            Case 29
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(13816530)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(13816530)
                            Case 30
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(11579568)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(11579568)
                            Case 31
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(8224125)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(8224125)
                            Case 32
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(4868682)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(4868682)
                            Case 33
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(2576464)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(2576464)
                            Case 34
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(4227200)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(4227200)
                            Case 35
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(5548457)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(5548457)
                            Case 36
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(9554120)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(9554120)
                            Case 37
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(9934847)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(9934847)
                            Case 38
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(5329407)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(5329407)
                            Case 39
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(855551)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(855551)
                            Case 40
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(159)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(159)
                            Case 41
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(1)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(1)
                            Case 42
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(3355443)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(3355443)
                            Case 43
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(7237230)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(7237230)
                            Case 44
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(11382189)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(11382189)
                            Case 45
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(12713860)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(12713860)
                            Case 46
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(16776960)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(16776960)
                            Case 47
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(11776768)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(11776768)
                            Case 48
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(8684544)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(8684544)
                            Case 49
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(52942)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(52942)
                            ' There are exactly 50 cases here, matching the Mod 50 cycle. A case
                            ' added beyond 50 would never be reached unless the modulus and the
                            ' wrap limit above change with it.
                            Case 50
                                ActiveDataSerie.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(6029311)
                                ActiveDataSerie.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(6029311)
                        End Select

                    End If

                    ' Legend text is assigned only when LegendLabels has an entry at this index; a
                    ' series past the end of LegendLabels keeps its existing label and tag.
                    If FirstGraph < Me.LegendLabels.Count Then
                        ' Label receives the entry's Value for display, while Tag below stores the
                        ' whole LegendLabels item, so the item itself can be read back from the
                        ' series.
                        ActiveDataSerie.Label = Me.LegendLabels.Item(FirstGraph).Value
                        ActiveDataSerie.Tag = Me.LegendLabels.Item(FirstGraph)
                    End If

                    FirstGraph += 1

                End If

            Catch ex As System.Exception
            End Try
        End Sub


        ''' <summary>
        ''' Sets up the X axis for mvarDataPoints category positions numbered from 1, and optionally
        ''' writes one text label per position. Unlike PrepareStylesForGraph this method has no Try.
        ''' An exception here reaches the caller, for instance one raised when a Pareto Y3 value
        ''' does not point into DataLabels.
        ''' </summary>
        Friend Sub SetAxisXForGraph()
            ' All settings go to ChartArea.AxisX of the same chart control whose first chart group
            ' PrepareStylesForGraph styles. They depend on mvarDataPoints, DataLabels, IsPareto
            ' and ShowLabelsX at the moment of the call.
            With Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX
                ' With the ValueLabels method the axis annotates from the ValueLabels collection
                ' that is rebuilt below, not with generated numbers.
                .AnnoMethod = AnnotationMethodEnum.ValueLabels
                ' The automatic scaling flags are written first and the explicit Min and Max
                ' follow further down, so those bounds are the last values assigned to the range.
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True
                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.None
                .OnTop = False
                ' Labels from any earlier call are removed before new ones are added. A repeated
                ' call after the data changes therefore rebuilds the labels instead of adding to
                ' the old set.
                .ValueLabels.Clear()

                ' Data points sit at x = 1 to mvarDataPoints, so with more than one point the
                ' range adds half a unit on each side. For example, 5 points give Min 0.5 and Max
                ' 5.5, keeping the first and last points off the axis edges.
                If Me.mvarDataPoints > 1 Then
                    .Max = Me.mvarDataPoints + 0.5
                    .Min = 0.5
                Else
                    ' With one point or none, a full unit of margin is used instead. One point
                    ' gives 0 to 2 with the point centred at 1, and zero points give 0 to 1.
                    .Max = Me.mvarDataPoints + 1
                    .Min = 0
                End If

                ' Labels are written only when DataLabels exists and ShowLabelsX is True.
                ' Otherwise the ValueLabels collection stays empty after the Clear above, and the
                ' annotation rotation is not touched.
                If Not (Me.DataLabels Is Nothing) AndAlso Me.mvarIQueryGraph2DStyle.ShowLabelsX = True Then
                    ' For a Pareto chart the label for each position is looked up through the
                    ' first series' Y3 values instead of being taken directly by position.
                    If Me.IsPareto Then
                        Dim newValueLabel As C1.Win.C1Chart.ValueLabel

                        ' The loop covers every data point, but a label is added only while index
                        ' is below DataLabels.Count. Surplus points get no text, and surplus
                        ' entries in DataLabels are ignored.
                        For index As Integer = 0 To Me.mvarDataPoints - 1
                            If index < Me.DataLabels.Count Then
                                ' AddNewLabel returns a label already belonging to the axis's
                                ' ValueLabels collection, so only its position and text are set
                                ' afterwards.
                                newValueLabel = .ValueLabels.AddNewLabel()
                                ' The label position index + 1 matches the 1-based point positions
                                ' that the Min and Max above were built around.
                                newValueLabel.NumericValue = index + 1
                                ' The Y3 value of the first series is converted with CInt and used
                                ' as a 1-based index into DataLabels. For example, if Y3(0) is 3,
                                ' position 1 shows DataLabels(2). CInt rounds a fractional value
                                ' to the nearest whole number. A result of 0 or one greater than
                                ' DataLabels.Count lands outside DataLabels and throws.
                                newValueLabel.Text = DataLabels(CInt(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).Y3(index)) - 1).Value
                            End If
                        Next

                    Else
                        Dim newValueLabel As C1.Win.C1Chart.ValueLabel

                        ' Same bounds as the Pareto loop: positions run 1 to mvarDataPoints, and
                        ' only the first DataLabels.Count of them receive text.
                        For index As Integer = 0 To Me.mvarDataPoints - 1
                            If index < Me.DataLabels.Count Then
                                newValueLabel = .ValueLabels.AddNewLabel()
                                newValueLabel.NumericValue = index + 1
                                ' Without Pareto ordering, position index + 1 shows
                                ' DataLabels(index): position 1 shows the first entry, position 2
                                ' the second, and so on.
                                newValueLabel.Text = DataLabels(index).Value
                            End If
                        Next

                    End If

                    ' The 45-degree rotation is applied only when labels were written; with labels
                    ' hidden, the rotation keeps whatever value it had.
                    .AnnotationRotation = 45
                End If

                ' The scroll bar is fully configured but left hidden by Visible = False below. Its
                ' range of 0 to mvarDataPoints + 1 covers the widest axis range set above,
                ' including the 0 to 2 case for a single point.
                .ScrollBar.Alignment = System.Drawing.StringAlignment.Center
                .ScrollBar.Appearance = ScrollBarAppearanceEnum.SizeBar
                .ScrollBar.Buttons = AxisScrollBarButtonFlags.ButtonAll
                .ScrollBar.Max = Me.mvarDataPoints + 1
                .ScrollBar.Min = 0
                .ScrollBar.Scale = 1
                .ScrollBar.Size = 10
                .ScrollBar.Step = 0.1
                ' Value 0 places the scroll position at the very start of the 0 to mvarDataPoints
                ' + 1 range.
                .ScrollBar.Value = 0
                ' The bar stays hidden; every other scroll bar property is already set above, so
                ' only this flag differs between a hidden and a shown bar.
                .ScrollBar.Visible = False

            End With
        End Sub


    End Class

End Namespace
