' Handles the 2D graph trend menu command. It works out which kind of query window is active and
' shows the trend dialog, filled in from that window's stored table style and result. If the user
' confirms, it writes the chosen forecast type, period count and average/min/max/stacked flags
' back into the style, the query result and every graph all-member, then asks the graph source to
' redraw its trends with the same values. SetGraph2DSettings(False) runs before this work and
' SetGraph2DSettings(True) on each normal way out, so the two calls bracket the dialog. Five
' window types are handled by near-identical branches that differ in the result object they use
' and in the order of the stacking steps.
Imports C1.Win.C1Chart
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.CubePlayer.Viewer
	Partial Public Class FormMain
		Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

		''' <summary>
		''' Click handler for the trend menu entry. It returns before showing any dialog when no
		''' document is active or the document's form has no Tag. Inside a branch, a missing graph
		''' source or selected measure skips the dialog and the trend reset, leaving only the final
		''' SetGraph2DSettings(True).
		''' </summary>
		Friend Sub OnMenuGraph2Trends(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuGraph2DTrend.Click
			' ITD is a Decimal because it is filled from NUDIndex.Value and stored as-is in the
			' table style; the result objects, all-members and ResetGraphTrends receive it
			' converted with Convert.ToInt32.
			Dim ITD As Decimal = 0
			Dim TType As String = ""
			' These working copies keep their initial values (no trends, zero periods, all flags
			' False) unless the dialog is confirmed, and they are what ResetGraphTrends receives
			' in every branch.
			Dim DoWeHaveTrends As Boolean = False
			Dim DoWeHaveAverage As Boolean = False
			Dim DoWeHaveMin As Boolean = False
			Dim DoWeHaveMax As Boolean = False
			' IfStacked follows the dialog's IfStackedUseOnePoint choice, except when trends are
			' on for a bar graph whose style shows stacked bars, where it is forced True.
			Dim IfStacked As Boolean = False

			' Both guards return before SetGraph2DSettings(False) runs, so these early exits need
			' no matching SetGraph2DSettings(True).
			If Not Me.DockingManager.ActiveDocument Is Nothing Then
				' A non-Nothing Tag on the hosted form is required before anything else is done;
				' the Tag's content itself is not read here.
				If Not Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
					' Paired with SetGraph2DSettings(True) on each cancel return and at the end of
					' the method; an exception thrown between the two would skip the second call.
					SetGraph2DSettings(False)
				Else
					Return
				End If
			Else
				Return
			End If

			' Dispatch is on the exact full type name of the hosted form. A subclass, or a form
			' class that is renamed or moved to another namespace, matches no Case, and then only
			' the final SetGraph2DSettings(True) runs.
			Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
				' Dashboard window: settings are read from and written to the QueryTableResult
				' held by its CubePlayerTableSource.
				Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
					' The branch casts ActiveDocument itself to the form type, although the Select
					' tested DockHandler.Form, so it relies on the active document being that
					' form. Both the graph source and its SelectedMeasure must exist, otherwise
					' the whole branch is skipped.
					If Not CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
						If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
							With CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)
								' Without a table source the dialog is skipped, but the
								' ResetGraphTrends call after this If still runs with the method's
								' initial values: trends off, zero periods and all flags False.
								If Not .CubePlayerResultsTableSource Is Nothing Then
									' The stored trends flag is read before the dialog because the
									' unstack step below tests this prior value, not the dialog's
									' answer.
									DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")

									' The dialog is seeded from two places: the period count comes
									' from the result object, and the type and flags come from the
									' table style. Both must agree for the dialog to show the
									' current state.
									Dim ChartTrendNew As New GarroTix.Controls.MSOlap80.InteropAdomd.DialogTrendNew("", "")
									ChartTrendNew.NUDIndex.Value = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ForecastPeriods
									ChartTrendNew.TType = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of String)("ForecastType")
									ChartTrendNew.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
									ChartTrendNew.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
									ChartTrendNew.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
									ChartTrendNew.IfStackedUseOnePoint = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("IfStacked")

									' Icons come from the main form's shared image lists and must
									' be assigned before SetButtonIcons applies them.
									ChartTrendNew.ImageList16 = MainForm.ImageList16
									ChartTrendNew.ImageList16Olap = MainForm.ImageList16Olap
									ChartTrendNew.SetButtonIcons()

									' Modal call whose return value is ignored; acceptance is read
									' from the dialog's DialogOk property afterwards.
									ChartTrendNew.ShowDialog()
									Dim NewSettings As Boolean = False
									' Only on confirmation are the working copies replaced. On
									' cancel NewSettings stays False and nothing below is
									' persisted or redrawn.
									If ChartTrendNew.DialogOk = True Then
										ITD = ChartTrendNew.NUDIndex.Value
										NewSettings = True
										DoWeHaveAverage = ChartTrendNew.DoWeHaveAverage
										DoWeHaveMax = ChartTrendNew.DoWeHaveMax
										DoWeHaveMin = ChartTrendNew.DoWeHaveMin

										TType = ChartTrendNew.TType
										' At this point DoWeHaveTrends still holds the value read
										' before the dialog. The first chart group is therefore
										' unstacked, and the Stacked menu button released, only
										' when trends were already on. The menu reset keeps the
										' button in step with the chart.
										If DoWeHaveTrends AndAlso Not CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0) Is Nothing Then
											CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).Stacked = False

											MenuGraph2DShowStacked.Pressed = False
										End If
										' The forecast type "None" turns trends off and keeps the
										' user's stacked choice. Any other type turns trends on,
										' and a bar graph whose style shows stacked bars forces
										' IfStacked True. Example: Bar with ShowStacked True and
										' the checkbox off gives True; any other graph type with
										' the checkbox off gives False.
										If ChartTrendNew.TType = "None" Then
											DoWeHaveTrends = False
											IfStacked = ChartTrendNew.IfStackedUseOnePoint
										Else
											DoWeHaveTrends = True
											If CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).GraphType = Chart2DTypeEnum.Bar AndAlso CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle.ShowStacked Then
												IfStacked = True
											Else
												IfStacked = ChartTrendNew.IfStackedUseOnePoint
											End If
										End If
									End If
									' The dialog is closed and disposed on both the confirm and
									' cancel paths, after its values have been copied out.
									ChartTrendNew.Close()
									ChartTrendNew.Dispose()
									ChartTrendNew = Nothing

									' Cancel path: the graph settings are restored and the method
									' leaves without touching the style, result or chart.
									If NewSettings = False Then
										SetGraph2DSettings(True)
										Return
									End If

									' The table style keeps each setting under a string key, and
									' the GetValue calls above read them back by the same keys.
									' ForecastPeriods is stored here as the dialog's Decimal,
									' unlike the Int32 written to the result below.
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveTrends", DoWeHaveTrends)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("ForecastType", TType)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("ForecastPeriods", ITD)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("IfStacked", IfStacked)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveAverage", DoWeHaveAverage)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveMin", DoWeHaveMin)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveMax", DoWeHaveMax)

									' The same values go to the result object, so it carries the
									' current trend state alongside the style.
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.DoWeHaveAverage = DoWeHaveAverage
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.DoWeHaveMax = DoWeHaveMax
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.DoWeHaveMin = DoWeHaveMin
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.IfStacked = IfStacked
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.DoWeHaveTrends = DoWeHaveTrends
									' Convert.ToInt32 rounds a Decimal to the nearest integer,
									' with halves going to the even neighbour (2.5 becomes 2, 3.5
									' becomes 4). It throws OverflowException outside the Int32
									' range.
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ForecastPeriods = Convert.ToInt32(ITD)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ForecastType = TType
									' Each 2D graph all-member gets its own copy of every setting;
									' an empty collection only leaves the result-level values set.
									For Each AllMember As QueryContext.QueryGraph2DAllMember In CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryGraph2DAllMembers
										AllMember.DoWeHaveTrends = DoWeHaveTrends
										AllMember.ForecastType = TType
										AllMember.ForecastPeriod = Convert.ToInt32(ITD)
										AllMember.DoWeHaveAverage = DoWeHaveAverage
										AllMember.DoWeHaveMax = DoWeHaveMax
										AllMember.DoWeHaveMin = DoWeHaveMin
										AllMember.IfStacked = IfStacked
									Next
								End If

								' Redraws with the working copies. This call sits outside the
								' table-source check, so it also runs when the dialog was skipped.
								CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).ResetGraphTrends(DoWeHaveTrends, Convert.ToInt32(ITD), TType, DoWeHaveAverage, DoWeHaveMax, DoWeHaveMin, IfStacked)
							End With
						End If
					End If

				' Designer window: same flow as the dashboard. The guard and the writes use the
				' form's own QueryTableResult, while the dialog is seeded from the table source's
				' style and result.
				Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
					If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
						If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

							With CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
								If Not .QueryTableResult Is Nothing Then ' Anything to process?
									' As in the dashboard branch, the prior trends flag is kept
									' for the unstack test that runs before the new value is
									' decided.
									DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")

									Dim ChartTrendNew As New GarroTix.Controls.MSOlap80.InteropAdomd.DialogTrendNew("", "")
									' The period count is read from the table source's result,
									' whereas the guard above tested the form's QueryTableResult
									' and the writes below go to the form's result.
									ChartTrendNew.NUDIndex.Value = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ForecastPeriods
									ChartTrendNew.TType = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of String)("ForecastType")
									ChartTrendNew.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
									ChartTrendNew.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
									ChartTrendNew.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
									ChartTrendNew.IfStackedUseOnePoint = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("IfStacked")

									ChartTrendNew.ImageList16 = MainForm.ImageList16
									ChartTrendNew.ImageList16Olap = MainForm.ImageList16Olap
									ChartTrendNew.SetButtonIcons()

									ChartTrendNew.ShowDialog()
									Dim newSettings As Boolean = False
									If ChartTrendNew.DialogOk = True Then
										ITD = ChartTrendNew.NUDIndex.Value
										newSettings = True
										DoWeHaveAverage = ChartTrendNew.DoWeHaveAverage
										DoWeHaveMax = ChartTrendNew.DoWeHaveMax
										DoWeHaveMin = ChartTrendNew.DoWeHaveMin

										TType = ChartTrendNew.TType
										' Tests the trends flag from before the dialog, so
										' choosing a type for the first time does not unstack the
										' chart in this branch.
										If DoWeHaveTrends AndAlso Not CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0) Is Nothing Then
											CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).Stacked = False

											MenuGraph2DShowStacked.Pressed = False
										End If
										If ChartTrendNew.TType = "None" Then
											DoWeHaveTrends = False
											IfStacked = ChartTrendNew.IfStackedUseOnePoint
										Else
											DoWeHaveTrends = True
											If CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).GraphType = Chart2DTypeEnum.Bar AndAlso CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle.ShowStacked Then
												IfStacked = True
											Else
												IfStacked = ChartTrendNew.IfStackedUseOnePoint
											End If
										End If
									End If
									ChartTrendNew.Close()
									ChartTrendNew.Dispose()
									ChartTrendNew = Nothing

									' Cancel path: the graph settings are restored and nothing is
									' persisted or redrawn.
									If newSettings = False Then
										SetGraph2DSettings(True)
										Return
									End If

									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveTrends", DoWeHaveTrends)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("ForecastType", TType)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("ForecastPeriods", ITD)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("IfStacked", IfStacked)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveAverage", DoWeHaveAverage)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveMin", DoWeHaveMin)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveMax", DoWeHaveMax)

									' Written to the form's QueryTableResult, the same object
									' tested at the top of this branch.
									.QueryTableResult.DoWeHaveAverage = DoWeHaveAverage
									.QueryTableResult.DoWeHaveMax = DoWeHaveMax
									.QueryTableResult.DoWeHaveMin = DoWeHaveMin
									.QueryTableResult.IfStacked = IfStacked
									.QueryTableResult.DoWeHaveTrends = DoWeHaveTrends
									.QueryTableResult.ForecastPeriods = Convert.ToInt32(ITD)
									.QueryTableResult.ForecastType = TType
									' Every all-member of the form's result receives the same
									' settings as the result itself.
									For Each AllMember As QueryContext.QueryGraph2DAllMember In .QueryTableResult.QueryGraph2DAllMembers
										AllMember.DoWeHaveTrends = DoWeHaveTrends
										AllMember.ForecastType = TType
										AllMember.ForecastPeriod = Convert.ToInt32(ITD)
										AllMember.DoWeHaveAverage = DoWeHaveAverage
										AllMember.DoWeHaveMax = DoWeHaveMax
										AllMember.DoWeHaveMin = DoWeHaveMin
										AllMember.IfStacked = IfStacked
									Next
								End If

								' Runs whether or not QueryTableResult existed; without it, the
								' initial values are passed and the trends are drawn as off.
								CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).ResetGraphTrends(DoWeHaveTrends, Convert.ToInt32(ITD), TType, DoWeHaveAverage, DoWeHaveMax, DoWeHaveMin, IfStacked)
							End With
						End If
					End If

				' Results window: it uses the same objects as the designer branch, but the trend
				' decision is made before the unstack test, so that test sees the dialog's new
				' answer.
				Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
					If Not CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
						If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
							With CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource)
								If Not .QueryTableResult Is Nothing Then
									DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")

									Dim ChartTrendNew As New GarroTix.Controls.MSOlap80.InteropAdomd.DialogTrendNew("", "")
									ChartTrendNew.NUDIndex.Value = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ForecastPeriods
									ChartTrendNew.TType = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of String)("ForecastType")
									ChartTrendNew.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
									ChartTrendNew.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
									ChartTrendNew.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
									ChartTrendNew.IfStackedUseOnePoint = CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.GetValue(Of Boolean)("IfStacked")

									ChartTrendNew.ImageList16 = MainForm.ImageList16
									ChartTrendNew.ImageList16Olap = MainForm.ImageList16Olap
									ChartTrendNew.SetButtonIcons()

									ChartTrendNew.ShowDialog()
									Dim newSettings As Boolean = False
									If ChartTrendNew.DialogOk = True Then
										' Deciding trends first means choosing any type other than
										' None unstacks the chart and releases the Stacked button,
										' even if trends were off before.
										If ChartTrendNew.TType = "None" Then
											DoWeHaveTrends = False
											IfStacked = ChartTrendNew.IfStackedUseOnePoint
										Else
											DoWeHaveTrends = True
											If CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).GraphType = Chart2DTypeEnum.Bar AndAlso CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle.ShowStacked Then
												IfStacked = True
											Else
												IfStacked = ChartTrendNew.IfStackedUseOnePoint
											End If
										End If
										ITD = ChartTrendNew.NUDIndex.Value
										newSettings = True
										DoWeHaveAverage = ChartTrendNew.DoWeHaveAverage
										DoWeHaveMax = ChartTrendNew.DoWeHaveMax
										DoWeHaveMin = ChartTrendNew.DoWeHaveMin

										TType = ChartTrendNew.TType
										' Uses the newly decided DoWeHaveTrends, so choosing None
										' leaves the chart's stacking as it was.
										If DoWeHaveTrends AndAlso Not CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0) Is Nothing Then
											CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).Stacked = False

											MenuGraph2DShowStacked.Pressed = False
										End If
									End If
									ChartTrendNew.Close()
									ChartTrendNew.Dispose()
									ChartTrendNew = Nothing

									' Cancel path: the graph settings are restored and the method
									' leaves before any write.
									If newSettings = False Then
										SetGraph2DSettings(True)
										Return
									End If

									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveTrends", DoWeHaveTrends)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("ForecastType", TType)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("ForecastPeriods", ITD)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("IfStacked", IfStacked)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveAverage", DoWeHaveAverage)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveMin", DoWeHaveMin)
									CType(.CubePlayerResultsTableSource, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveMax", DoWeHaveMax)

									' Settings go to the form's QueryTableResult, the object the
									' guard above tested.
									.QueryTableResult.DoWeHaveAverage = DoWeHaveAverage
									.QueryTableResult.DoWeHaveMax = DoWeHaveMax
									.QueryTableResult.DoWeHaveMin = DoWeHaveMin
									.QueryTableResult.IfStacked = IfStacked
									.QueryTableResult.DoWeHaveTrends = DoWeHaveTrends
									.QueryTableResult.ForecastPeriods = Convert.ToInt32(ITD)
									.QueryTableResult.ForecastType = TType
									For Each AllMember As QueryContext.QueryGraph2DAllMember In .QueryTableResult.QueryGraph2DAllMembers
										AllMember.DoWeHaveTrends = DoWeHaveTrends
										AllMember.ForecastType = TType
										AllMember.ForecastPeriod = Convert.ToInt32(ITD)
										AllMember.DoWeHaveAverage = DoWeHaveAverage
										AllMember.DoWeHaveMax = DoWeHaveMax
										AllMember.DoWeHaveMin = DoWeHaveMin
										AllMember.IfStacked = IfStacked
									Next
								End If

								' Runs even when the form had no QueryTableResult, in which case
								' the initial values are passed.
								CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).ResetGraphTrends(DoWeHaveTrends, Convert.ToInt32(ITD), TType, DoWeHaveAverage, DoWeHaveMax, DoWeHaveMin, IfStacked)
							End With
						End If
					End If

				' Single static report: uses CubePlayerStaticReportBaseSource and its
				' QueryStaticResult in place of CubePlayerTableSource and QueryTableResult. Its
				' graph source property is used without a cast.
				Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"

					If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
						If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
							With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
								If Not .CubePlayerResultsTableSource Is Nothing Then
									' The prior trends flag is read from the static report
									' source's style, but in this branch it is replaced before the
									' unstack test.
									DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")

									Dim ChartTrendNew As New GarroTix.Controls.MSOlap80.InteropAdomd.DialogTrendNew("", "")
									' The period count comes from QueryStaticResult, which is also
									' where the confirmed values are written below.
									ChartTrendNew.NUDIndex.Value = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastPeriods
									ChartTrendNew.TType = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of String)("ForecastType")
									ChartTrendNew.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
									ChartTrendNew.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
									ChartTrendNew.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
									ChartTrendNew.IfStackedUseOnePoint = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("IfStacked")

									ChartTrendNew.ImageList16 = MainForm.ImageList16
									ChartTrendNew.ImageList16Olap = MainForm.ImageList16Olap
									ChartTrendNew.SetButtonIcons()

									ChartTrendNew.ShowDialog()
									Dim newSettings As Boolean = False
									If ChartTrendNew.DialogOk = True Then
										ITD = ChartTrendNew.NUDIndex.Value
										newSettings = True
										DoWeHaveAverage = ChartTrendNew.DoWeHaveAverage
										DoWeHaveMax = ChartTrendNew.DoWeHaveMax
										DoWeHaveMin = ChartTrendNew.DoWeHaveMin

										TType = ChartTrendNew.TType
										' The trend decision comes before the unstack test here,
										' matching the results branch rather than the dashboard
										' and designer branches.
										If ChartTrendNew.TType = "None" Then
											DoWeHaveTrends = False
											IfStacked = ChartTrendNew.IfStackedUseOnePoint
										Else
											DoWeHaveTrends = True
											If .CubePlayerResultsGraph2DSource.GraphType = Chart2DTypeEnum.Bar AndAlso .CubePlayerResultsGraph2DSource.IQueryGraphStyle.ShowStacked Then
												IfStacked = True
											Else
												IfStacked = ChartTrendNew.IfStackedUseOnePoint
											End If
										End If
										' The chart group is unstacked and the menu button
										' released only when the newly chosen type is not None.
										If DoWeHaveTrends AndAlso Not .CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0) Is Nothing Then
											.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).Stacked = False

											MenuGraph2DShowStacked.Pressed = False
										End If
									End If
									ChartTrendNew.Close()
									ChartTrendNew.Dispose()
									ChartTrendNew = Nothing

									' Cancel path: the graph settings are restored and nothing is
									' persisted or redrawn.
									If newSettings = False Then
										SetGraph2DSettings(True)
										Return
									End If

									' The style keys match those read when seeding the dialog;
									' ForecastPeriods is again stored as the Decimal.
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveTrends", DoWeHaveTrends)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("ForecastType", TType)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("ForecastPeriods", ITD)

									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("IfStacked", IfStacked)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveAverage", DoWeHaveAverage)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveMin", DoWeHaveMin)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveMax", DoWeHaveMax)

									' The static result gets the same values, with the period
									' count converted to Int32.
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveAverage = DoWeHaveAverage
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMax = DoWeHaveMax
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMin = DoWeHaveMin
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.IfStacked = IfStacked
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveTrends = DoWeHaveTrends
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastPeriods = Convert.ToInt32(ITD)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastType = TType
									' Each all-member under the static result is updated so that
									' it matches the result-level settings.
									For Each AllMember As QueryContext.QueryGraph2DAllMember In CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.QueryGraph2DAllMembers
										AllMember.DoWeHaveTrends = DoWeHaveTrends
										AllMember.ForecastType = TType
										AllMember.ForecastPeriod = Convert.ToInt32(ITD)
										AllMember.DoWeHaveAverage = DoWeHaveAverage
										AllMember.DoWeHaveMax = DoWeHaveMax
										AllMember.DoWeHaveMin = DoWeHaveMin
										AllMember.IfStacked = IfStacked
									Next
								End If

								' Called through a fresh cast of ActiveDocument rather than the
								' With target; both refer to the same form object. It also runs
								' when the table source was missing, using the initial values.
								CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ResetGraphTrends(DoWeHaveTrends, Convert.ToInt32(ITD), TType, DoWeHaveAverage, DoWeHaveMax, DoWeHaveMin, IfStacked)
							End With
						End If
					End If

				' Multi static report: the same steps as the single static report branch,
				' differing only in the form type cast.
				Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
					If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
						If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
							With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
								If Not .CubePlayerResultsTableSource Is Nothing Then
									DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveTrends")

									Dim ChartTrendNew As New GarroTix.Controls.MSOlap80.InteropAdomd.DialogTrendNew("", "")
									ChartTrendNew.NUDIndex.Value = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastPeriods
									ChartTrendNew.TType = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of String)("ForecastType")
									ChartTrendNew.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAverage")
									ChartTrendNew.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMin")
									ChartTrendNew.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMax")
									ChartTrendNew.IfStackedUseOnePoint = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("IfStacked")

									ChartTrendNew.ImageList16 = MainForm.ImageList16
									ChartTrendNew.ImageList16Olap = MainForm.ImageList16Olap
									ChartTrendNew.SetButtonIcons()

									ChartTrendNew.ShowDialog()
									Dim newSettings As Boolean = False
									' Confirmed values replace the working copies; the trend
									' decision again precedes the unstack test.
									If ChartTrendNew.DialogOk = True Then
										ITD = ChartTrendNew.NUDIndex.Value
										newSettings = True
										DoWeHaveAverage = ChartTrendNew.DoWeHaveAverage
										DoWeHaveMax = ChartTrendNew.DoWeHaveMax
										DoWeHaveMin = ChartTrendNew.DoWeHaveMin

										TType = ChartTrendNew.TType
										If ChartTrendNew.TType = "None" Then
											DoWeHaveTrends = False
											IfStacked = ChartTrendNew.IfStackedUseOnePoint
										Else
											DoWeHaveTrends = True
											If .CubePlayerResultsGraph2DSource.GraphType = Chart2DTypeEnum.Bar AndAlso .CubePlayerResultsGraph2DSource.IQueryGraphStyle.ShowStacked Then
												IfStacked = True
											Else
												IfStacked = ChartTrendNew.IfStackedUseOnePoint
											End If
										End If
										' Unstacks the first chart group only when the new choice
										' enables trends.
										If DoWeHaveTrends AndAlso Not .CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0) Is Nothing Then
											.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).Stacked = False

											MenuGraph2DShowStacked.Pressed = False
										End If
									End If
									ChartTrendNew.Close()
									ChartTrendNew.Dispose()
									ChartTrendNew = Nothing

									' Cancel path: the graph settings are restored and the method
									' leaves before any write.
									If newSettings = False Then
										SetGraph2DSettings(True)
										Return
									End If

									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveTrends", DoWeHaveTrends)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("ForecastType", TType)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("ForecastPeriods", ITD)

									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("IfStacked", IfStacked)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveAverage", DoWeHaveAverage)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveMin", DoWeHaveMin)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveMax", DoWeHaveMax)

									' The static result receives the confirmed settings, with
									' ForecastPeriods converted to Int32.
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveAverage = DoWeHaveAverage
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMax = DoWeHaveMax
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMin = DoWeHaveMin
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.IfStacked = IfStacked
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveTrends = DoWeHaveTrends
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastPeriods = Convert.ToInt32(ITD)
									CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastType = TType
									' The loop copies the settings into each graph all-member of
									' the static result.
									For Each AllMember As QueryContext.QueryGraph2DAllMember In CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.QueryGraph2DAllMembers
										AllMember.DoWeHaveTrends = DoWeHaveTrends
										AllMember.ForecastType = TType
										AllMember.ForecastPeriod = Convert.ToInt32(ITD)
										AllMember.DoWeHaveAverage = DoWeHaveAverage
										AllMember.DoWeHaveMax = DoWeHaveMax
										AllMember.DoWeHaveMin = DoWeHaveMin
										AllMember.IfStacked = IfStacked
									Next
								End If

								' Redraws through a fresh cast of the active document, running
								' even when the table source was missing.
								CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ResetGraphTrends(DoWeHaveTrends, Convert.ToInt32(ITD), TType, DoWeHaveAverage, DoWeHaveMax, DoWeHaveMin, IfStacked)
							End With
						End If
					End If
			End Select

			' Reached after any confirmed branch, after a branch whose guards failed, and when the
			' form type matched no Case.
			SetGraph2DSettings(True)
		End Sub

	End Class
End Namespace
