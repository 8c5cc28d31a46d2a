' Handles the right-click axis menus of the 2D chart. AxisFormatMenues builds the text-angle,
' scrollbar, Y start value, reference line and label format items, and tags each one with a string
' that the handlers dispatch on. Every handler first points mvarIQueryGraph2DStyle at this
' instance and reads the chart through it. Angle and scrollbar changes go straight to the chart's
' Y axis and are copied into the CPGraph2DSetting axis settings. Start value, reference lines and
' label format go through a modal dialog, are written to both the IQueryTableStyle key store and
' QueryStaticResult, and end with QueryGraph2DAllMember.InitialiseChart2d(Grid).
#Region " Imports "

Imports C1.Win.C1Chart

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

#End Region

Namespace Controls.MSOlap80.InteropAdomd

#Region " CubePlayerStaticReportGraph2DSource "

	Partial Public Class CubePlayerStaticReportGraph2DSource
		Inherits CubePlayerStaticReportBaseSource

#Region " Menu Handlers "

		''' <summary>
		''' One handler serves every Y axis item carrying a scrollbar flag, the start-value entry or
		''' an angle, and the tag decides the action, not the item text. Tags are tested in order:
		''' anything starting with "SB", then anything starting with "Y_MIN_START", and every other
		''' string is treated as an angle.
		''' </summary>
		Private Sub OnAxisYTextAngle(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim elementWhatIsClicked As String = ""

			mvarIQueryGraph2DStyle = Me

			If (Not sender Is Nothing) Then
				' GetType Is compares the runtime type exactly, so a derived menu item class, or
				' any other sender, makes the click do nothing.
				If sender.GetType Is GetType(Windows.Forms.ToolStripMenuItem) Then
					Dim ScrollBar As ToolStripMenuItem = sender

					'Read element clicked from item tag
					If Not ScrollBar Is Nothing AndAlso Not ScrollBar.Tag Is Nothing Then

						' A tag that is not a String is ignored without any change.
						If (ScrollBar.Tag.GetType Is GetType(System.String)) Then
							elementWhatIsClicked = CStr(ScrollBar.Tag)

							' Only "SB_OFF" hides the scrollbar; any other tag with the SB prefix,
							' such as "SB_ON", shows it.
							If elementWhatIsClicked.StartsWith("SB") Then
								'Scroll controll
								If elementWhatIsClicked = "SB_OFF" Then
									mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = False
								Else
									mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = True
								End If

								' The saved setting takes the visibility read back from the chart,
								' and the copy is skipped when no Y axis settings object exists.
								If CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY IsNot Nothing Then
									CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Scrollbar = _
										mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible
								End If
							ElseIf elementWhatIsClicked.StartsWith("Y_MIN_START") Then
								' The dialog is seeded with the chart's current Y minimum, not
								' with the stored Y_Start_For_Graph value.
								Dim frozenCols As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
								Dim frozenColsNewvalue As Double = 0

								Dim DlgGraphMaxMin As New Dialog_Graph_Y_Start("", "")
								DlgGraphMaxMin.FrozenColumns = frozenCols
								If QueryStaticResult.DoWeHaveY_StartFor_Graph Then
									DlgGraphMaxMin.DoWeHaveFrozenColumns = True
								Else
									DlgGraphMaxMin.DoWeHaveFrozenColumns = False
								End If

								DlgGraphMaxMin.ImageList16 = ImageList16
								DlgGraphMaxMin.ImageList16Olap = ImageList16Olap

								DlgGraphMaxMin.SetButtonIcons()
								DlgGraphMaxMin.ShowDialog()

								' Results are copied into locals before Close and Dispose, so
								' nothing is read from the disposed dialog; without DialogOk every
								' store stays unchanged.
								Dim DialogOk As Boolean = False, IsReset As Boolean = False
								If DlgGraphMaxMin.DialogOk Then
									DialogOk = True
									frozenColsNewvalue = DlgGraphMaxMin.FrozenColumns
									IsReset = DlgGraphMaxMin.ResetToDefault
								End If

								DlgGraphMaxMin.Close()
								DlgGraphMaxMin.Dispose()
								DlgGraphMaxMin = Nothing

								If Not DialogOk Then Return

								' Reset clears the flag in both stores but still writes the value
								' the dialog returned, so Y_Start_For_Graph keeps a number while
								' DoWeHaveY_StartFor_Graph is False. Both branches rebuild the
								' chart only after the stores are updated.
								If IsReset Then
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", False)
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", frozenColsNewvalue)
									QueryStaticResult.DoWeHaveY_StartFor_Graph = False
									QueryStaticResult.Y_Start_For_Graph = frozenColsNewvalue
									QueryGraph2DAllMember.InitialiseChart2d(Grid)
									Return
								Else
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", True)
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", frozenColsNewvalue)
									QueryStaticResult.DoWeHaveY_StartFor_Graph = True
									QueryStaticResult.Y_Start_For_Graph = frozenColsNewvalue
									QueryGraph2DAllMember.InitialiseChart2d(Grid)
								End If
							Else
								' Angle tags come from AxisFormatMenues: "-45" converts to -45
								' through CInt, while a tag that is not a number lands in the
								' catch and becomes 0.
								Dim AnnotationRotation As Integer = 0
								Try
									AnnotationRotation = CInt(elementWhatIsClicked)
								Catch ex As Exception
									AnnotationRotation = 0
								End Try

								' A rotation the chart refuses is swallowed here; the copy below
								' reads the axis back, so the stored AnnotationRotation matches
								' what the chart holds rather than the requested number.
								Try
									mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = AnnotationRotation
								Catch ex As Exception

								End Try

								If CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY IsNot Nothing Then
									CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.AnnotationRotation = _
										mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation
								End If
							End If

						End If
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Handles the reference line submenu. CLEAR switches off all three lines, while LOW, MID
		''' and HIGH open a dialog for one line. Low and High carry one value each, and Mid carries
		''' a pair, Mid_Low and Mid_High. The state is kept in step in three places: the
		''' IQueryTableStyle key store, QueryStaticResult and the QueryGraph2DAllMember fields.
		''' </summary>
		Private Sub OnAxisYReferenceLine(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim elementWhatIsClicked As String = ""
			' Stays 0 throughout; it is the value written into the style store for every cleared
			' line.
			Dim AxisYLowerBound As Double = 0

			mvarIQueryGraph2DStyle = Me
			mvarIQueryGraph2DStyle = Me

			If (Not sender Is Nothing) Then
				If sender.GetType Is GetType(Windows.Forms.ToolStripMenuItem) Then
					Dim ScrollBar As ToolStripMenuItem = sender

					'Read element clicked from item tag
					If Not ScrollBar Is Nothing AndAlso Not ScrollBar.Tag Is Nothing Then

						If (ScrollBar.Tag.GetType Is GetType(String)) Then
							elementWhatIsClicked = CStr(ScrollBar.Tag)

							' Clearing sets each line's flag to False and its value or values to 0
							' in all three stores, then rebuilds the chart once at the end.
							If elementWhatIsClicked = "Y_REFERENCE_LINE_CLEAR" Then
								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Low", False)
								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Low", AxisYLowerBound)
								QueryStaticResult.DoWeHave_Reference_Line_Graph_Low = False
								QueryStaticResult.Reference_Line_Graph_Value_Low = 0
								QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Low = 0
								QueryGraph2DAllMember.IsReferentnaLinija_Low = QueryStaticResult.DoWeHave_Reference_Line_Graph_Low

								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Mid", False)
								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_Low", AxisYLowerBound)
								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_High", AxisYLowerBound)
								QueryStaticResult.DoWeHave_Reference_Line_Graph_Mid = False
								QueryStaticResult.Reference_Line_Graph_Value_Mid_Low = 0
								QueryStaticResult.Reference_Line_Graph_Value_Mid_High = 0
								QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_Low = 0
								QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_High = 0
								QueryGraph2DAllMember.IsReferentnaLinija_Mid = QueryStaticResult.DoWeHave_Reference_Line_Graph_Mid

								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_High", False)
								CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_High", AxisYLowerBound)
								QueryStaticResult.DoWeHave_Reference_Line_Graph_High = False
								QueryStaticResult.Reference_Line_Graph_Value_High = 0
								QueryGraph2DAllMember.ReferentnaLinijaVrijednost_High = 0
								QueryGraph2DAllMember.IsReferentnaLinija_High = QueryStaticResult.DoWeHave_Reference_Line_Graph_High

								QueryGraph2DAllMember.InitialiseChart2d(Grid)
							ElseIf elementWhatIsClicked.StartsWith("Y_REFERENCE_LINE") AndAlso elementWhatIsClicked <> "Y_REFERENCE_LINE" Then
								Dim frozenCols As Double = 0
								Dim frozenColsNewvalue As Double = 0

								Dim frozenColsMidHigh As Double = 0
								Dim frozenColsNewvalueMidHigh As Double = 0

								' The dialog is seeded from the style store, not from
								' QueryStaticResult; for Mid both ends of the pair are read.
								If elementWhatIsClicked = "Y_REFERENCE_LINE_LOW" Then
									frozenCols = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Low")

								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_MID" Then
									frozenCols = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_Low")
									frozenColsMidHigh = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_High")

								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_HIGH" Then
									frozenCols = CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_High")

								End If

								Dim DlgGraphMaxMin As New Dialog_Graph_Y_Start("", "")
								DlgGraphMaxMin.FrozenColumns = frozenCols
								DlgGraphMaxMin.MojLevelName = CStr(ScrollBar.Tag)
								If elementWhatIsClicked = "Y_REFERENCE_LINE_LOW" Then
									DlgGraphMaxMin.FrozenColumns = frozenCols
									' DoWeHaveFrozenColumns receives the negation of the stored
									' flag for the chosen line, whereas the Y start path passes
									' its flag unchanged; Mid_High is set only for the Mid line.
									DlgGraphMaxMin.DoWeHaveFrozenColumns = Not CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Low")

								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_MID" Then
									DlgGraphMaxMin.FrozenColumns = frozenCols
									DlgGraphMaxMin.Mid_High = frozenColsMidHigh
									DlgGraphMaxMin.DoWeHaveFrozenColumns = Not CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Mid")

								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_HIGH" Then
									DlgGraphMaxMin.FrozenColumns = frozenCols
									DlgGraphMaxMin.DoWeHaveFrozenColumns = Not CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_High")

								End If

								DlgGraphMaxMin.ImageList16 = ImageList16
								DlgGraphMaxMin.ImageList16Olap = ImageList16Olap

								DlgGraphMaxMin.SetButtonIcons()
								DlgGraphMaxMin.ShowDialog(Me)

								' Mid_High is read back for every line, but only the Mid branch
								' below stores it; a dialog closed without DialogOk returns with
								' no changes.
								Dim DialogOk As Boolean = False, IsReset As Boolean = False
								If DlgGraphMaxMin.DialogOk Then
									DialogOk = True
									frozenColsNewvalue = DlgGraphMaxMin.FrozenColumns
									frozenColsNewvalueMidHigh = DlgGraphMaxMin.Mid_High
									IsReset = DlgGraphMaxMin.ResetToDefault
								End If

								DlgGraphMaxMin.Close()
								DlgGraphMaxMin.Dispose()
								DlgGraphMaxMin = Nothing

								If Not DialogOk Then Return

								Dim ReferentnaLinija_Stilize_IliIz_Sablona As String = ""
								If elementWhatIsClicked = "Y_REFERENCE_LINE_LOW" Then
									ReferentnaLinija_Stilize_IliIz_Sablona = "_Low"
								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_MID" Then
									ReferentnaLinija_Stilize_IliIz_Sablona = "_Mid"
								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_HIGH" Then
									ReferentnaLinija_Stilize_IliIz_Sablona = "_High"
								End If

								' Reset turns the line off but the returned value is still stored,
								' so the next edit of that line opens with that number.
								Dim DoWeHaveReferenceLineFlag As Boolean = True
								If IsReset Then
									DoWeHaveReferenceLineFlag = False

								End If

								' Only the chosen line is touched. For example, OK on Mid with 40
								' and 60 stores 40 and 60 as Mid_Low and Mid_High in all three
								' places, and the Mid flag becomes True unless reset was chosen.
								If elementWhatIsClicked = "Y_REFERENCE_LINE_LOW" Then
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Low", DoWeHaveReferenceLineFlag)
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Low", frozenColsNewvalue)
									QueryStaticResult.DoWeHave_Reference_Line_Graph_Low = DoWeHaveReferenceLineFlag
									QueryStaticResult.Reference_Line_Graph_Value_Low = frozenColsNewvalue
									QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Low = frozenColsNewvalue
									QueryGraph2DAllMember.IsReferentnaLinija_Low = QueryStaticResult.DoWeHave_Reference_Line_Graph_Low
								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_MID" Then
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_Mid", DoWeHaveReferenceLineFlag)
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_Low", frozenColsNewvalue)
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_Mid_High", frozenColsNewvalueMidHigh)
									QueryStaticResult.DoWeHave_Reference_Line_Graph_Mid = DoWeHaveReferenceLineFlag
									QueryStaticResult.Reference_Line_Graph_Value_Mid_Low = frozenColsNewvalue
									QueryStaticResult.Reference_Line_Graph_Value_Mid_High = frozenColsNewvalueMidHigh
									QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_Low = frozenColsNewvalue
									QueryGraph2DAllMember.ReferentnaLinijaVrijednost_Mid_High = frozenColsNewvalueMidHigh
									QueryGraph2DAllMember.IsReferentnaLinija_Mid = QueryStaticResult.DoWeHave_Reference_Line_Graph_Mid
								ElseIf elementWhatIsClicked = "Y_REFERENCE_LINE_HIGH" Then
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave_Reference_Line_Graph_High", DoWeHaveReferenceLineFlag)
									CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Reference_Line_Graph_Value_High", frozenColsNewvalue)
									QueryStaticResult.DoWeHave_Reference_Line_Graph_High = DoWeHaveReferenceLineFlag
									QueryStaticResult.Reference_Line_Graph_Value_High = frozenColsNewvalue
									QueryGraph2DAllMember.ReferentnaLinijaVrijednost_High = frozenColsNewvalue
									QueryGraph2DAllMember.IsReferentnaLinija_High = QueryStaticResult.DoWeHave_Reference_Line_Graph_High
								End If
								' Runs after the stores are updated for any LOW, MID or HIGH edit.
								QueryGraph2DAllMember.InitialiseChart2d(Grid)

							End If

						End If

					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Appends the format items for one axis to PopupMenu. CCS must be exactly "AxisX" or
		''' "AxisY"; for any other value only an empty text-angle submenu is added. X items are
		''' wired to OnAxisTextAngle and Y items to the handlers above, and each item's Tag carries
		''' the string that its handler dispatches on.
		''' </summary>
		Private Sub AxisFormatMenues(ByVal myMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal CCS As String)
			Dim ZOOMIn As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_TEXT_ANGLE & " ...", Nothing)
			Dim TextAngle As ToolStripMenuItem = Nothing
			Dim StartValue As ToolStripMenuItem = Nothing
			Dim ReferenceLine As ToolStripMenuItem = Nothing
			Dim LabelsFormat As ToolStripMenuItem = Nothing

			' Each angle tag is the number shown on the item, so the handler can convert the tag
			' directly; separators set 0 apart from the negative and positive angles.
			If (CCS = "AxisX") Then
				Dim s450 As ToolStripMenuItem = New ToolStripMenuItem("-90", Nothing, AddressOf OnAxisTextAngle)
				s450.Tag = "-90"
				ZOOMIn.DropDownItems.Add(s450)

				Dim s90 As ToolStripMenuItem = New ToolStripMenuItem("-45", Nothing, AddressOf OnAxisTextAngle)
				s90.Tag = "-45"
				ZOOMIn.DropDownItems.Add(s90)

				ZOOMIn.DropDownItems.Add(New ToolStripSeparator())

				Dim s00 As ToolStripMenuItem = New ToolStripMenuItem("0", Nothing, AddressOf OnAxisTextAngle)
				s00.Tag = "0"
				ZOOMIn.DropDownItems.Add(s00)

				ZOOMIn.DropDownItems.Add(New ToolStripSeparator())

				Dim s90Right As ToolStripMenuItem = New ToolStripMenuItem("45", Nothing, AddressOf OnAxisTextAngle)
				s90Right.Tag = "45"
				ZOOMIn.DropDownItems.Add(s90Right)

				Dim s450Right As ToolStripMenuItem = New ToolStripMenuItem("90", Nothing, AddressOf OnAxisTextAngle)
				s450Right.Tag = "90"
				ZOOMIn.DropDownItems.Add(s450Right)

				' TextAngle holds the scrollbar toggle, not an angle; its label and tag offer the
				' opposite of the axis's current scrollbar visibility.
				If ShouldIshowScrollBar() Then

					If GraphControl.ChartArea.AxisX.ScrollBar.Visible Then
						TextAngle = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_OFF, Nothing, AddressOf OnAxisTextAngle)
						TextAngle.Tag = "SB_OFF"
					Else
						TextAngle = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_ON, Nothing, AddressOf OnAxisTextAngle)
						TextAngle.Tag = "SB_ON"
					End If
				End If

			ElseIf (CCS = "AxisY") Then
				Dim s450 As ToolStripMenuItem = New ToolStripMenuItem("-90", Nothing, AddressOf OnAxisYTextAngle)
				s450.Tag = "-90"
				ZOOMIn.DropDownItems.Add(s450)

				Dim s90 As ToolStripMenuItem = New ToolStripMenuItem("-45", Nothing, AddressOf OnAxisYTextAngle)
				s90.Tag = "-45"
				ZOOMIn.DropDownItems.Add(s90)

				ZOOMIn.DropDownItems.Add(New ToolStripSeparator())

				Dim s00 As ToolStripMenuItem = New ToolStripMenuItem("0", Nothing, AddressOf OnAxisYTextAngle)
				s00.Tag = "0"
				ZOOMIn.DropDownItems.Add(s00)

				ZOOMIn.DropDownItems.Add(New ToolStripSeparator())

				Dim s90Right As ToolStripMenuItem = New ToolStripMenuItem("45", Nothing, AddressOf OnAxisYTextAngle)
				s90Right.Tag = "45"
				ZOOMIn.DropDownItems.Add(s90Right)

				Dim s450Right As ToolStripMenuItem = New ToolStripMenuItem("90", Nothing, AddressOf OnAxisYTextAngle)
				s450Right.Tag = "90"
				ZOOMIn.DropDownItems.Add(s450Right)

				If ShouldIshowScrollBar() Then

					If GraphControl.ChartArea.AxisY.ScrollBar.Visible Then
						TextAngle = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_OFF, Nothing, AddressOf OnAxisYTextAngle)
						TextAngle.Tag = "SB_OFF"
					Else
						TextAngle = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_SCROLL_ON, Nothing, AddressOf OnAxisYTextAngle)
						TextAngle.Tag = "SB_ON"
					End If

				End If

				' This condition and the next one are the constant True, so the start value and
				' reference line items are always added for the Y axis.
				If True Then
					StartValue = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_Y_AXIS_START_VALUE, Nothing, AddressOf OnAxisYTextAngle)
					StartValue.Tag = "Y_MIN_START"
				End If

				If True Then
					' The parent has a handler too, but OnAxisYReferenceLine ignores its bare tag,
					' so only the four child items act.
					ReferenceLine = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0056_REFERENCE_LINE, Nothing, AddressOf OnAxisYReferenceLine)
					ReferenceLine.Tag = "Y_REFERENCE_LINE"
					Dim ReferenceLineLow As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_LOW, Nothing, AddressOf OnAxisYReferenceLine)
					ReferenceLineLow.Tag = "Y_REFERENCE_LINE_LOW"
					Dim ReferenceLineMid As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_MID, Nothing, AddressOf OnAxisYReferenceLine)
					ReferenceLineMid.Tag = "Y_REFERENCE_LINE_MID"
					Dim ReferenceLineHigh As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_HIGH, Nothing, AddressOf OnAxisYReferenceLine)
					ReferenceLineHigh.Tag = "Y_REFERENCE_LINE_HIGH"
					Dim ReferenceLineClear As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0055_REFERENCE_LINE_CLAER, Nothing, AddressOf OnAxisYReferenceLine)
					ReferenceLineClear.Tag = "Y_REFERENCE_LINE_CLEAR"
					If Not ReferenceLine Is Nothing Then
						ReferenceLine.DropDownItems.Add(ReferenceLineLow)
						ReferenceLine.DropDownItems.Add(ReferenceLineMid)
						ReferenceLine.DropDownItems.Add(ReferenceLineHigh)
						ReferenceLine.DropDownItems.Add(New ToolStripSeparator())
						ReferenceLine.DropDownItems.Add(ReferenceLineClear)

					End If

				End If

				' The label format item appears only when QueryGraph2DAllMember reports measures
				' shown as labels.
				If QueryGraph2DAllMember.IsMeasureAsLabel Then
					LabelsFormat = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0074_MEASURE_LABEL_FORMAT, Nothing, AddressOf OnAxisYFormatLabels)
					LabelsFormat.Tag = "LABELS_FORMAT"
				End If

			End If

			' The menu order is fixed: angles, then scroll toggle, start value, reference line and
			' label format, each optional item preceded by its own separator so that no separator
			' is added for an absent item.
			PopupMenu.Items.Add(ZOOMIn)
			If Not TextAngle Is Nothing Then
				PopupMenu.Items.Add(New ToolStripSeparator())
				PopupMenu.Items.Add(TextAngle)
			End If

			If Not StartValue Is Nothing Then
				PopupMenu.Items.Add(New ToolStripSeparator())
				PopupMenu.Items.Add(StartValue)
			End If

			If Not ReferenceLine Is Nothing Then
				PopupMenu.Items.Add(New ToolStripSeparator())
				PopupMenu.Items.Add(ReferenceLine)
			End If

			If Not LabelsFormat Is Nothing Then
				PopupMenu.Items.Add(New ToolStripSeparator())
				PopupMenu.Items.Add(LabelsFormat)
			End If

		End Sub

		''' <summary>
		''' Returns True unconditionally, so the scroll toggle is offered for both axes.
		''' </summary>
		Private Function ShouldIshowScrollBar() As Boolean
			Return True
		End Function

		''' <summary>
		''' Lets the user pick a number format for measure labels through FrmSelectFormat. The
		''' dialog is seeded with the stored format, or "FORMAT_DEFAULT" when none is saved, and
		''' with the range of the secondary Y axis (AxisY2). A cancelled dialog changes nothing;
		''' otherwise the format is saved and the chart rebuilt.
		''' </summary>
		Private Sub OnAxisYFormatLabels(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim elementWhatIsClicked As String = ""
			Dim AxisYLowerBound As Double = 0

			mvarIQueryGraph2DStyle = Me

			Dim MeasureFormat As String = ""
			Dim MeasureHeader As String = ""

			' The dialog is built for the measure that QueryMeasuresInMDX returns for
			' Measure2UniqueName.
			Dim Dlg As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectFormat("A", "MeasureAsLabelFormat", QueryGraph2DAllMember.QueryMeasuresInMDX(QueryGraph2DAllMember.Measure2UniqueName))
			Dlg.GrafMaxValue = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max
			Dlg.GrafMinValue = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Min

			If QueryStaticResult.DoWeHaveMeasureAsLabelFormat Then
				Dlg.SetCurrentMeasureFormat(QueryStaticResult.MeasureAsLabelFormat)
			Else
				Dlg.SetCurrentMeasureFormat("FORMAT_DEFAULT")
			End If

			Dlg.ImageList16 = ImageList16

			Dlg.SetButtonIcons()
			Dlg.ShowDialog(Me)

			Dim frmCancel As Boolean = False, ToDefault As Boolean = False

			' Only DialogResult OK counts; any other result, including closing the window, is
			' treated as cancel.
			If Dlg.DialogResult = Windows.Forms.DialogResult.OK Then
				MeasureFormat = Dlg.MeasureFormat
				ToDefault = Dlg.ValueResetedToDefault
			Else
				frmCancel = True
			End If

			Dlg.Close()
			Dlg.Dispose()
			Dlg = Nothing

			If frmCancel Then Exit Sub

			' On reset the style store still receives the returned format string while its flag is
			' False, and QueryStaticResult's format is emptied; otherwise both stores get the
			' format with the flag True.
			If ToDefault Then
				CubePlayerResultsTableSource.IQueryTableStyle.SetValue("MeasureAsLabelFormat", MeasureFormat)
				CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveMeasureAsLabelFormat", False)
				QueryStaticResult.DoWeHaveMeasureAsLabelFormat = False
				QueryStaticResult.MeasureAsLabelFormat = ""
			Else
				CubePlayerResultsTableSource.IQueryTableStyle.SetValue("MeasureAsLabelFormat", MeasureFormat)
				CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveMeasureAsLabelFormat", True)
				QueryStaticResult.DoWeHaveMeasureAsLabelFormat = True
				QueryStaticResult.MeasureAsLabelFormat = MeasureFormat
			End If

			QueryGraph2DAllMember.InitialiseChart2d(Grid)

		End Sub


#End Region

	End Class

#End Region

End Namespace
