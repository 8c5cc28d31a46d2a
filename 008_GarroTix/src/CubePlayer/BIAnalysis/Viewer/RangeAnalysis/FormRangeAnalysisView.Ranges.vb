' Builds and edits a grid of value ranges for the form's range measure, where each row shows a
' range's low bound, a colored selection checkbox, its high bound and its row count. The Range
' object is stored in the row's UserData, so edits and deletions can be traced back to
' RangeMeasure.Ranges. PrepareRangeGrid rebuilds the whole grid from that list and sets the
' min/max input controls from the measure's format string. The ribbon handlers for auto range,
' add, delete, check all and uncheck all change the list or the grid, and each of them ends by
' calling CheckValues, either directly or through PrepareRangeGrid. Heavy setup runs once, on the
' form's first activation, guarded by mvarPrepare.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Resources
Imports System.Windows

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Input
Imports C1.Win.C1Preview

Imports GarroTix
Imports GarroTix.CP3.Adomd
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility
Imports GarroTix.Utility.Notification
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.Base
Imports GarroTix.Common.Definitions
Imports GarroTix.Common.Forms.Base
Imports GarroTix.CP3.Analysis
Imports GarroTix.CubePlayer.WinForms
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
	Partial Public Class FormRangeAnalysisView
		Inherits C1RibbonForm


#Region " Declarations "

#End Region

#Region " Private Procedures "

		Private Sub PrepareRangeGrid()

			' Records whether BeginUpdate has been called, so that the error handler can release
			' the grid's frozen painting state only when it is actually pending.
			Dim MyIsUpdating As Boolean = False

			Try
				' Make a drawing grid
				' First we clear and dump the object's contents to screen
				Call GridHelperClass.ClearGrid(Me.GridRange)
				Call GridHelperClass.ClearGridStyles(Me.GridRange)

				' Holds each Styles object
				Dim NavigationStyle As C1.Win.C1FlexGrid.CellStyle
				Dim FixedRowStyle As C1.Win.C1FlexGrid.CellStyle
				Dim FixedColStyle As C1.Win.C1FlexGrid.CellStyle
				Dim RangeColStyle As C1.Win.C1FlexGrid.CellStyle
				Dim ColorColStyle As C1.Win.C1FlexGrid.CellStyle
				Dim MeasureColStyle As C1.Win.C1FlexGrid.CellStyle

				Me.GridRange.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
				Me.GridRange.Styles.EmptyArea.BackColor = Color.LightSteelBlue

				' Each column style is built from scratch with a regular copy of the grid font,
				' because ClearGridStyles has just removed the previous ones.
				FixedRowStyle = Me.GridRange.Styles.Add("FixedRow")
				FixedRowStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
				FixedRowStyle.BackColor = Color.DarkBlue
				FixedRowStyle.ForeColor = Color.White
				FixedRowStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

				FixedColStyle = Me.GridRange.Styles.Add("FixedCol")
				FixedColStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
				FixedColStyle.BackColor = Color.DarkBlue
				FixedColStyle.ForeColor = Color.White
				FixedColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

				MeasureColStyle = Me.GridRange.Styles.Add("RangeCol")
				MeasureColStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
				MeasureColStyle.BackColor = Color.White
				MeasureColStyle.ForeColor = Color.Black
				MeasureColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
				' The From column uses the measure's own format string, so low bounds display the
				' same way the measure's values do.
				MeasureColStyle.Format = Me.RangeMeasure.QueryMeasure.FormatString

				ColorColStyle = Me.GridRange.Styles.Add("ColorCol")
				ColorColStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
				ColorColStyle.BackColor = Color.White
				ColorColStyle.ForeColor = System.Drawing.SystemColors.ControlText
				ColorColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
				' Giving the column a Boolean data type makes the grid render the Color cells as
				' checkboxes bound to each range's IsSelected flag.
				ColorColStyle.DataType = Type.GetType("System.Boolean")
				ColorColStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

				RangeColStyle = Me.GridRange.Styles.Add("RangeCol")
				RangeColStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
				RangeColStyle.BackColor = Color.White
				RangeColStyle.ForeColor = Color.Black
				RangeColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
				RangeColStyle.Format = Me.RangeMeasure.QueryMeasure.FormatString

				NavigationStyle = Me.GridRange.Styles.Add("BooleanCol")
				NavigationStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
				NavigationStyle.BackColor = Color.White
				NavigationStyle.ForeColor = Color.Black
				NavigationStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

				With GridRange
					.BeginUpdate()
					MyIsUpdating = True
					' All counts are reset to zero first, so no rows, columns or fixed settings
					' from an earlier build survive the rebuild.
					.Rows.Count = 0
					.Rows.Fixed = 0
					.Cols.Count = 0
					.Cols.Fixed = 0
					.Clear()

					.Styles.EmptyArea.BackColor = Color.LightSteelBlue
					.Rows.Count = 1
					' The layout has five columns: 0 holds the row number, 1 From, 2 the Color
					' checkbox, 3 To, and 4 the Rows count, all under one fixed header row.
					.Cols.Count = 5
					.Rows.Fixed = 1
					.Cols.Fixed = 1
					.Cols(0).Width = 30
					.Cols(1).Width = 130
					.Cols(2).Width = 120
					.Cols(3).Width = 130
					.Cols(4).Width = 50
					.Rows(0).Style = FixedRowStyle
					.Cols(0).Style = FixedColStyle

					.SetCellStyle(0, 0, FixedColStyle)

					.Cols(1).Style = MeasureColStyle
					.Cols(2).Style = ColorColStyle
					.Cols(3).Style = RangeColStyle
					.Cols(4).Style = NavigationStyle

					.Item(0, 0) = "No"
					.Item(0, 1) = "From"
					.Item(0, 2) = "Color"
					.Item(0, 3) = "To"
					.Item(0, 4) = "Rows"

					.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
					.Row = 0

					Dim r As Integer
					' Data rows are added only when ranges exist; otherwise the grid keeps just
					' its header row.
					If Me.RangeMeasure IsNot Nothing AndAlso Me.RangeMeasure.Ranges.Count > 0 Then

						r = 1
						For Each MyRange As Range In Me.RangeMeasure.Ranges

							.Rows.Count += 1
							' Rows are numbered from 1 in list order, so three ranges produce rows
							' numbered 1, 2 and 3.
							.Item(.Rows.Count - 1, 0) = r
							.Item(.Rows.Count - 1, 1) = MyRange.LowValue
							.Item(.Rows.Count - 1, 3) = MyRange.HighValue
							.Item(.Rows.Count - 1, 4) = MyRange.RangeRows.Count
							.Item(.Rows.Count - 1, 2) = MyRange.IsSelected
							' Each range's own style goes on its checkbox cell, which is how every
							' range shows its own color.
							.SetCellStyle(.Rows.Count - 1, 2, MyRange.Style)

							' The delete handler depends on this link to find which list entry a
							' grid row represents.
							.Rows(.Rows.Count - 1).UserData = MyRange

							r = r + 1
						Next

						.Row = 1

					End If

					.Cols(0).AllowMerging = True
					Dim i As Integer

					' Auto-sizing runs after the rows are filled, so the final widths fit the
					' content rather than the preset widths above.
					For i = 0 To .Cols.Count - 1
						.AutoSizeCol(i)
					Next

					.EndUpdate()
					MyIsUpdating = False

				End With

				Me.GridRange.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row

				' A data row is selected only when one exists, because row 0 is the fixed header.
				If Me.GridRange.Rows.Count > 1 Then
					Me.GridRange.Rows(1).Selected = True
				End If

				Me.C1MinimumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
				Me.C1MaximumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat

				' A format is treated as a percentage when it contains "%" or equals "p" or
				' "percent", case-insensitively. In that case the edit formats also end in "%", so
				' a format such as "0.0%" keeps the percent sign while the user types.
				If (Me.RangeMeasure.QueryMeasure.FormatString.Contains("%")) Or
				   (Me.RangeMeasure.QueryMeasure.FormatString.ToLower = "p") Or
				   (Me.RangeMeasure.QueryMeasure.FormatString.ToLower = "percent") Then

					Me.C1MinimumValue.CustomFormat = Me.RangeMeasure.QueryMeasure.FormatString
					Me.C1MaximumValue.CustomFormat = Me.RangeMeasure.QueryMeasure.FormatString
					Me.C1MinimumValue.EditFormat.CustomFormat = "#,###,###,###,###,###,###0.00#######%"
					Me.C1MaximumValue.EditFormat.CustomFormat = "#,###,###,###,###,##0.00#########%"

				Else

					Me.C1MinimumValue.CustomFormat = Me.RangeMeasure.QueryMeasure.FormatString
					Me.C1MaximumValue.CustomFormat = Me.RangeMeasure.QueryMeasure.FormatString

					' The named formats "Currency" and "Standard" are mapped to the .NET patterns
					' "c" and "#,##0.00"; any other string is used as it stands.
					If Me.RangeMeasure.QueryMeasure.FormatString.ToUpper = "CURRENCY" Then
						Me.C1MinimumValue.DisplayFormat.CustomFormat = "c"
						Me.C1MaximumValue.CustomFormat = "c"
					ElseIf Me.RangeMeasure.QueryMeasure.FormatString.ToUpper = "STANDARD" Then
						Me.C1MinimumValue.DisplayFormat.CustomFormat = "#,##0.00"
						Me.C1MaximumValue.CustomFormat = "#,##0.00"
					Else
						Me.C1MinimumValue.DisplayFormat.CustomFormat = Me.RangeMeasure.QueryMeasure.FormatString
						Me.C1MaximumValue.DisplayFormat.CustomFormat = Me.RangeMeasure.QueryMeasure.FormatString
					End If
					' Edit formats always show at least two decimals and allow further optional
					' digits.
					Me.C1MinimumValue.EditFormat.CustomFormat = "#,###,###,###,###,###,###0.00#######"
					Me.C1MaximumValue.EditFormat.CustomFormat = "#,###,###,###,###,##0.00#########"
				End If

			Catch ex As Exception
				If MyIsUpdating Then
					Me.GridRange.EndUpdate()
				End If
				System.Windows.Forms.MessageBox.Show(ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			End Try

			' CheckValues runs even when the rebuild failed, after the error message has been
			' shown.
			Call Me.CheckValues()

		End Sub

		''' <summary>
		''' Clears the selected-range grid, the chart, or both (the default). Each part sits in its
		''' own Try, so a failure in one part never prevents the other from being cleared, and
		''' errors are discarded.
		''' </summary>
		Private Sub ClearAxisControls(Optional ByVal MyClearGrid As Boolean = True, Optional ByVal MyClearGraph As Boolean = True)

			If MyClearGrid Then

				Try
					Me.GridRangeSelected.Tag = Nothing
					Call GridHelperClass.ClearGrid(Me.GridRangeSelected)
					Call GridHelperClass.ClearGridStyles(Me.GridRangeSelected)
					Me.GridRangeSelected.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
					Me.GridRangeSelected.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

				Catch ex As Exception

				End Try

			End If

			If MyClearGraph Then

				Try
					' Both chart groups are emptied, and the header is hidden along with its text.
					Me.Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList.Clear()
					Me.Graph2DSeriesX.ChartGroups(1).ChartData.SeriesList.Clear()

					Me.Graph2DSeriesX.Header.Text = ""
					Me.Graph2DSeriesX.Header.Visible = False

				Catch ex As Exception

				End Try

			End If

		End Sub

		''' <summary>
		''' Returns the delimiter repeated once per level depth of the member, for use as
		''' indentation. For example, depth 2 with the default delimiter gives two spaces, and depth
		''' 0 gives an empty string.
		''' </summary>
		Private Function GetTokenSpace(ByRef Mymember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal MyDelimiter As String = " ") As String

			Dim i As Integer
			Dim MySpace As String = String.Empty

			If Mymember.LevelDepth = 0 Then
				Return String.Empty
			Else
				For i = 1 To Mymember.LevelDepth
					MySpace &= MyDelimiter
				Next
				Return MySpace
			End If

		End Function

#End Region

#Region " Event Handlers "

		Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

			' Because mvarPrepare is cleared here, InitialiseControlState runs only on the first
			' activation. The main form shows a wait cursor and a status text while it runs.
			If mvarPrepare Then
				FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
				FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00102_RA_VIEW)
				mvarPrepare = False

				Me.VisualStyle = FormMain.MainForm.VisualStyle

				Me.InitialiseControlState()
				FormMain.MainForm.SetPanelStatus("")
				FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
			End If

		End Sub

		Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		End Sub

		''' <summary>
		''' Asks the range measure to generate distribution ranges under the trimmed group name, but
		''' only when range data is present. Errors are discarded, and the grid is always rebuilt
		''' afterwards.
		''' </summary>
		Private Sub OnRBAutoRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBAutoRange.Click

			Try
				If Me.RangeMeasure IsNot Nothing AndAlso Me.RangeMeasure.RangeData IsNot Nothing Then
					Me.RangeMeasure.PrepareDistributionRanges(Me.GridRange, txtGroupName.Text.Trim)
				End If
			Catch ex As Exception

			End Try

			Call Me.PrepareRangeGrid()

		End Sub

		''' <summary>
		''' Removes the range in the current grid row from both RangeMeasure.Ranges and the grid,
		''' then renumbers the rows and auto-sizes the columns.
		''' </summary>
		Private Sub OnRBDeleteRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBDeleteRange.Click

			Dim r As Integer
			Dim c As Integer
			Dim MyRange As Range

			Try


				r = 0
				c = 0

				' r keeps the top row of the selection so that a nearby row can be reselected
				' after the removal.
				r = Me.GridRange.Selection.r1
				c = Me.GridRange.Selection.r2

				r = Me.GridRange.Selection.r1
				c = Me.GridRange.Selection.r2

				If Not Me.RangeMeasure Is Nothing Then
					With Me.GridRange
						.Redraw = False

						If .Row > 0 Then
							' Rows without a Range in UserData are left untouched.
							If ((.Rows(Me.GridRange.Row).UserData Is Nothing) OrElse (Not (.Rows(Me.GridRange.Row).UserData.GetType() Is GetType(Range)))) Then

							Else

								MyRange = CType(Me.GridRange.Rows(Me.GridRange.Row).UserData, Range)
								Me.RangeMeasure.Ranges.Remove(MyRange)
								.RemoveItem(.Row)
								' Example: deleting row 2 of 3 leaves Rows.Count at 3 including
								' the header; because r = 2 is less than 3, row 2 (formerly row 3)
								' is selected. Deleting row 3 of 3 gives r = 3, which is not less
								' than 3, so the selection falls back to row 1.
								If .Row > 0 AndAlso r < Me.GridRange.Rows.Count Then
									.Row = r
									.Select(r, 1, r, 4)
								ElseIf .Row > 0 Then
									.Row = 1
									.Select(1, 1, 1, 4)

								End If
							End If

						End If

						' Renumbers column 0 as strings from 1 upward, so deleting the middle row
						' of rows 1, 2, 3 leaves rows numbered 1 and 2.
						If .Rows.Count > 0 Then
							Dim r2 As Integer
							Dim ub As Integer
							r2 = 1
							For ub = 1 To .Rows.Count - 1
								.Item(r2, 0) = CStr(r2)
								r2 += 1
							Next
						End If

						For c = 0 To .Cols.Count - 1
							.AutoSizeCol(c)
						Next

						.Redraw = True
					End With

				End If

			Catch ex As Exception

			End Try

			Call Me.CheckValues()

		End Sub

		''' <summary>
		''' Appends a new range with its own style. Its bounds start at 0, are then replaced by the
		''' statistics' Min and Max when statistics exist, and finally the low bound is taken from
		''' the last range's high bound. For example, a last high of 100 and a Max of 500 give a new
		''' range from 100 to 500.
		''' </summary>
		Private Sub OnRBAddRange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBAddRange.Click
			Dim i As Integer
			Dim MyRange As Range
			If Not Me.RangeMeasure Is Nothing Then
				With Me.GridRange
					.Redraw = False
					.Rows.Count += 1

					MyRange = New Range

					Dim MyStyle As C1.Win.C1FlexGrid.CellStyle

					' The style is keyed by the range's ID, so each range's checkbox cell can
					' carry its own color independently.
					MyStyle = Me.GridRange.Styles.Add(MyRange.ID)
					MyStyle.Font = New Font(Me.GridRange.Font, System.Drawing.FontStyle.Regular)
					MyStyle.BackColor = Color.Bisque
					MyStyle.ForeColor = Color.Black
					MyStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
					MyStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
					MyRange.LowValue = 0R
					MyRange.HighValue = 0R
					MyRange.IsSelected = True
					MyRange.IsFound = False
					MyRange.Style = MyStyle

					If Me.RangeMeasure IsNot Nothing AndAlso Me.RangeMeasure.DescriptiveStatistics IsNot Nothing Then
						MyRange.LowValue = Me.RangeMeasure.DescriptiveStatistics.Min
						MyRange.HighValue = Me.RangeMeasure.DescriptiveStatistics.Max
					End If

					If Me.RangeMeasure.Ranges.Count > 0 Then
						Try
							MyRange.LowValue = Me.RangeMeasure.Ranges(Me.RangeMeasure.Ranges.Count - 1).HighValue
						Catch ex As Exception
							MyRange.LowValue = 0R
						End Try
					End If

					Me.RangeMeasure.Ranges.Add(MyRange)

					' The row number equals the count of data rows, which matches the numbering
					' PrepareRangeGrid uses.
					.Item(.Rows.Count - 1, 0) = .Rows.Count - 1
					.Item(.Rows.Count - 1, 1) = MyRange.LowValue
					.Item(.Rows.Count - 1, 3) = MyRange.HighValue
					.Item(.Rows.Count - 1, 4) = MyRange.RangeRows.Count
					.Item(.Rows.Count - 1, 2) = MyRange.IsSelected
					.SetCellStyle(.Rows.Count - 1, 2, MyRange.Style)

					.Rows(.Rows.Count - 1).UserData = MyRange

					For i = 0 To .Cols.Count - 1
						.AutoSizeCol(i)
					Next

					.Row = .Rows.Count - 1
					.Redraw = True

				End With

			End If

			Call Me.CheckValues()

		End Sub

		Private Sub OnRBCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBCheckAll.Click

			' The flag stays raised while every checkbox cell is set to True. Because the Catch
			' discards errors, the flag is always lowered again afterwards.
			mvarIsPreparingRangeGrid = True

			Try
				With Me.GridRange
					If .Rows.Count > 1 Then
						Dim i As Integer
						For i = 1 To .Rows.Count - 1
							GridRange.Item(i, 2) = True
						Next

						.Row = 1
					End If
				End With

			Catch ex As Exception

			End Try

			mvarIsPreparingRangeGrid = False

			Call Me.CheckValues()
		End Sub

		Private Sub OnRBUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBUncheckAll.Click

			' Same as check all, but clears every checkbox cell instead.
			mvarIsPreparingRangeGrid = True

			Try
				With Me.GridRange
					If .Rows.Count > 1 Then
						Dim i As Integer
						For i = 1 To .Rows.Count - 1
							GridRange.Item(i, 2) = False
						Next

						.Row = 1
					End If
				End With

			Catch ex As Exception

			End Try

			mvarIsPreparingRangeGrid = False

			Call Me.CheckValues()
		End Sub

		''' <summary>
		''' Keeps at least one of the two settings toggles pressed: if a click leaves both
		''' unpressed, the clicked toggle is pressed again, or toggle 1 if the sender is some other
		''' control. Nothing happens while mvarFirstPass is set.
		''' </summary>
		Private Sub OnRBRangeSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBRangeSettings1.Click, RBRangeSettings2.Click

			Dim MyButton As RibbonToggleButton

			If mvarFirstPass Then
				'DO NOTHING
			Else

				If Not (RBRangeSettings1.Pressed) AndAlso
					  Not (RBRangeSettings2.Pressed) Then
					If sender.GetType Is GetType(RibbonToggleButton) Then
						MyButton = CType(sender, RibbonToggleButton)
						MyButton.Pressed = True
					Else
						RBRangeSettings1.Pressed = True
					End If

				End If
			End If

		End Sub

		Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")

			Me.SBPanelStatus.Text = MyText

			' The progress bar sits at 50 while a status text is shown and drops to 0 when the
			' text is empty.
			If Me.SBPanelStatus.Text = "" Then
				Me.SBPanelProgressBar.Value = 0
			Else
				Me.SBPanelProgressBar.Value = 50
			End If

			' Forces the status bar to repaint at once, so the new text and progress value become
			' visible immediately.
			Me.CPStatusbar.Refresh()
		End Sub

#End Region

	End Class
End Namespace
