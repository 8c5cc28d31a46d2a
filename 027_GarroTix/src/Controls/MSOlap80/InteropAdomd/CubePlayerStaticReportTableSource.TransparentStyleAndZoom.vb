' Applies chart background-image styles and cell styles to the report's C1FlexGrid result grid,
' with fonts scaled by the zoom factor. SetGraphStyleTransparent turns a style name into a flag, a
' name and a background image, and writes them to both IQueryTableStyle and QueryStaticResult so
' the two stay in step. SetTableStyle_A rebuilds the grid's styles in order: it drops styles named
' "This…", resyncs the header lengths, clears the cell styles, re-parses each named style from
' IQueryTableStyle and scales its font through Set_Font_Size. It then pushes the resulting data
' style into every measure, applies the transparent style, autosizes and repaints. Zoom and filter
' state are held in plain backing-field properties.
#Region " Imports "
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports System.Drawing.Printing
Imports C1.Win.C1FlexGrid.Classic
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win
#End Region


Namespace Controls.MSOlap80.InteropAdomd
	Partial Public Class CubePlayerStaticReportTableSource
		Inherits CubePlayerStaticReportBaseSource

#Region " Public interface "
		''' <summary>
		''' The name must exactly match one of the seven "TR …" cases to turn the image style on.
		''' Any other value, including an empty string, falls to Case Else and turns it off.
		''' </summary>
		Public Sub SetGraphStyleTransparent(ByVal TableStyleName As String)
			Select Case TableStyleName
				Case "TR Green"
					' Each case writes the same three values to IQueryTableStyle and then to
					' QueryStaticResult, so the saved style and the live result never disagree
					' about the flag, the name or the image.
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaGreen)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaGreen
				Case "TR Blue"
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaBlue)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaBlue
				Case "TR Black"
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaBlack)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaBlack
				Case "TR Oak"
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaOak)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaOak
				Case "TR SteelBlue"
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaSteelBlue)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaSteelBlue
				Case "TR Dust"
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaDust)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaDust
				Case "TR Dark"
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaDark)
					QueryStaticResult.IsItStilSaSlikom_Graf = True
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaDark
				' Even when the image style is off, the image slot is filled with PozadinaBlue and
				' the name is set to an empty string, so later readers never see a Nothing image
				' here.
				Case Else
					IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", False)
					IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", "")
					IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaBlue)
					QueryStaticResult.IsItStilSaSlikom_Graf = False
					QueryStaticResult.StilSaSlikom_NazivSlike_Graf = ""
					QueryStaticResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaBlue

			End Select
		End Sub

#End Region

#Region " Add On's "
		''' <summary>
		''' This stores the value without validation. Set_Font_Size scales fonts by
		''' QueryStaticResult.ZoomActual, not by this property, so setting it alone does not resize
		''' any grid font.
		''' </summary>
		Public Property ZoomActual() As Single
			Get
				Return mvarZoomActual
			End Get
			Set(ByVal value As Single)
				mvarZoomActual = value
			End Set
		End Property

		''' <summary>
		''' This is a plain stored value; the methods shown here never read it.
		''' </summary>
		Public Property ZoomPrevious() As Single
			Get
				Return mvarZoomPrevious
			End Get
			Set(ByVal value As Single)
				mvarZoomPrevious = value
			End Set
		End Property


		''' <summary>
		''' Multiplies the style's current font size by QueryStaticResult.ZoomActual. For example,
		''' 10 pt at zoom 1.5 becomes 15 pt. The scaling works on the current font, so a second call
		''' would compound it (15 pt to 22.5 pt); callers therefore re-parse the unscaled style
		''' string just before each call. A zoom of 0 or less makes the Font constructor throw.
		''' </summary>
		Private Sub Set_Font_Size(ByVal STYLE_ATTRIBUTE As String)

			If QueryStaticResult Is Nothing Then
				Exit Sub
			End If
			' A style with no font of its own is left alone, because there is no size to scale.
			If GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font Is Nothing Then
				Exit Sub
			End If

			GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font = New Font(GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font.FontFamily, GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font.SizeInPoints * QueryStaticResult.ZoomActual, GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font.Style)

		End Sub

		''' <summary>
		''' Rebuilds every known grid style from IQueryTableStyle at the current zoom. Redraw is
		''' suspended during the work and restored on both the success and the failure path.
		''' SetTableExtendedTableProperties_Apply_On_CPTS runs afterwards in either case.
		''' </summary>
		Public Sub SetTableStyle_A(ByRef MyTableStyle As QueryTableSetting, Optional ByVal IsItTableStyle As Boolean = False)

			' Always True here, so the data style comes from IQueryTableStyle and the measure,
			' minimum and maximum styles are cleared and rebuilt below.
			Dim ApplyStyleOnDataAndMeasureHeaders As Boolean = True
			' The argument is overwritten, so the autosize and repaint block at the end always
			' runs.
			IsItTableStyle = True
			Try
				Dim DataStyle As String
				' Walks backwards so that removing a style does not shift the indices still to be
				' visited.
				For I As Integer = GridQueryResults.Styles.Count - 1 To 0 Step -1
					If GridQueryControl.Styles(I).Name.StartsWith("This") Then
						GridQueryControl.Styles.Remove(GridQueryControl.Styles(I))
					End If
				Next
				' Row headers are repainted only when the stored length differs from the style's
				' length, which avoids a repaint when nothing changed.
				If QueryStaticResult.TableRowHeaderLength <> IQueryTableStyle.QueryTableRowHeaderLength Then
					QueryStaticResult.TableRowHeaderLength = IQueryTableStyle.QueryTableRowHeaderLength
					QueryStaticResult.RepaintRowHeaders(GridQueryControl, "")
				End If
				' This applies the same change-only rule to the column headers.
				If QueryStaticResult.TableColumnHeaderLength <> IQueryTableStyle.QueryTableColumnHeaderLength Then
					QueryStaticResult.TableColumnHeaderLength = IQueryTableStyle.QueryTableColumnHeaderLength
					QueryStaticResult.RepaintColumnHeaders(GridQueryControl, "")
				End If

				With GridQueryResults

					' Painting is suspended while dozens of styles change. It is turned back on
					' after the final repaint, or in the Catch block if an error occurs.
					.Redraw = False '  set this To false

					If Not ApplyStyleOnDataAndMeasureHeaders Then
						DataStyle = GridQueryResults.Styles.Item("DataStyle").BuildString
					Else
						DataStyle = IQueryTableStyle.QueryTableDataStyle
					End If
					Dim CS As CellStyle
					' Clears every style. Measure, minimum and maximum styles are cleared only
					' when the flag above is set, which it is, so every style starts empty before
					' re-parsing.
					For Each CS In .Styles
						If CS.Name.Contains("_MeasureStyle") Or CS.Name.Contains("_MINIMUM") Or CS.Name.Contains("_MAXIMUM") Then
							If ApplyStyleOnDataAndMeasureHeaders Then CS.Clear()

						Else
							CS.Clear()
						End If
					Next
					' Every block follows the same pattern: skip styles the grid lacks, replace
					' the style with the unscaled string from IQueryTableStyle, then scale its
					' font once by the zoom.
					If Not .Styles.Item("TableColumnHeaderStyle") Is Nothing Then
						.Styles.Item("TableColumnHeaderStyle").ParseString(IQueryTableStyle.QueryTableColumnHeaderStyle)
						Set_Font_Size("TableColumnHeaderStyle")
					End If
					If Not .Styles.Item("TableRowHeaderStyle") Is Nothing Then
						.Styles.Item("TableRowHeaderStyle").ParseString(IQueryTableStyle.QueryTableRowHeaderStyle)
						Set_Font_Size("TableRowHeaderStyle")
					End If
					If Not .Styles.Item("DataStyle") Is Nothing Then
						.Styles.Item("DataStyle").ParseString(DataStyle)
						Set_Font_Size("DataStyle")
					End If
					If Not .Styles.Item("TableExtraColumnHeaderStyle") Is Nothing Then
						.Styles.Item("TableExtraColumnHeaderStyle").ParseString(IQueryTableStyle.QueryTableExtraColumnHeaderStyle)
						Set_Font_Size("TableExtraColumnHeaderStyle")
					End If
					If Not .Styles.Item("TableExtraRowHeaderStyle") Is Nothing Then
						.Styles.Item("TableExtraRowHeaderStyle").ParseString(IQueryTableStyle.QueryTableExtraRowHeaderStyle)
						Set_Font_Size("TableExtraRowHeaderStyle")
					End If
					If Not .Styles.Item("EmptyArea") Is Nothing Then
						.Styles.Item("EmptyArea").ParseString(IQueryTableStyle.QueryTableEmptyAreaStyle)
						Set_Font_Size("EmptyArea")
					End If
					If Not .Styles.Item("QueryPercentInSeriesBottomStyle") Is Nothing Then
						.Styles.Item("QueryPercentInSeriesBottomStyle").ParseString(IQueryTableStyle.QueryPercentInSeriesBottomStyle)
						Set_Font_Size("QueryPercentInSeriesBottomStyle")
					End If

					If Not .Styles.Item("QueryPercentInSeriesRightBottomStyle") Is Nothing Then
						.Styles.Item("QueryPercentInSeriesRightBottomStyle").ParseString(IQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
						Set_Font_Size("QueryPercentInSeriesRightBottomStyle")
					End If

					If Not .Styles.Item("QueryPercentInSeriesRightStyle") Is Nothing Then
						.Styles.Item("QueryPercentInSeriesRightStyle").ParseString(IQueryTableStyle.QueryPercentInSeriesRightStyle)
						Set_Font_Size("QueryPercentInSeriesRightStyle")
					End If
					If Not .Styles.Item("QueryPercentInSetBottomStyle") Is Nothing Then
						.Styles.Item("QueryPercentInSetBottomStyle").ParseString(IQueryTableStyle.QueryPercentInSetBottomStyle)
						Set_Font_Size("QueryPercentInSetBottomStyle")
					End If
					If Not .Styles.Item("QueryPercentInSetRightBottomStyle") Is Nothing Then
						.Styles.Item("QueryPercentInSetRightBottomStyle").ParseString(IQueryTableStyle.QueryPercentInSetRightBottomStyle)
						Set_Font_Size("QueryPercentInSetRightBottomStyle")
					End If
					If Not .Styles.Item("QueryPercentInSetRightStyle") Is Nothing Then
						.Styles.Item("QueryPercentInSetRightStyle").ParseString(IQueryTableStyle.QueryPercentInSetRightStyle)
						Set_Font_Size("QueryPercentInSetRightStyle")
					End If
					If Not .Styles.Item("QuerySumsBottomStyle") Is Nothing Then
						.Styles.Item("QuerySumsBottomStyle").ParseString(IQueryTableStyle.QuerySumsBottomStyle)
						Set_Font_Size("QuerySumsBottomStyle")
					End If
					If Not .Styles.Item("QuerySumsRightBottomStyle") Is Nothing Then
						.Styles.Item("QuerySumsRightBottomStyle").ParseString(IQueryTableStyle.QuerySumsRightBottomStyle)
						Set_Font_Size("QuerySumsRightBottomStyle")
					End If

					If Not .Styles.Item("QuerySumsRightStyle") Is Nothing Then
						.Styles.Item("QuerySumsRightStyle").ParseString(IQueryTableStyle.QuerySumsRightStyle)
						Set_Font_Size("QuerySumsRightStyle")
					End If
					If Not .Styles.Item("QueryMaxStyle") Is Nothing Then
						.Styles.Item("QueryMaxStyle").ParseString(IQueryTableStyle.QueryMaxStyle)
						Set_Font_Size("QueryMaxStyle")
					End If
					If Not .Styles.Item("QueryMinStyle") Is Nothing Then
						.Styles.Item("QueryMinStyle").ParseString(IQueryTableStyle.QueryMinStyle)
						Set_Font_Size("QueryMinStyle")
					End If
					If Not .Styles.Item("QueryAverageBottomStyle") Is Nothing Then
						.Styles.Item("QueryAverageBottomStyle").ParseString(IQueryTableStyle.QueryAverageBottomStyle)
						Set_Font_Size("QueryAverageBottomStyle")
					End If
					If Not .Styles.Item("QueryAverageRightBottomStyle") Is Nothing Then
						.Styles.Item("QueryAverageRightBottomStyle").ParseString(IQueryTableStyle.QueryAverageRightBottomStyle)
						Set_Font_Size("QueryAverageRightBottomStyle")
					End If
					If Not .Styles.Item("QueryAverageRightStyle") Is Nothing Then
						.Styles.Item("QueryAverageRightStyle").ParseString(IQueryTableStyle.QueryAverageRightStyle)
						Set_Font_Size("QueryAverageRightStyle")
					End If

					If Not .Styles.Item("QueryRankBottomStyle") Is Nothing Then
						.Styles.Item("QueryRankBottomStyle").ParseString(IQueryTableStyle.QueryRankBottomStyle)
						Set_Font_Size("QueryRankBottomStyle")
					End If
					If Not .Styles.Item("QueryRankRightBottomStyle") Is Nothing Then
						.Styles.Item("QueryRankRightBottomStyle").ParseString(IQueryTableStyle.QueryRankRightBottomStyle)
						Set_Font_Size("QueryRankRightBottomStyle")
					End If
					If Not .Styles.Item("QueryRankRightStyle") Is Nothing Then
						.Styles.Item("QueryRankRightStyle").ParseString(IQueryTableStyle.QueryRankRightStyle)
						Set_Font_Size("QueryRankRightStyle")
					End If

					If Not .Styles.Item("QueryDifferenceBottomStyle") Is Nothing Then
						.Styles.Item("QueryDifferenceBottomStyle").ParseString(IQueryTableStyle.QueryDifferenceBottomStyle)
						Set_Font_Size("QueryDifferenceBottomStyle")
					End If
					If Not .Styles.Item("QueryDifferenceRightBottomStyle") Is Nothing Then
						.Styles.Item("QueryDifferenceRightBottomStyle").ParseString(IQueryTableStyle.QueryDifferenceRightBottomStyle)
						Set_Font_Size("QueryDifferenceRightBottomStyle")

					End If
					If Not .Styles.Item("QueryDifferenceRightStyle") Is Nothing Then
						.Styles.Item("QueryDifferenceRightStyle").ParseString(IQueryTableStyle.QueryDifferenceRightStyle)
						Set_Font_Size("QueryDifferenceRightStyle")
					End If
					If Not .Styles.Item("QuerySubtotalStyle") Is Nothing Then
						.Styles.Item("QuerySubtotalStyle").ParseString(IQueryTableStyle.QuerySubtotalStyle)
						Set_Font_Size("QuerySubtotalStyle")
					End If
					' The second subtotal style is filled from the same QuerySubtotalStyle string
					' as the first.
					If Not .Styles.Item("QuerySubtotalStyle1") Is Nothing Then
						.Styles.Item("QuerySubtotalStyle1").ParseString(IQueryTableStyle.QuerySubtotalStyle)
						Set_Font_Size("QuerySubtotalStyle1")
					End If
					If ApplyStyleOnDataAndMeasureHeaders Then

						Dim DataCS As CellStyle
						DataCS = .Styles.Item("DataStyle")
						' The string is built after DataStyle was zoom-scaled, so each measure and
						' measure style parsed from it inherits the scaled font without a further
						' Set_Font_Size call.
						Dim DataStringStyle As String = DataCS.BuildString()
						Dim QM As QueryContext.QueryMeasure
						For Each QM In QueryStaticResult.QueryMeasures
							QM.Style = DataStringStyle
						Next
						' The stored measure styles are removed, re-added from the updated
						' measures, then prepared, and this order is kept. The grid loop that
						' follows then finds styles that match the new data style.
						IQueryTableStyle.RemoveMeasureStyle(True)
						IQueryTableStyle.AddMeasureStyles(QueryStaticResult.QueryMeasures)
						IQueryTableStyle.PrepareMeasureStyles(QueryStaticResult.QueryMeasures)
						For Each CS In .Styles
							' Stripping the suffixes gives the measure caption, so "Sales_MAXIMUM"
							' and "Sales_MeasureStyle" both look up "Sales". Names without a
							' suffix are looked up as they stand and are skipped when no measure
							' matches.
							Dim MeasureCaption As String = CS.Name.Replace("_MINIMUM", "").Replace("_MAXIMUM", "").Replace("_MeasureStyle", "")
							If CS.Name.Contains("_MeasureStyle") Then
								CS.Clear()
								CS.ParseString(DataStringStyle)
							End If
							Dim QueryMeasure As QueryContext.QueryMeasure = QueryStaticResult.QueryMeasures.GetByCaption(MeasureCaption)
							If Not QueryMeasure Is Nothing Then
								' For a measure with an exception defined, the style is reset to
								' the data style. Minimum and maximum styles then get that
								' measure's own back and fore colours; a "_MeasureStyle" style
								' keeps the plain data style.
								If QueryMeasure.IsExceptionDefined Then
									CS.Clear()
									CS.ParseString(DataStringStyle)
									If CS.Name.Contains("_MINIMUM") Then
										CS.BackColor = QueryMeasure.MinimumBackColor
										CS.ForeColor = QueryMeasure.MinimumForeColor
									ElseIf CS.Name.Contains("_MAXIMUM") Then
										CS.BackColor = QueryMeasure.MaximumBackColor
										CS.ForeColor = QueryMeasure.MaximumForeColor
									End If
								End If
							End If
						Next
					End If
					' The transparent style is applied after all cell styles are rebuilt, so it is
					' not wiped by the clears above.
					SetTableStyleTransparent(MyTableStyle.ItemName)
					If IsItTableStyle Then
						' Columns and rows are sized after the fonts change, so cells fit the
						' zoomed text before the grid is repainted.
						.AutoSizeCols()
						.AutoSizeRows()
						QueryStaticResult.RepaintGrid(GridQueryControl, "")


						.Redraw = True '  set this To true
					End If
				End With

			Catch ex As Exception
				' Errors are only traced. Redraw is re-enabled so the grid is not left unpainted,
				' and execution continues to the extended-properties call below.
				System.Diagnostics.Trace.TraceError(ex.ToString())
				GridQueryResults.Redraw = True
			End Try
			SetTableExtendedTableProperties_Apply_On_CPTS()
		End Sub

		''' <summary>
		''' A stored flag with no side effects; setting it does not filter or refresh the grid.
		''' </summary>
		Public Property IsGridFiltered() As Boolean
			Get
				Return mvarIsGridFiltered
			End Get
			Set(ByVal value As Boolean)
				mvarIsGridFiltered = value
			End Set
		End Property

#End Region

	End Class

End Namespace
