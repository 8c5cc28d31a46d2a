' Sets line, symbol and colour styles, legend labels and tags on the series of the chart control
' held by mvarIQueryGraph2DStyle, for three graph layouts: columns shown as one point, a waterfall
' and a pair of measures. The column styler hands off to the waterfall styler when IsWatterFalls
' is set. The pair styler first tries SetStylesForGraph or SetStylesForGraph_MeasureAsLabel before
' doing its own work. Each styler walks chart group 0 and sometimes group 1, counting series in a
' running counter that goes back to 1 after 50. Only positions 1 and 2 of each cycle get their own
' colour and shape, taken from QueryGraphColorSchema when it is set and from fixed OLE colour
' values otherwise. Any exception stops styling at the failing series and is swallowed.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1Chart
Imports GarroTix.Orion
Imports GarroTixInteropAdomdSolution.GarroTix.AdomdInterop.DimensionSource
Imports GarroTix.Orion.SPGraphs


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
	Inherits BaseObject

	''' <summary>
	''' Styles every series of chart group 0 and gives each one GraphName as both legend label and
	''' tag, so all series share one legend text.
	''' </summary>
	Private Sub SetStylesForGraph_ColumnsAsOnePoint()

		' The waterfall needs its own labels and a second chart group, so this method does none of
		' its own styling in that case.
		If IsWatterFalls Then
			SetStylesForGraph_WatterFall()
			Exit Sub
		End If

		Dim i As Integer = 0
		Dim CountOnActualPage As Integer = 0
		Try
			If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
				For Each cds As C1.Win.C1Chart.ChartDataSeries In mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList
					CountOnActualPage += 1
					' The counter cycles 1..50, so the 51st series counts as 1 again and gets the
					' first colour. Series at counts 3 to 50 keep whatever colour they already
					' had.
					If CountOnActualPage > 50 Then
						CountOnActualPage = 1
					End If

					' A zero offset places bar series directly on their category rather than
					' shifted beside each other.
					If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar Then
						cds.Offset = 0
					End If

					cds.LineStyle.Pattern = LinePatternEnum.Solid
					cds.LineStyle.Thickness = 1
					' For chart type codes 0, 4, 5 and 9 the shape defaults to Dot. For counts 1
					' and 2, the colour block below then sets the shape again.
					Select Case CInt(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType)
						Case 0, 4, 5, 9
							cds.SymbolStyle.Shape = SymbolShapeEnum.Dot
					End Select

					' Schema colours win when a schema is attached. Without one, the fixed OLE
					' colour values below give the same first and second series a consistent look.
					If mvarIQueryGraph2DStyle.QueryGraphColorSchema IsNot Nothing Then
						Select Case CountOnActualPage

							Case 1
								cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

							Case 2
								cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								cds.SymbolStyle.Shape = SymbolShapeEnum.Box
						End Select
					Else
						Select Case CountOnActualPage
							Case 1
								cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
								cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
								cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

							Case 2
								cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
								cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
								cds.SymbolStyle.Shape = SymbolShapeEnum.Box
						End Select
					End If
					cds.Label = GraphName
					cds.Tag = GraphName
					i += 1
				Next
			End If


		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Styles the two chart groups of a waterfall. Group 0 series get the localized start, trend
	''' and end labels by position, and group 1 series get GraphName.
	''' </summary>
	Private Sub SetStylesForGraph_WatterFall()
		Dim i As Integer = 0
		Dim CountOnActualPage As Integer = 0
		Try
			' Only group 0 is checked here. Group 1 is checked separately below, so an empty group
			' 0 still lets group 1 be styled.
			If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
				For Each cds As C1.Win.C1Chart.ChartDataSeries In mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList
					CountOnActualPage += 1
					If CountOnActualPage > 50 Then
						CountOnActualPage = 1
					End If

					If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar Then
						cds.Offset = 0
					End If

					cds.LineStyle.Pattern = LinePatternEnum.Solid
					cds.LineStyle.Thickness = 1
					Select Case CInt(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType)
						Case 0, 4, 5, 9
							cds.SymbolStyle.Shape = SymbolShapeEnum.Dot
					End Select

					If mvarIQueryGraph2DStyle.QueryGraphColorSchema IsNot Nothing Then
						Select Case CountOnActualPage

							Case 1
								cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

							Case 2
								cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								cds.SymbolStyle.Shape = SymbolShapeEnum.Box
						End Select
					Else
						Select Case CountOnActualPage
							Case 1
								cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
								cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
								cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

							Case 2
								cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
								cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
								cds.SymbolStyle.Shape = SymbolShapeEnum.Box
						End Select
					End If

					' The position i picks the label: 0 is start, 2 positive trend, 3 negative
					' trend and 4 end. Series at index 1 or above 4 keep their existing label and
					' tag. Tags hold fixed English text while labels come from the localization
					' resources.
					If i = 0 Then
						cds.Label = Global.GarroTix.My.Resources.CubePlayerLocalization.Z0075_START_VALUE
						cds.Tag = "Start value"
					ElseIf i = 2 Then
						cds.Label = Global.GarroTix.My.Resources.CubePlayerLocalization.Z0075_POSITIVE_TREND
						cds.Tag = "Positive trend"
					ElseIf i = 3 Then
						cds.Label = Global.GarroTix.My.Resources.CubePlayerLocalization.Z0075_NEGATIVE_TREND
						cds.Tag = "Negative trend"
					ElseIf i = 4 Then
						cds.Label = Global.GarroTix.My.Resources.CubePlayerLocalization.Z0075_END_VALUE
						cds.Tag = "End value"
					End If



					i += 1
				Next
			End If
			' CountOnActualPage and i carry on from group 0 rather than restarting. For example,
			' if group 0 holds five series, the first group 1 series is counted as 6 and gets no
			' colour from the cases below.
			If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Count > 0 Then
				For Each cds As C1.Win.C1Chart.ChartDataSeries In mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList
					CountOnActualPage += 1
					If CountOnActualPage > 50 Then
						CountOnActualPage = 1
					End If

					If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartType = Chart2DTypeEnum.Bar Then
						cds.Offset = 0
					End If

					cds.LineStyle.Pattern = LinePatternEnum.Solid
					cds.LineStyle.Thickness = 1
					Select Case CInt(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartType)
						Case 0, 4, 5, 9
							cds.SymbolStyle.Shape = SymbolShapeEnum.Dot
					End Select

					If mvarIQueryGraph2DStyle.QueryGraphColorSchema IsNot Nothing Then
						Select Case CountOnActualPage

							Case 1
								cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

							Case 2
								cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								cds.SymbolStyle.Shape = SymbolShapeEnum.Box
						End Select
					Else
						Select Case CountOnActualPage
							Case 1
								cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
								cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
								cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

							Case 2
								cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
								cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
								cds.SymbolStyle.Shape = SymbolShapeEnum.Box
						End Select
					End If
					cds.Label = GraphName
					cds.Tag = GraphName
					i += 1
				Next
			End If


		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Styles a graph that plots two measures, with measure 1 in chart group 0 and measure 2 in
	''' chart group 1. Scatter and measure-as-label graphs are delegated to their own stylers.
	''' </summary>
	Private Sub SetStylesForGraph_PairMeasure()
		If IsItScatter Then
			SetStylesForGraph()
		Else
			If IsMeasureAsLabel Then
				SetStylesForGraph_MeasureAsLabel()
			Else
				Dim i As Integer = 0
				Dim CountOnActualPage As Integer = 0
				' Searches the members for the one whose GraphUniqueName, wrapped as a measure
				' name, matches Measure1UniqueName ignoring case. For example, GraphUniqueName
				' Sales becomes [MEASURES].[SALES] and matches [Measures].[Sales].
				Dim qgmItem As QueryGraph2DAllMember = Nothing
				'find graph member which one uses measure1

				For Each qgmItem In QueryGraphSviMemberiKojeImam
					If "[MEASURES].[" & qgmItem.GraphUniqueName.ToUpper() & "]" = Measure1UniqueName.ToUpper() Then
						Exit For
					End If
				Next

				Try
					' Only group 0 is checked before both groups 0 and 1 are iterated, so the
					' chart is expected to hold at least two chart groups here.
					If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
						Dim ij As Integer = 0
						Do While ij <= 1
							For Each cds As C1.Win.C1Chart.ChartDataSeries In mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(ij).ChartData.SeriesList
								' The counter spans both groups. If group 0 has one series, the
								' first group 1 series is counted as 2 and takes the second colour
								' and the Box shape.
								CountOnActualPage += 1
								If CountOnActualPage > 50 Then
									CountOnActualPage = 1
								End If

								If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(ij).ChartType = Chart2DTypeEnum.Bar Then
									cds.Offset = 0
								End If

								cds.LineStyle.Pattern = LinePatternEnum.Solid
								cds.LineStyle.Thickness = 1
								Select Case CInt(mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(ij).ChartType)
									Case 0, 4, 5, 9
										cds.SymbolStyle.Shape = SymbolShapeEnum.Dot
								End Select

								If mvarIQueryGraph2DStyle.QueryGraphColorSchema IsNot Nothing Then
									Select Case CountOnActualPage

										Case 1
											cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
											cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
											cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

										Case 2
											cds.LineStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
											cds.SymbolStyle.Color = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
											cds.SymbolStyle.Shape = SymbolShapeEnum.Box
									End Select
								Else
									Select Case CountOnActualPage
										Case 1
											cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
											cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(128)
											cds.SymbolStyle.Shape = SymbolShapeEnum.Dot

										Case 2
											cds.LineStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
											cds.SymbolStyle.Color = System.Drawing.ColorTranslator.FromOle(166)
											cds.SymbolStyle.Shape = SymbolShapeEnum.Box
									End Select
								End If

								If ij = 0 Then

									' With separate points, each group 0 series takes the member's
									' legend label at its own running position i as label. Its tag
									' is still the member's legend entry at Measure1index itself,
									' not that entry's Value.
									If Me.MeasurePairSeparatePoints AndAlso qgmItem IsNot Nothing Then
										cds.Label = qgmItem.LegendLabels(i).Value
										cds.Tag = qgmItem.LegendLabels(Me.Measure1index)
									Else

										' Without separate points or any graph member, every group 0 series shares the
										' single measure 1 legend label.
										cds.Label = Me.LegendLabels(Me.Measure1index).Value
										cds.Tag = Me.LegendLabels(Me.Measure1index)

									End If
								ElseIf ij = 1 Then
									' Every group 1 series shares the measure 2 legend entry, with
									' its Value as label and the entry itself as tag.
									cds.Label = Me.LegendLabels(Me.Measure2index).Value
									cds.Tag = Me.LegendLabels(Me.Measure2index)
								End If

								' i keeps counting into group 1, but only group 0 reads it, for
								' the per-series label lookup.
								i += 1
							Next
							ij += 1
						Loop

					End If


				Catch ex As Exception

				End Try
			End If
		End If
	End Sub

End Class
End Namespace
