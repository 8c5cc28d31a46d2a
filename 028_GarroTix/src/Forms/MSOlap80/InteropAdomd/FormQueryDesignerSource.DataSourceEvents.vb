' Reacts to every property-change notification raised by the row, column, measure and filter data
' sources of the query designer. It turns each notification into an edit of the axis function
' lists, a move of hierarchies between areas, or a rebuild of the MDX layout. One handler
' dispatches on the PropertyEnum value. Many branches open a FormOlapFunctionSelector, add the
' resulting parser function to the row or column function selector, and then call the handler
' again with ItemAdded and no data, so that one shared rebuild path reorganises dimensions,
' refreshes toolbars and regenerates the NonEmpty or NonEmpty cross join query. Checks before the
' dialogs refuse a second Generate on an axis and refuse Generate next to Contribution. Each path
' that does not leave early ends by sorting or repainting the sender, updating the organize button
' images and resetting the cursor.
Option Explicit On

#Region "Imports"
Imports System.ComponentModel.Design
Imports System.Xml.Serialization

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.FormOlapFunctionSelector
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.MiniGraph
#End Region


Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource

    Inherits FormQueryResultsSource

	''' <summary>
	''' The form's own calls, which pass a property with no data.
	''' </summary>
	Protected Sub OnQueryDesignerDataSource(MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource, ByVal MyProperty As QueryDesignerDataSource.PropertyEnum)
		' Forwards with Nothing as data, so branches that need MyData exit at once, and the
		' ItemAdded path skips its compatibility step for measures and hierarchies.
		OnQueryDesignerDataSource(MySender, MyProperty, Nothing)
	End Sub

	''' <summary>
	''' Handles PropertyChanged from all four data sources and is also called directly by this form.
	''' MyProperty selects the branch, and MyData carries that branch's payload: a ParserFunction, a
	''' clipboard string, an ArrayList of dragged ListViewItems, a measure, a hierarchy, a dimension
	''' or a cube. Each branch checks the runtime type before casting. An early Exit Sub skips the
	''' final sort, repaint, icon update and cursor reset.
	''' </summary>
	Protected Overridable Sub OnQueryDesignerDataSource(MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource, ByVal MyProperty As QueryDesignerDataSource.PropertyEnum, ByRef MyData As Object) Handles mvarRowDataSource.PropertyChanged, mvarColumnDataSource.PropertyChanged, mvarMeasureDataSource.PropertyChanged, mvarFilterDataSource.PropertyChanged

		' A sender with an undefined data type empties the MDX command text and does nothing else,
		' not even the repaint at the end.
		If MySender.DataType = QueryDesignerDataSource.DataTypeEnum.Undefined Then
			QueryEditorSource.MdxCommand = ""
			Exit Sub
		End If

		' b_Refresh decides at the end whether the sender's elements are sorted before repainting;
		' branches that change the layout set it.
		Dim b_Refresh As Boolean = False
		Dim nonEmptyCrossjoin As Boolean = False
		' MyAxis becomes "Row" or "Column" in the Generate branches and stays empty when the
		' sender is neither axis.
		Dim MyAxis As String = ""

		' A request to switch Generate on is rewritten to ItemAdded first. After the dialog
		' handling below, the Select Case therefore still runs the ItemAdded rebuild, whether the
		' dialog was confirmed or cancelled.
		If MyProperty = QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateTrue Then
			MyProperty = QueryDesignerDataSource.PropertyEnum.ItemAdded

			If MySender.DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
				MyAxis = "Row"

				Dim MessageText As String
				Dim G1 As Boolean
				Dim G3 As Boolean
				Dim UseGenerate As Boolean
				Dim MyStringCut() As String
				Dim function_ As String
				Dim nastaviteSmjer As Boolean

				' MessageText doubles as the function key passed to the selector dialog; the
				' checks below test its "Generate" prefix.
				MessageText = "Generate -" & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE

				'*******************************************************************************
				'Ako je vec uključen Generate.
				'*******************************************************************************
				G1 = False
				G3 = False

				' Scans every row function. G1 records an existing Generate, and any Contribution
				' aborts at once with a message and unticks the row Generate menu, so Generate is
				' never added beside Contribution on the rows.
				If mvarQueryRowFunctionSelector IsNot Nothing Then
					If mvarQueryRowFunctionSelector.ParserFunctions IsNot Nothing Then
						If mvarQueryRowFunctionSelector.ParserFunctions.Count > 0 Then
							For Each MyFunction As Parser.ParserFunction In mvarQueryRowFunctionSelector.ParserFunctions

								If MyFunction.FunctionName = "Generate" Then G1 = True

								If MyFunction.FunctionName = "Contribution" Then
									G3 = True
									MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE & vbNewLine &
													My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE_1 & vbNewLine _
													, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

									' Unticking the menu here undoes the user's click, because the
									' request that raised this event is being refused.
									RowDataSource.MenuUseGenerate.Checked = False
									Exit Sub
								End If
							Next
						End If
					End If
				End If
				'*******************************************************************************

				'-------------------------------------------------------------------------------
				UseGenerate = False
				MyStringCut = Split(MessageText, " -")
				If MyStringCut.Length > 0 Then
					function_ = MyStringCut(0)

					If function_ = "Contribution" Then
						If RowDataSource.MenuUseGenerate.Checked = True Then UseGenerate = True
					End If
				End If
				'-------------------------------------------------------------------------------

				'-------------------------------------------------------------------------------
				If UseGenerate = True Then
					MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_GENERATE_CONTRIBUTION & vbNewLine &
									My.Resources.CubePlayerLocalization.Z0012_GENERATE_CONTRIBUTION_1 & vbNewLine _
					, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

					Exit Sub
				End If
				'-------------------------------------------------------------------------------

				'*******************************************************************************
				If MessageText.StartsWith("Generate") AndAlso G1 = True Then
					MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED & " " &
					My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED_ROWS & vbNewLine &
					My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_CANNOT_APPLY_TWICE _
	, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Information)

					Exit Sub

				End If
				'*******************************************************************************

				Dim FunctionSelector_ As New FormOlapFunctionSelector(Me.QueryDesigner.Cube, MessageText, MessageText, "", G1, "Row", Nothing, False, Nothing)
				FunctionSelector_.ImageList16 = Me.ImageList16
				FunctionSelector_.ImageList16Olap = Me.ImageList16Olap
				FunctionSelector_.SetButtonIcons()
				' The name box is seeded by GetFunctionName from the row selector and the dialog's
				' default text; ShowDialog then blocks until the user closes it.
				FunctionSelector_.txtName.Text = GetFunctionName(mvarQueryRowFunctionSelector, FunctionSelector_.txtName.Text)
				FunctionSelector_.ShowDialog(Me)

				' Only a confirmed dialog adds the function. The form is closed and disposed
				' either way, and the local reference is cleared.
				If FunctionSelector_.DialogOk = True Then
					mvarQueryRowFunctionSelector.AddSetFunction(FunctionSelector_.ParserFunction)
					nastaviteSmjer = True
				End If

				FunctionSelector_.Close()
				FunctionSelector_.Dispose()
				FunctionSelector_ = Nothing

				' Re-entering with ItemAdded and no data rebuilds the layout with the new Generate
				' function in place.
				If nastaviteSmjer = True Then
					Me.OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)
				End If

			Else

				' The column branch follows the row branch against the column function selector.
				If MySender.DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
					MyAxis = "Column"

					Dim MessageText As String
					Dim G1 As Boolean
					Dim G3 As Boolean
					Dim nastaviteSmjer As Boolean

					MessageText = "Generate -" & My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE
					'*******************************************************************************
					'Ako je vec uključen Generate.
					'*******************************************************************************
					G1 = False
					G3 = False

					' Same scan on the column functions: an existing Contribution aborts and
					' unticks the column Generate menu; G1 records an existing Generate.
					If mvarQueryColumnFunctionSelector IsNot Nothing Then
						If mvarQueryColumnFunctionSelector.ParserFunctions IsNot Nothing Then
							If mvarQueryColumnFunctionSelector.ParserFunctions.Count > 0 Then
								For Each MyFunction As Parser.ParserFunction In mvarQueryColumnFunctionSelector.ParserFunctions

									If MyFunction.FunctionName = "Generate" Then G1 = True

									If MyFunction.FunctionName = "Contribution" Then
										G3 = True
										MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE & vbNewLine &
														My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE_1 & vbNewLine _
														, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

										ColumnDataSource.MenuUseGenerate.Checked = False
										Exit Sub

									End If
								Next
							End If
						End If
					End If

					'*******************************************************************************
					If MessageText.StartsWith("Generate") AndAlso G1 = True Then
						MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED & " " &
						My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED_COLUMNS & vbNewLine &
						My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_CANNOT_APPLY_TWICE _
	, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Information)

						Exit Sub

					End If
					'*******************************************************************************

					Dim FunctionSelector_ As New FormOlapFunctionSelector(Me.QueryDesigner.Cube, MessageText, MessageText, "", G1, "Column", Nothing, False, Nothing)
					FunctionSelector_.ImageList16 = Me.ImageList16
					FunctionSelector_.ImageList16Olap = Me.ImageList16Olap
					FunctionSelector_.SetButtonIcons()
					FunctionSelector_.txtName.Text = GetFunctionName(mvarQueryColumnFunctionSelector, FunctionSelector_.txtName.Text)
					FunctionSelector_.ShowDialog(Me)

					If FunctionSelector_.DialogOk = True Then
						mvarQueryColumnFunctionSelector.AddSetFunction(FunctionSelector_.ParserFunction)
						nastaviteSmjer = True
					End If

					FunctionSelector_.Close()
					FunctionSelector_.Dispose()
					FunctionSelector_ = Nothing

					' The nested rebuild passes RowDataSource as the sender, as every ItemAdded
					' re-entry in this handler does.
					If nastaviteSmjer = True Then
						Me.OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)
					End If

				End If
			End If
		End If

		'**************************************************

		If MyProperty = QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateFalse Then
			MyProperty = QueryDesignerDataSource.PropertyEnum.ItemAdded

			If MySender.DataType = QueryDesignerDataSource.DataTypeEnum.RowData Then
				MyAxis = "Row"
			Else
				If MySender.DataType = QueryDesignerDataSource.DataTypeEnum.ColumnData Then
					MyAxis = "Column"
				End If
			End If
			RemoveOneFunctionFromHereIfIsThereNoCondition(MyAxis, "Generate", False)
		End If

		' Dispatch on the possibly rewritten property. Branches that only edit function lists
		' return without setting b_Refresh; those that change the layout set it.
		Select Case MyProperty

			' A function chosen in a data source list is forwarded to the matching selector as
			' ItemSelected. A payload that is missing or not exactly a ParserFunction is ignored;
			' the row case below does the same.
			Case QueryDesignerDataSource.PropertyEnum.ColumnFunctionSelected
				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(Parser.ParserFunction) = False Then Exit Sub

				OnQueryDesignerFunctionSelector(mvarQueryColumnFunctionSelector, QueryDesignerFunctionSelector.PropertyEnum.ItemSelected, MyData)

			Case QueryDesignerDataSource.PropertyEnum.RowFunctionSelected
				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(Parser.ParserFunction) = False Then Exit Sub

				OnQueryDesignerFunctionSelector(mvarQueryRowFunctionSelector, QueryDesignerFunctionSelector.PropertyEnum.ItemSelected, MyData)

			' Deleted functions are removed from the matching selector, again only for an exact
			' ParserFunction payload.
			Case QueryDesignerDataSource.PropertyEnum.ColumnFunctionDeleted
				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(Parser.ParserFunction) = False Then Exit Sub

				mvarQueryColumnFunctionSelector.DeleteFunction(CType(MyData, Parser.ParserFunction))

			Case QueryDesignerDataSource.PropertyEnum.RowFunctionDeleted
				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(Parser.ParserFunction) = False Then Exit Sub

				mvarQueryRowFunctionSelector.DeleteFunction(CType(MyData, Parser.ParserFunction))

			' MyData is clipboard text naming a function to apply to the column axis, such as text
			' starting with "NonEmpty", "Contribution" or "Generate". An empty or non-string
			' payload ends the call.
			Case QueryDesignerDataSource.PropertyEnum.SwapFilterToColumn
				If MyData Is Nothing Then Exit Sub

				If MyData.GetType Is GetType(String) = False Then Exit Sub

				Dim ClipBoard As String = CType(MyData, String)
				Dim DialogOk As Boolean
				Dim G1 As Boolean = False

				If ClipBoard = "" Then Exit Sub

				'******************************** CHECK 2 *****************************************************
				If Not mvarQueryColumnFunctionSelector Is Nothing Then
					If Not mvarQueryColumnFunctionSelector.ParserFunctions Is Nothing Then
						If mvarQueryColumnFunctionSelector.ParserFunctions.Count > 0 Then
							For Each MyFunction As Parser.ParserFunction In mvarQueryColumnFunctionSelector.ParserFunctions
								If MyFunction.FunctionName = "Generate" Then G1 = True
							Next
						End If
					End If
				End If

				If ClipBoard.StartsWith("Generate") = True AndAlso G1 = True Then
					MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED & " " &
					My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED_COLUMNS & vbNewLine &
					My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_CANNOT_APPLY_TWICE _
, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Information)
					Exit Sub
				End If

				' For these three functions the column list is asked whether it holds tuples, with
				' True as the second argument; a True answer ends the request without adding
				' anything.
				If ClipBoard.StartsWith("NonEmpty") = True Or ClipBoard.StartsWith("Contribution") = True Or ClipBoard.StartsWith("Generate") = True Then
					If Me.ColumnDataSource.DoWeHaveTuples(Me.ColumnDataSource.ListViewControl, True, 0) = True Then Exit Sub
				End If

				'*********************************************************************************************

				Dim MyFunctionTupleMeasure As Server.Measure = Nothing
				' The measure found in the designer's functions and the tuple state, asked again
				' with False, go to the dialog together with the sender's DesignerClipboard.
				MyFunctionTupleMeasure = Me.CheckForMeasureInFunctions(QueryDesigner)

				Dim DoWeHaveTuples As Boolean = False
				DoWeHaveTuples = Me.ColumnDataSource.DoWeHaveTuples(Me.ColumnDataSource.ListViewControl, False, 0)

				Dim FunctionSelector_ As New FormOlapFunctionSelector(Me.QueryDesigner.Cube, ClipBoard, ClipBoard, "", G1, "Column", MyFunctionTupleMeasure, DoWeHaveTuples, MySender.DesignerClipboard)
				FunctionSelector_.ImageList16 = Me.ImageList16
				FunctionSelector_.ImageList16Olap = Me.ImageList16Olap
				FunctionSelector_.SetButtonIcons()
				' QTR receives the current QueryTableResult before the dialog is shown.
				FunctionSelector_.QTR = QueryTableResult
				FunctionSelector_.txtName.Text = GetFunctionName(mvarQueryColumnFunctionSelector, FunctionSelector_.txtName.Text)
				FunctionSelector_.ShowDialog(Me)

				If FunctionSelector_.DialogOk = True Then
					mvarQueryColumnFunctionSelector.AddSetFunction(FunctionSelector_.ParserFunction)
					DialogOk = True
				End If

				FunctionSelector_.Close()
				FunctionSelector_.Dispose()
				FunctionSelector_ = Nothing

				' DialogOk is a local copy taken before the form is disposed; it alone triggers
				' the ItemAdded rebuild.
				If DialogOk = True Then
					Me.OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)
				End If

			' Applies the clipboard function to the row axis: this case builds the dialog for
			' "Row" and adds the result to the row function selector.
			Case QueryDesignerDataSource.PropertyEnum.SwapRowToFilter
				If MyData Is Nothing Then Exit Sub

				If MyData.GetType Is GetType(String) = False Then Exit Sub

				Dim ClipBoard As String = CType(MyData, String)
				If ClipBoard = "" Then Exit Sub

				Dim G1 As Boolean = False
				Dim G1a As Boolean = False

				' When the rows already hold Contribution, a Generate request is refused and the
				' row Generate menu unticked, and a second Contribution is refused too. G1 records
				' an existing Generate for the check further down.
				If Not mvarQueryRowFunctionSelector Is Nothing Then
					If Not mvarQueryRowFunctionSelector.ParserFunctions Is Nothing Then
						If mvarQueryRowFunctionSelector.ParserFunctions.Count > 0 Then
							For Each MyFunction As Parser.ParserFunction In mvarQueryRowFunctionSelector.ParserFunctions
								If MyFunction.FunctionName = "Generate" Then G1 = True
								If MyFunction.FunctionName = "Contribution" Then
									G1a = True
									If ClipBoard.StartsWith("Generate") = True Then
										MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE & vbNewLine &
														My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_GENERATE_1 & vbNewLine _
														, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
										RowDataSource.MenuUseGenerate.Checked = False
										Exit Sub
									End If
									If ClipBoard.StartsWith("Contribution") = True Then
										MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CONTRIBUTION_ALREADY_APPLYED1 & " " _
										& My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED_ROWS & vbNewLine _
										& My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_CANNOT_APPLY_TWICE _
										, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Information)
										Exit Sub
									End If
								End If
							Next
						End If
					End If
				End If

				'**************************************** provjeri da nema Tuples *************************************
				If ClipBoard.StartsWith("NonEmpty") = True Or ClipBoard.StartsWith("Contribution") = True Or ClipBoard.StartsWith("Generate") = True Then
					If Me.RowDataSource.DoWeHaveTuples(Me.RowDataSource.ListViewControl, True, 0) = True Then Exit Sub
				End If
				'*****************************************************************************************************

				Dim nastaviteSmjer As Boolean

				Dim UseGenerate As Boolean = False
				' Split on " -" takes the function name from the clipboard text: "Contribution
				' -abc" gives "Contribution". Contribution is refused while the row Generate menu
				' is ticked.
				Dim MyString() As String = Split(ClipBoard, " -")
				Dim MyString2 As String
				If MyString.Length > 0 Then
					MyString2 = MyString(0)
					If MyString2 = "Contribution" Then
						If Me.RowDataSource.MenuUseGenerate.Checked = True Then UseGenerate = True
					End If
				End If
				If UseGenerate = True Then
					Me.Cursor = Cursors.Default
					MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_GENERATE_CONTRIBUTION & vbNewLine &
									My.Resources.CubePlayerLocalization.Z0012_GENERATE_CONTRIBUTION_1 & vbNewLine _
									, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
					Exit Sub
				End If

				' A second Generate on the rows is refused after the cursor is set back to
				' default.
				If ClipBoard.StartsWith("Generate") = True AndAlso G1 = True Then
					Me.Cursor = Cursors.Default
					MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED & " " &
					My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_ALREADY_APPLYED_ROWS & vbNewLine &
					My.Resources.CubePlayerLocalization.Z0012_FOR_EACH_CANNOT_APPLY_TWICE _
, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Information)
					Exit Sub
				End If

				' The wait cursor covers building the dialog. It is set back to default just
				' before ShowDialog and raised again for the rebuild.
				Me.Cursor = Cursors.WaitCursor

				Dim MyFunctionTupleMeasure As Server.Measure = Nothing
				MyFunctionTupleMeasure = Me.CheckForMeasureInFunctions(QueryDesigner)

				Dim DoWeHaveTuples As Boolean = False
				DoWeHaveTuples = Me.RowDataSource.DoWeHaveTuples(Me.RowDataSource.ListViewControl, False, 0)

				' The row dialog gets the same measure, tuple flag and designer clipboard inputs
				' as the column case, and QTR is set before the icons.
				Dim FunctionSelector_ As New FormOlapFunctionSelector(Me.QueryDesigner.Cube, ClipBoard, ClipBoard, "", G1, "Row", MyFunctionTupleMeasure, DoWeHaveTuples, MySender.DesignerClipboard)

				FunctionSelector_.QTR = QueryTableResult
				FunctionSelector_.ImageList16 = Me.ImageList16
				FunctionSelector_.ImageList16Olap = Me.ImageList16Olap
				FunctionSelector_.SetButtonIcons()
				FunctionSelector_.txtName.Text = GetFunctionName(mvarQueryRowFunctionSelector, FunctionSelector_.txtName.Text)
				Me.Cursor = Cursors.Default
				FunctionSelector_.ShowDialog(Me)

				If FunctionSelector_.DialogOk = True Then
					mvarQueryRowFunctionSelector.AddSetFunction(FunctionSelector_.ParserFunction)
					nastaviteSmjer = True
				End If

				' After the dialog the selector is sent back and this form brought to the front,
				' and only then is the selector closed and disposed.
				FunctionSelector_.SendToBack()
				Me.BringToFront()
				FunctionSelector_.Close()
				FunctionSelector_.Dispose()
				FunctionSelector_ = Nothing
				Me.Cursor = Cursors.WaitCursor

				' Rebuild only after a confirmed dialog, under the wait cursor that is cleared
				' afterwards.
				If nastaviteSmjer = True Then

					Me.OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)

				End If
				Me.Cursor = Cursors.Default

			' MyData is a filter description: an optional known prefix, the "||||" separator, then
			' the filter text. The prefix picks the function key passed to the selector, and every
			' occurrence of prefix plus separator is removed from the text. Without a known prefix
			' the key stays "Filter" and the text is used whole.
			Case QueryDesignerDataSource.PropertyEnum.ShowFilterAction
				If MyData Is Nothing Then Exit Sub

				If MyData.GetType Is GetType(String) = False Then Exit Sub

				Dim Separator As String = "||||"
				Dim ClipBoard As String = "Filter"
				Dim ClipBoardFilter As String = CType(MyData, String)

				Me.Cursor = Cursors.WaitCursor
				' Example: "IsolateTopCount||||abc" gives the key "TopCount" and the filter text
				' "abc", and "Order||||abc" gives the key "Order". The Isolate prefixes map to
				' shorter key names, while Hierarchize and Order keep their own.
				If ClipBoardFilter.StartsWith("Hierarchize") = True Then
					ClipBoard = "Hierarchize"
					ClipBoardFilter = Replace(ClipBoardFilter, ClipBoard & Separator, "")

				Else
					If ClipBoardFilter.StartsWith("Order") = True Then
						ClipBoard = "Order"
						ClipBoardFilter = Replace(ClipBoardFilter, ClipBoard & Separator, "")

					Else
						If ClipBoardFilter.StartsWith("IsolateTopCount") = True Then
							ClipBoard = "TopCount"
							ClipBoardFilter = Replace(ClipBoardFilter, "IsolateTopCount" & Separator, "")
						Else
							If ClipBoardFilter.StartsWith("IsolateTopPercent") = True Then
								ClipBoard = "TopPercent"
								ClipBoardFilter = Replace(ClipBoardFilter, "IsolateTopPercent" & Separator, "")
							Else
								If ClipBoardFilter.StartsWith("IsolateBottomCount") = True Then
									ClipBoard = "BottomCount"
									ClipBoardFilter = Replace(ClipBoardFilter, "IsolateBottomCount" & Separator, "")
								Else
									If ClipBoardFilter.StartsWith("IsolateBottomPercent") = True Then
										ClipBoard = "BottomPercent"
										ClipBoardFilter = Replace(ClipBoardFilter, "IsolateBottomPercent" & Separator, "")
									End If
								End If
							End If
						End If
					End If
				End If
				Me.Cursor = Cursors.Default

				If ClipBoard = "" Then
					Exit Sub
				End If
				Me.Cursor = Cursors.WaitCursor

				Dim G1 As Boolean = False
				Dim G2 As Boolean = False
				Dim G3 As Boolean = False
				Dim DialogOk As Boolean

				' This selector is never shown. It is created for the row axis, configured, and
				' then driven through OnButtonOkClick_External with the key and filter text. Its
				' ParserFunction is added to the row selector when it reports DialogOk, and the
				' form is disposed without Close.
				Dim FunctionSelector_ As New FormOlapFunctionSelector(Me.QueryDesigner.Cube, ClipBoard, ClipBoard, "", G2, "Row", Nothing, False, Nothing)
				FunctionSelector_.ImageList16 = Me.ImageList16
				FunctionSelector_.ImageList16Olap = Me.ImageList16Olap
				FunctionSelector_.SetButtonIcons()

				' Only a plain filter passes this test, since any recognised prefix replaces the
				' key. Param1 becomes " >= " when the filter text contains the "€OPERATOR€ >= "
				' marker and " <= " otherwise.
				If ClipBoard = "Isolate" Or ClipBoard = "Filter" Then

					If ClipBoardFilter.Contains("€OPERATOR€ >= ") = True Then FunctionSelector_.Param1 = " >= " Else FunctionSelector_.Param1 = " <= "

				End If

				FunctionSelector_.txtName.Text = GetFunctionName(mvarQueryRowFunctionSelector, FunctionSelector_.txtName.Text)

				' GetFunctionName seeds the name from the row selector before the external OK, so
				' the new function's name is set as with the shown dialogs.
				FunctionSelector_.OnButtonOkClick_External(Me, Nothing, ClipBoard, ClipBoardFilter)

				If FunctionSelector_.DialogOk = True Then
					mvarQueryRowFunctionSelector.AddSetFunction(FunctionSelector_.ParserFunction)
					DialogOk = True
				End If

				FunctionSelector_.Dispose()
				FunctionSelector_ = Nothing

				If DialogOk = True Then
					Me.OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)
				End If
				Me.Cursor = Cursors.Default

			' ClearDataArea's clear-all ends with ItemClearAll (OlapClearAll), a one-area clear raises
			' ItemsCleared, a list's move ItemMoved: the changed layout is rebuilt too. So is a
			' layout loaded (HasChanged), undone or redone (InitialiseDataSource, RefreshDataSource).
			Case QueryDesignerDataSource.PropertyEnum.ItemDeleted, QueryDesignerDataSource.PropertyEnum.ItemClearAll, QueryDesignerDataSource.PropertyEnum.ItemsCleared, QueryDesignerDataSource.PropertyEnum.ItemMoved, QueryDesignerDataSource.PropertyEnum.HasChanged, QueryDesignerDataSource.PropertyEnum.InitialiseDataSource, QueryDesignerDataSource.PropertyEnum.RefreshDataSource

				' With dimension-measure compatibility on, a deleted item always recomputes
				' compatibility; for the other properties in this group the payload type is
				' checked first.
				If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then

					If MyData Is Nothing Or MyProperty = QueryDesignerDataSource.PropertyEnum.ItemDeleted Then

						If MyProperty = QueryDesignerDataSource.PropertyEnum.ItemDeleted Then
							If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()
						End If

					Else

						If TypeOf MyData Is Server.Measure Or TypeOf MyData Is Server.CPMeasureGroup Then

							Select Case MyProperty

								Case QueryDesignerDataSource.PropertyEnum.ItemAdded
									Dim MyCPMeasureGroup As Server.CPMeasureGroup

									If TypeOf MyData Is Server.CPMeasureGroup Then
										MyCPMeasureGroup = CType(MyData, Server.CPMeasureGroup)
									Else

										Dim MyMeasure As Server.Measure

										MyMeasure = CType(MyData, Server.Measure)

										If MyMeasure.MeasureGroup.Name = "Default Group" Then
											MyCPMeasureGroup = MyMeasure.Level.DefaultMeasureGroups(MyMeasure.MeasureGroupName)
										Else
											MyCPMeasureGroup = MyMeasure.MeasureGroup
										End If

									End If

									If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()

								Case QueryDesignerDataSource.PropertyEnum.ItemDeleted

								Case QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateTrue
							End Select


						Else
							If TypeOf MyData Is Server.IHierarchy Then

								Select Case MyProperty

									Case QueryDesignerDataSource.PropertyEnum.ItemAdded

										If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()

									Case QueryDesignerDataSource.PropertyEnum.ItemDeleted

									Case QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateTrue
								End Select

							Else

							End If

						End If

					End If
				End If


				' Rebuild shared with the ItemAdded case below: clear stale axis functions,
				' reorganise dimensions and toolbars, order measures, then regenerate the NonEmpty
				' query. Everything runs inside one Try whose empty Catch silently ends the
				' rebuild on any error, though b_Refresh is still set afterwards.
				Dim b_ImaLi_GenerateNaAxise As Boolean = False
				Dim aAxisGenerate_Col As Boolean = False
				Dim bHierarchy As Boolean = False

				Try
					If Not RowDataSource Is Nothing Then
						If Not RowDataSource.MenuUseGenerate Is Nothing Then
							b_ImaLi_GenerateNaAxise = IfGenerateIsOnAxisDefined("Row")

							' With the row Generate menu ticked, a True result from
							' IsContributionThenExit(True) stops the whole handler before any
							' rebuild or repaint.
							If RowDataSource.MenuUseGenerate.Checked = True Then
								Dim G3 As Integer = 0
								bHierarchy = Me.IsContributionThenExit(True)

								If bHierarchy = True Then Exit Sub

							End If

						End If

						' An axis whose list is empty has all its functions cleared; otherwise
						' ClearHierarchyAndFunctions is called for it. The columns get the same
						' choice below.
						If RowDataSource.ListViewControl.Items.Count = 0 Then
							Me.ClearFunctionsOnAxis("Row")
						Else
							Me.ClearHierarchyAndFunctions("Row")
						End If

					End If

					If Not ColumnDataSource Is Nothing Then
						If ColumnDataSource.ListViewControl.Items.Count = 0 Then
							Me.ClearFunctionsOnAxis("Column")
						Else
							Me.ClearHierarchyAndFunctions("Column")
						End If
					End If


					' The column Generate lookup runs whenever the column menu exists.
					If Not ColumnDataSource.MenuUseGenerate Is Nothing Then
						aAxisGenerate_Col = IfGenerateIsOnAxisDefined("Column")
					End If

					Dim RowArray As New GarroTix.Strings.CPStrings
					Dim ColumnArray As New GarroTix.Strings.CPStrings

					If Not mvarRowDataSource Is Nothing Then

						' The row layout is collected with the key "Row" and the column layout
						' below with "Col", while IfGenerateIsOnAxisDefined and the clear helpers
						' take "Column"; each helper keeps its own key.
						RowArray = Me.OrganiseDimensionsCollect("Row")
						mvarRowDataSource.PrepareSetToolbar(Me)


						' Measure order on rows is prepared only when measures sit on the rows and
						' the axis has parser objects or, failing that, hierarchies; with neither,
						' PrepareDimensionOrderRows is skipped. The columns follow the same rule.
						If IsMeasureInRow = True AndAlso QueryDesigner.RowParserObjects.Count > 0 Then
							Me.PrepareDimensionOrderRows(RowArray)
						Else
							If IsMeasureInRow = True AndAlso RowDataSource.CPHeirarchies.Count > 0 Then
								Me.PrepareDimensionOrderRows(RowArray)
							End If
						End If

					End If


					If Not mvarColumnDataSource Is Nothing Then
						ColumnArray = Me.OrganiseDimensionsCollect("Col")
						mvarColumnDataSource.PrepareSetToolbar(Me)


						If IsMeasureInColumn = True AndAlso QueryDesigner.ColumnParserObjects.Count > 0 Then
							Me.PrepareDimensionOrderColumns(ColumnArray)
						Else
							If IsMeasureInColumn = True AndAlso ColumnDataSource.CPHeirarchies.Count > 0 Then
								Me.PrepareDimensionOrderColumns(ColumnArray)
							End If
						End If

					End If

					' The measure and filter toolbars are refreshed too, so the toolbars of all
					' four areas match the new layout.
					If Not mvarMeasureDataSource Is Nothing Then
						mvarMeasureDataSource.PrepareSetToolbar(Me)
					End If

					If Not mvarFilterDataSource Is Nothing Then
						mvarFilterDataSource.PrepareSetToolbar(Me)
					End If

					' IsNonEmptyCrossJoin chooses between the cross join and the plain NonEmpty
					' generators. In both, a row Contribution found by
					' IsContributionThenExit(False), together with measures on columns, switches
					' to the SubTotal variant.
					If IsNonEmptyCrossJoin = True Then

						Dim IfContributionThenExit As Boolean = False

						Dim G3 As Integer = 0
						If Not QueryRowFunctionSelector Is Nothing Then
							If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
								IfContributionThenExit = Me.IsContributionThenExit(False)
							End If
						End If

						' In the cross join path that combination also shows a warning built from
						' four resource lines before the SubTotal query is prepared.
						If IsMeasureInColumn = True AndAlso IfContributionThenExit = True Then

							Dim MessageText As String = ""
							MessageText = "" & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution_1 & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution_2 & vbNewLine

							MessageText = MessageText & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution_3 & vbNewLine

							MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

							OnPrepareNonEmptyCrossJoinSubTotal()
						Else
							OnPrepareNonEmptyCrossJoin()
						End If
					Else

						Dim IfContributionThenExit As Boolean = False

						Dim G3 As Integer = 0
						If Not QueryRowFunctionSelector Is Nothing Then
							If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
								IfContributionThenExit = Me.IsContributionThenExit(False)
							End If
						End If

						Try
							If IsMeasureInColumn = True AndAlso IfContributionThenExit = True Then
								OnPrepareNonEmptySubTotal()
							Else
								OnPrepareNonEmpty()
							End If
						Catch ex As Exception
							' Errors from the NonEmpty preparation are shown in a message box
							' rather than rethrown, so the Generate removals below still run.
							MessageBox.Show("X" & ex.Message, "C", System.Windows.Forms.MessageBoxButtons.OK)
						End Try

						' Only the plain NonEmpty path strips Generate from both axes afterwards;
						' the cross join path leaves it on.
						RemoveOneFunctionFromHereIfIsThere("Row", "Generate", False)
						RemoveOneFunctionFromHereIfIsThere("Column", "Generate", False)
					End If

				Catch ex As Exception

				End Try

				nonEmptyCrossjoin = True
				b_Refresh = True

			Case QueryDesignerDataSource.PropertyEnum.ItemAdded, QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateTrue

				' Adding a measure, a measure group or a hierarchy recomputes dimension-measure
				' compatibility; a Nothing payload, as sent by the internal re-entries, skips it.
				If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then

					If MyData Is Nothing Or MyProperty = QueryDesignerDataSource.PropertyEnum.ItemDeleted Then

						If MyProperty = QueryDesignerDataSource.PropertyEnum.ItemDeleted Then
							If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()
						End If

					Else

						If TypeOf MyData Is Server.Measure Or TypeOf MyData Is Server.CPMeasureGroup Then

							Select Case MyProperty

								Case QueryDesignerDataSource.PropertyEnum.ItemAdded
									Dim MyCPMeasureGroup As Server.CPMeasureGroup

									If TypeOf MyData Is Server.CPMeasureGroup Then
										MyCPMeasureGroup = CType(MyData, Server.CPMeasureGroup)
									Else

										Dim MyMeasure As Server.Measure

										MyMeasure = CType(MyData, Server.Measure)

										If MyMeasure.MeasureGroup.Name = "Default Group" Then
											MyCPMeasureGroup = MyMeasure.Level.DefaultMeasureGroups(MyMeasure.MeasureGroupName)
										Else
											MyCPMeasureGroup = MyMeasure.MeasureGroup
										End If

									End If

									If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()

								Case QueryDesignerDataSource.PropertyEnum.ItemDeleted

								Case QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateTrue
							End Select


						Else
							If TypeOf MyData Is Server.IHierarchy Then

								Select Case MyProperty

									Case QueryDesignerDataSource.PropertyEnum.ItemAdded

										If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()

									Case QueryDesignerDataSource.PropertyEnum.ItemDeleted

									Case QueryDesignerDataSource.PropertyEnum.ItemAddedUseGenerateTrue
								End Select

							Else

							End If

						End If

					End If
				End If

				Dim bImaLiGenerateNaAxise As Boolean = False
				Dim bAxisGenerate_Col As Boolean = False
				Dim bHierarchy2 As Boolean = False

				' Same rebuild as the case above, but no axis functions are cleared first and the
				' same empty Catch applies.
				Try
					If Not RowDataSource Is Nothing Then
						If Not RowDataSource.MenuUseGenerate Is Nothing Then
							bImaLiGenerateNaAxise = IfGenerateIsOnAxisDefined("Row")

							If RowDataSource.MenuUseGenerate.Checked = True Then
								Dim G3 As Integer = 0
								bHierarchy2 = Me.IsContributionThenExit(True)

								' As in the case above, a Contribution check with the row Generate
								' menu ticked can end the handler here.
								If bHierarchy2 = True Then Exit Sub

							End If

						End If

						If RowDataSource.ListViewControl.Items.Count = 0 Then
						End If

					End If


					' The column Generate lookup is made here without first checking that
					' ColumnDataSource exists; any failure is absorbed by the surrounding Try.
					If Not ColumnDataSource.MenuUseGenerate Is Nothing Then
						bAxisGenerate_Col = IfGenerateIsOnAxisDefined("Column")
					End If

					Dim RowArray As New GarroTix.Strings.CPStrings
					Dim ColumnArray As New GarroTix.Strings.CPStrings

					If Not mvarRowDataSource Is Nothing Then

						RowArray = Me.OrganiseDimensionsCollect("Row")
						mvarRowDataSource.PrepareSetToolbar(Me)


						If IsMeasureInRow = True AndAlso QueryDesigner.RowParserObjects.Count > 0 Then
							Me.PrepareDimensionOrderRows(RowArray)
						Else
							If IsMeasureInRow = True AndAlso RowDataSource.CPHeirarchies.Count > 0 Then
								Me.PrepareDimensionOrderRows(RowArray)
							End If
						End If

					End If


					If Not mvarColumnDataSource Is Nothing Then
						ColumnArray = Me.OrganiseDimensionsCollect("Col")
						mvarColumnDataSource.PrepareSetToolbar(Me)


						If IsMeasureInColumn = True AndAlso QueryDesigner.ColumnParserObjects.Count > 0 Then
							Me.PrepareDimensionOrderColumns(ColumnArray)
						Else
							If IsMeasureInColumn = True AndAlso ColumnDataSource.CPHeirarchies.Count > 0 Then
								Me.PrepareDimensionOrderColumns(ColumnArray)
							End If
						End If

					End If

					If Not mvarMeasureDataSource Is Nothing Then
						mvarMeasureDataSource.PrepareSetToolbar(Me)
					End If

					If Not mvarFilterDataSource Is Nothing Then
						mvarFilterDataSource.PrepareSetToolbar(Me)
					End If

					' The cross join choice matches the case above, warning included.
					If IsNonEmptyCrossJoin = True Then

						Dim IfContributionThenExit As Boolean = False

						Dim G3 As Integer = 0
						If Not QueryRowFunctionSelector Is Nothing Then
							If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
								IfContributionThenExit = Me.IsContributionThenExit(False)
							End If
						End If

						If IsMeasureInColumn = True AndAlso IfContributionThenExit = True Then

							Dim MessageText As String = ""
							MessageText = "" & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution_1 & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution_2 & vbNewLine

							MessageText = MessageText & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0014_NECJ_Contribution_3 & vbNewLine

							MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

							OnPrepareNonEmptyCrossJoinSubTotal()
						Else
							OnPrepareNonEmptyCrossJoin()
						End If
					Else

						Dim IfContributionThenExit As Boolean = False

						Dim G3 As Integer = 0
						If Not QueryRowFunctionSelector Is Nothing Then
							If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
								IfContributionThenExit = Me.IsContributionThenExit(False)
							End If
						End If

						Try
							' Here the SubTotal variant is also chosen when measures are on the
							' rows and a row Contribution exists.
							If IsMeasureInColumn = True AndAlso IfContributionThenExit = True Then
								OnPrepareNonEmptySubTotal()
							Else
								If IsMeasureInRow = True AndAlso IfContributionThenExit = True Then
									OnPrepareNonEmptySubTotal()
								Else
									OnPrepareNonEmpty()
								End If
							End If
						Catch ex As Exception
							MessageBox.Show("X" & ex.Message, "C", System.Windows.Forms.MessageBoxButtons.OK)
						End Try

						' As above, Generate is removed from both axes only after the plain
						' NonEmpty preparation.
						Me.RemoveOneFunctionFromHereIfIsThere("Row", "Generate", False)
						Me.RemoveOneFunctionFromHereIfIsThere("Column", "Generate", False)
					End If

				Catch ex As Exception

				End Try

				nonEmptyCrossjoin = True
				b_Refresh = True

			' Regenerates the NonEmpty query alone, without reorganising dimensions. The
			' Contribution lookup is made only when the row source and its function list exist,
			' and only matters with measures on columns.
			Case QueryDesignerDataSource.PropertyEnum.SetNonEmpty
				Dim bIfContributionThenExit As Boolean = False
				If Me.IsNonEmptyCrossJoin = True Then
					OnPrepareNonEmptyCrossJoin()
				Else
					If Not RowDataSource Is Nothing Then
						If Not QueryRowFunctionSelector Is Nothing Then
							If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
								bIfContributionThenExit = Me.IsContributionThenExit(False)
							End If
						End If
					End If
					If IsMeasureInColumn = True AndAlso bIfContributionThenExit = True Then
						OnPrepareNonEmptySubTotal()
					Else
						OnPrepareNonEmpty()
					End If
				End If

				b_Refresh = True

			' A hierarchy payload is used directly and a dimension contributes its first
			' hierarchy, at index 0. The type tests are exact, so subclasses of these types do
			' nothing. The sender then builds the member command.
			Case QueryDesignerDataSource.PropertyEnum.InsertHierarchyInMsGroup
				If MyData Is Nothing Then Exit Sub

				Dim bConstraint As Boolean = True

				If MyData.GetType Is GetType(Server.Heirarchy) = bConstraint Then
					Dim MyHeirarchy As Server.Heirarchy
					MyHeirarchy = CType(MyData, Server.Heirarchy)
					MySender.CreateMemberCommand(Me, MyHeirarchy, True)

				Else
					If MyData.GetType Is GetType(Server.Dimension) = bConstraint Then
						Dim MyDimension As Server.Dimension
						MyDimension = CType(MyData, Server.Dimension)
						MySender.CreateMemberCommand(Me, MyDimension.Heirarchies(0), True)
					End If
				End If

				b_Refresh = True

			' Like the case above but building a set; a cube payload creates a named set instead.
			Case QueryDesignerDataSource.PropertyEnum.InsertHierarchyInSet
				If MyData Is Nothing Then Exit Sub

				Dim bConstraint As Boolean = True

				If MyData.GetType Is GetType(Server.Heirarchy) = bConstraint Then
					Dim MyHeirarchy As Server.Heirarchy
					MyHeirarchy = CType(MyData, Server.Heirarchy)
					MySender.CreateSetCommand(Me, MyHeirarchy, True)

				Else
					If MyData.GetType Is GetType(Server.Dimension) = bConstraint Then
						Dim MyDimension As Server.Dimension
						MyDimension = CType(MyData, Server.Dimension)
						MySender.CreateSetCommand(Me, MyDimension.Heirarchies(0), True)
					Else
						If MyData.GetType Is GetType(Server.Cube) = bConstraint Then
							Dim MyCube As Server.Cube
							MyCube = CType(MyData, Server.Cube)
							MySender.CreateNamedSetCommand(Me)
						End If
					End If
				End If

				b_Refresh = True

			' Same as InsertHierarchyInSet except that a cube payload creates a tuple set.
			Case QueryDesignerDataSource.PropertyEnum.InsertDimensionInSet
				If MyData Is Nothing Then Exit Sub
				Dim bConstraint As Boolean = True
				If MyData.GetType Is GetType(Server.Heirarchy) = bConstraint Then
					Dim MyHeirarchy As Server.Heirarchy
					MyHeirarchy = CType(MyData, Server.Heirarchy)
					MySender.CreateSetCommand(Me, MyHeirarchy, True)

				Else
					If MyData.GetType Is GetType(Server.Dimension) = bConstraint Then
						Dim MyDimension As Server.Dimension
						MyDimension = CType(MyData, Server.Dimension)
						MySender.CreateSetCommand(Me, MyDimension.Heirarchies(0), True)
					Else
						If MyData.GetType Is GetType(Server.Cube) = bConstraint Then
							Dim MyCube As Server.Cube
							MyCube = CType(MyData, Server.Cube)
							MySender.CreateTupleSetCommand(Me)

						End If
					End If
				End If

				b_Refresh = True

			' Hierarchies and dimensions build a set. A cube, a member or a CPMember all open the
			' tuple set command with empty event args, so the cast object itself is not passed on.
			Case QueryDesignerDataSource.PropertyEnum.InsertHierarchyAsTupleSet
				If MyData Is Nothing Then Exit Sub
				Dim bConstraint As Boolean = True

				If MyData.GetType Is GetType(Server.Heirarchy) = bConstraint Then
					Dim MyHeirarchy As Server.Heirarchy
					MyHeirarchy = CType(MyData, Server.Heirarchy)
					MySender.CreateSetCommand(Me, MyHeirarchy, True)
				Else

					If MyData.GetType Is GetType(Server.Dimension) = bConstraint Then
						Dim MyDimension As Server.Dimension
						MyDimension = CType(MyData, Server.Dimension)
						MySender.CreateSetCommand(Me, MyDimension.Heirarchies(0), True)

					Else

						If MyData.GetType Is GetType(Server.Cube) = bConstraint Then
							Dim MyCube As Server.Cube
							MyCube = CType(MyData, Server.Cube)
							MySender.UseTupleSetCommand(Me, EventArgs.Empty)

						Else

							If MyData.GetType Is GetType(Server.Member) = bConstraint Then
								Dim MyMember As Server.Member
								MyMember = CType(MyData, Server.Member)
								MySender.UseTupleSetCommand(Me, EventArgs.Empty)
							Else

								If MyData.GetType Is GetType(Server.CPMember) = bConstraint Then
									Dim MyMember As Server.CPMember
									MyMember = CType(MyData, Server.CPMember)
									MySender.UseTupleSetCommand(Me, EventArgs.Empty)
								End If

							End If

						End If

					End If

				End If

				b_Refresh = True

			' Drops send the payload to a fixed area: measures to the column list, chapters to the
			' filter list, and dimensions to the row list.
			Case QueryDesignerDataSource.PropertyEnum.DropMeasures
				If MyData Is Nothing Then Exit Sub
				Me.ColumnDataSource.DropItemOnListView(MyData, True)
				b_Refresh = True

			Case QueryDesignerDataSource.PropertyEnum.DropChapters
				If MyData Is Nothing Then Exit Sub
				Me.FilterDataSource.DropItemOnListView(MyData, True)
				b_Refresh = True

			Case QueryDesignerDataSource.PropertyEnum.DropDimInListOlap
				If MyData Is Nothing Then Exit Sub
				Me.RowDataSource.DropItemOnListView(MyData, True)
				b_Refresh = True

			' Exchanges rows and columns. It saves each axis's Generate flag, organize strings,
			' cloned list items and, when dimension functions are defined, cloned hierarchies. It
			' then clears both lists, refills each from the other's copies, swaps table operations
			' and the measure position, and rebuilds through ItemAdded.
			Case QueryDesignerDataSource.PropertyEnum.SwapAxes

				Dim CpHeirarchiesAxis1 As Server.CPHeirarchies = New Server.CPHeirarchies
				Dim CpHeirarchiesAxis2 As Server.CPHeirarchies = New Server.CPHeirarchies

				Dim UseGenerateColumn As Boolean = False
				Dim UseGenerateRow As Boolean = False

				Dim CPStringsAxis1 As GarroTix.Strings.CPStrings = New GarroTix.Strings.CPStrings
				Dim CPStringsAxis2 As GarroTix.Strings.CPStrings = New GarroTix.Strings.CPStrings

				Dim CPStringsIsMeasureInColumn As Boolean = False

				Dim QueryRowFunctions As Parser.ParserFunctions = Nothing
				Dim QueryColumnFunctions As Parser.ParserFunctions = Nothing

				Dim QueryRowDim1() As Object = Nothing
				Dim QueryRowFuncs1 As Parser.ParserFunction = Nothing
				Dim QueryColumnDim1() As Object = Nothing
				Dim QueryRowFuncs2 As Parser.ParserFunction = Nothing
				Dim QueryColumns() As Object = Nothing
				Dim QueryRowDim2() As Object = Nothing
				Dim MyItem As ListViewItem
				Dim i As Integer

				' The Generate flags are read before anything changes and are applied crosswise
				' after the lists are refilled.
				UseGenerateColumn = Me.ColumnDataSource.UseGenerateFunction 'This is flag for swapping its set in the end of procedure
				UseGenerateRow = Me.RowDataSource.UseGenerateFunction

				' Pivot header lists are emptied first, even when the swap then ends because both
				' axes are empty.
				If Me.IsPivotTable(False) = True Then
					Me.PivotHcolumns.Clear()
					Me.PivotHrows.Clear()
				End If


				If Me.RowDataSource.DataItems.Count = 0 AndAlso Me.ColumnDataSource.DataItems.Count = 0 Then Exit Sub

				'TO SET UP SWAP DIMENSIONS IN ROWS AND COLUMNS
				Try

					' The column organize strings become the row ones after the swap. A failure
					' while copying leaves CPStringsAxis2 partly filled without stopping the swap.
					If Me.ColumnDataSource.DataItems.Count > 0 Then
						Dim MyString As String
						If Not Me.ColumnDataSource.OrganizeDimensions Is Nothing Then
							For Each MyString In Me.ColumnDataSource.OrganizeDimensions
								CPStringsAxis2.Add(MyString)
							Next
						End If
					End If
				Catch ex As Exception

				End Try

				If Me.RowDataSource.DataItems.Count > 0 Then
					Try
						If Not Me.RowDataSource.OrganizeDimensions Is Nothing Then
							Dim MyString As String
							For Each MyString In Me.RowDataSource.OrganizeDimensions
								CPStringsAxis1.Add(MyString)
							Next
						End If
					Catch ex As Exception

					End Try

					'Sad prvo moram provjeriti da li na Row strani ima funkcija (Contribution) ako je tako onda zabrani Swap axes 
					'Check if they have Contribution function on it 
					If Not QueryRowFunctionSelector.ParserFunctions Is Nothing Then
						For Each MyFunction As Parser.ParserFunction In QueryRowFunctionSelector.ParserFunctions
							If MyFunction.FunctionName = "Contribution" Then
								' This check runs after the row strings were copied but before any
								' list item is moved, so refusing leaves the axes as they were.
								MessageBox.Show(My.Resources.CubePlayerLocalization.Z0012_CANNOT_SWAP_AXIS & vbNewLine &
												My.Resources.CubePlayerLocalization.Z0012_CANNOT_SWAP_AXIS_1 _
								, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
								Exit Sub
							End If
						Next
					End If


				End If

				If Me.RowDataSource.DataItems.Count > 0 Then
					i = 0
					' ReDim sizes the array to the item count, so 3 row items give indices 0 to 2.
					' Each item is cloned before DataItems is cleared below.
					ReDim QueryColumns(Me.RowDataSource.DataItems.Count - 1)

					'SINCE I AM SWAPPING A IS AFTER B AND B IS A 
					For Each MyItem In Me.RowDataSource.DataItems
						QueryColumns(i) = MyItem.Clone
						i = i + 1
					Next
					' SwapSetFunctions is called for the row side, and again for the column side
					' only when the first call returned False.
					CPStringsIsMeasureInColumn = Me.SwapSetFunctions

					' Hierarchies are cloned only when the axis has dimension functions and at
					' least one hierarchy. Otherwise the empty collection created at the start
					' goes to the other axis.
					If Me.RowDataSource.IsDimensionFunctionDefined = True Then
						If Not Me.RowDataSource.CPHeirarchies Is Nothing Then
							If Me.RowDataSource.CPHeirarchies.Count > 0 Then
								CpHeirarchiesAxis1 = Me.RowDataSource.CPHeirarchies.Clone
							End If
						End If
					End If
				End If

				If Me.ColumnDataSource.DataItems.Count > 0 Then
					i = 0
					ReDim QueryRowDim2(Me.ColumnDataSource.DataItems.Count - 1)

					For Each MyItem In Me.ColumnDataSource.DataItems

						QueryRowDim2(i) = MyItem.Clone
						i = i + 1
					Next

					If CPStringsIsMeasureInColumn = False Then
						CPStringsIsMeasureInColumn = Me.SwapSetFunctions
					End If


					If Me.ColumnDataSource.IsDimensionFunctionDefined = True Then
						If Not Me.ColumnDataSource.CPHeirarchies Is Nothing Then
							If Me.ColumnDataSource.CPHeirarchies.Count > 0 Then
								CpHeirarchiesAxis2 = Me.ColumnDataSource.CPHeirarchies.Clone
							End If
						End If
					End If

				End If

				Me.RowDataSource.DataItems.Clear()
				Me.ColumnDataSource.DataItems.Clear()

				If Not QueryColumns Is Nothing Then
					If QueryColumns.Length > 0 Then
						' BlocCheckedChange is raised around the re-adds and lowered afterwards,
						' so the items go in with it set. Former row items go to the columns and
						' former column items to the rows, each with its own Tag.
						Me.ColumnDataSource.BlocCheckedChange = True
						For i = LBound(QueryColumns) To UBound(QueryColumns)
							Me.ColumnDataSource.AddListItem(CType(QueryColumns(i), ListViewItem), CType(QueryColumns(i), ListViewItem).Tag)
						Next
						Me.ColumnDataSource.BlocCheckedChange = False
					End If
				End If

				If Not QueryRowDim2 Is Nothing Then
					If QueryRowDim2.Length > 0 Then
						Me.RowDataSource.BlocCheckedChange = True
						For i = LBound(QueryRowDim2) To UBound(QueryRowDim2)
							Me.RowDataSource.AddListItem(CType(QueryRowDim2(i), ListViewItem), CType(QueryRowDim2(i), ListViewItem).Tag)
						Next
						Me.RowDataSource.BlocCheckedChange = False
					End If
				End If

				' Hierarchies and Generate flags cross over too: the rows get the column
				' hierarchies and flag, and the columns get the row ones.
				Me.RowDataSource.SetCPHierarchies(CpHeirarchiesAxis2, UseGenerateColumn)

				Me.ColumnDataSource.SetCPHierarchies(CpHeirarchiesAxis1, UseGenerateRow)

				Me.RowDataSource.MenuUseGenerate.Checked = UseGenerateColumn

				Me.ColumnDataSource.MenuUseGenerate.Checked = UseGenerateRow

				Try

					' The organize strings are removed from the last index down to 0, so each
					' Remove leaves the lower indices in place. Each axis then receives the
					' other's saved strings.
					For j As Integer = Me.RowDataSource.OrganizeDimensions.StringsCount - 1 To 0 Step -1
						Me.RowDataSource.OrganizeDimensions.Remove(Me.RowDataSource.OrganizeDimensions(j))
					Next

					For j As Integer = Me.ColumnDataSource.OrganizeDimensions.StringsCount - 1 To 0 Step -1
						Me.ColumnDataSource.OrganizeDimensions.Remove(Me.ColumnDataSource.OrganizeDimensions(j))
					Next

					For Each MyString As String In CPStringsAxis2
						Me.RowDataSource.OrganizeDimensions.Add(MyString)
					Next
					For Each MyString As String In CPStringsAxis1
						Me.ColumnDataSource.OrganizeDimensions.Add(MyString)
					Next

					'And executing Table operations
					CubePlayerResultsTableSource.TableListOperations_SwapAxes(Me.QueryTableResult.TableOperationsList)
					' Table operations are swapped both in the results table list and in the
					' designer's list, and the designer's list is packed again into
					' TableOperationsListPacked.
					CubePlayerResultsTableSource.TableListOperations_SwapAxes(Me.mvarQueryDesigner.TableOperationsList)
					Me.mvarQueryDesigner.TableOperationsListPacked = CubePlayerResultsTableSource.TableOperationsList_Pack(Me.mvarQueryDesigner.TableOperationsList)

					' When measures sit on either axis, their side flips on the designer and on
					' this form, and IsMeasureInRow is set to the opposite of IsMeasureInColumn.
					' BlockMeasurePositionExecution stays True while the flags change.
					If Me.IsMeasureInColumn = True Or Me.IsMeasureInRow = True Then
						BlockMeasurePositionExecution = True
						Me.QueryDesigner.IsMeasureInColumn = Not Me.QueryDesigner.IsMeasureInColumn
						Me.IsMeasureInColumn = Not IsMeasureInColumn

						If Me.IsMeasureInColumn = True Then
							Me.IsMeasureInRow = False
						Else
							Me.IsMeasureInRow = True
						End If
						BlockMeasurePositionExecution = False
					End If

				Catch ex As Exception

				End Try

				' Errors in the block above are swallowed and the rebuild still runs.
				Me.OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)
				b_Refresh = True

			Case QueryDesignerDataSource.PropertyEnum.ItemSelected
				Dim bDataItemsExists As Boolean

				bDataItemsExists = Me.RowDataSource.DataItems.Count > 0 Or Me.ColumnDataSource.DataItems.Count > 0

				' Swap axes is offered only by the row or column source, and only while either
				' holds items; the sender is identified by comparing hash codes.
				MySender.MenuSwapAxes.Enabled = If(bDataItemsExists = True AndAlso (MySender.GetHashCode = ColumnDataSource.GetHashCode Or MySender.GetHashCode = RowDataSource.GetHashCode), True, False)

				' The move-dimension menu entries are hidden on every selection.
				If Not MySender.MenuMoveDimensionToRows Is Nothing Then MySender.MenuMoveDimensionToRows.Visible = False

				If Not MySender.MenuMoveDimensionToColumns Is Nothing Then MySender.MenuMoveDimensionToColumns.Visible = False

				If Not MySender.MenuMoveDimensionToFilter Is Nothing Then MySender.MenuMoveDimensionToFilter.Visible = False

				' A multiple selection disables move up and move down and stops before the item
				' reaches OnMdxDataItemSelected.
				If MySender.SelectedItems.Count > 1 Then
					MySender.MenuMoveUp.Enabled = False
					MySender.MenuMoveDown.Enabled = False
					Exit Sub
				End If

				If Not MyData Is Nothing Then OnMdxDataItemSelected(MySender, MyData)

			Case QueryDesignerDataSource.PropertyEnum.ItemSelectedExecuteProperty
				' Errors from the property view are swallowed.
				If MyData Is Nothing Then Exit Sub
				Try
					OnShowProperty(MyData)
				Catch ex As Exception

				End Try

			Case QueryDesignerDataSource.PropertyEnum.ClearDataArea

				' The sender's area decides which axis is cleared. A measure or filter sender
				' clears nothing but still triggers the rebuild and the compatibility refresh.
				If Me.RowDataSource.GetHashCode = MySender.GetHashCode Then ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearRows)

				If Me.ColumnDataSource.GetHashCode = MySender.GetHashCode Then ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearColumns)

				OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.ItemAdded, Nothing)

				If Me.mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then m_SetDimensionMeasureCompatibility()

			Case QueryDesignerDataSource.PropertyEnum.MoveDimensionToRows

				' MyData is an ArrayList of dragged ListViewItems whose first Tag is taken as the
				' hierarchy; the sender is the column or filter source.
				Dim bIsPostojiGenerate As Boolean = False

				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(ArrayList) = False Then Exit Sub

				Dim bFunctionGenerate As Boolean = False

				bFunctionGenerate = Me.ColumnDataSource.UseGenerateFunction

				' Leaving the columns with Generate on and exactly two column hierarchies unticks
				' Generate, resets the organize image and tells the user.
				If ColumnDataSource.GetHashCode = MySender.GetHashCode Then 'AKO SE PREMJESTA IZ ROW DATA SE TREBA SETATI UseGenerateFunction

					If bFunctionGenerate = True Then

						If Me.ColumnDataSource.CPHeirarchies.Count = 2 Then
							Me.ColumnDataSource.MenuUseGenerate.Checked = False
							Me.ColumnDataSource.ToolButtonOrganize.Image = Me.ColumnDataSource.ImageList16.Images(190)

							Dim MessageText As String

							MessageText = ""

							MessageText = "" & My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_COLS & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_COLS1 & vbNewLine

							MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
							bIsPostojiGenerate = True
						End If

					End If
				End If

				If ColumnDataSource.GetHashCode = MySender.GetHashCode Then

					' With one column hierarchy and a column function list present, the column
					' functions are cleared after a message.
					If ColumnDataSource.CPHeirarchies.Count = 1 Then

						If Not QueryColumnFunctionSelector.ParserFunctions Is Nothing Then

							Dim MessageText As String

							MessageText = ""

							MessageText = "" & My.Resources.CubePlayerLocalization.Z0006_AXIS_FUNCTIONS_REMOVE_COLS & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0006_AXIS_FUNCTIONS_REMOVE_COLS1 & vbNewLine

							MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

							Me.QueryColumnFunctionSelector.ClearAllItems(True)

							bIsPostojiGenerate = True
						End If

					End If
				End If


				Dim myHierar As String = ""
				Dim myHierarchy As Server.IHierarchy
				Dim cpHeirarchy As Server.CPHeirarchy = Nothing

				Try

					' The first item's Tag must be an IHierarchy. Any cast failure ends the move
					' through the empty Catch, and the toolbar refresh below still runs.
					Dim MyTip As Type = CType(CType(MyData, ArrayList)(0), ListViewItem).Tag.GetType

					myHierarchy = CType(CType(CType(MyData, ArrayList)(0), ListViewItem).Tag, Server.IHierarchy)
					Dim cpHeirarchy2 As New Server.CPHeirarchy(myHierarchy.Heirarchy)

					Dim listForChecking As QueryDesignerDataSource
					Dim hierarchy As Server.CPHeirarchy

					' Any sender other than the column source is treated as the filter source.
					If ColumnDataSource.GetHashCode = MySender.GetHashCode Then
						listForChecking = ColumnDataSource
					Else

						listForChecking = FilterDataSource
					End If

					' The moved hierarchy is looked up by unique name in the source area. Its
					' existing CPHeirarchy, with its functions, is preferred; a new one built from
					' the hierarchy is used when the source has none.
					For Each hierarchy In listForChecking.CPHeirarchies
						If listForChecking.CPHeirarchies.Item(myHierarchy.Heirarchy.UniqueName) IsNot Nothing AndAlso listForChecking.CPHeirarchies.Item(myHierarchy.Heirarchy.UniqueName).CPInnerFunctions.Count > -1 Then
							cpHeirarchy = listForChecking.CPHeirarchies.Item(myHierarchy.Heirarchy.UniqueName)
							myHierar = myHierarchy.Heirarchy.UniqueName
							Exit For
						End If
					Next

					If cpHeirarchy Is Nothing Then cpHeirarchy = cpHeirarchy2

					If cpHeirarchy IsNot Nothing Then
						Dim MyItem As ListViewItem
						' The hierarchy is added to the rows, then every source item with the same
						' unique name, compared in upper case, is removed. Iterating over a ToList
						' copy keeps the removals from disturbing the enumeration, and
						' BeginUpdate/EndUpdate batch the redraw.
						RowDataSource.CPHeirarchies.Add(cpHeirarchy, False)
						listForChecking.ListViewControl.BeginUpdate()

						For Each MyItem In listForChecking.ListViewControl.Items.Cast(Of ListViewItem).ToList()
							Dim listViewHierarchy As Server.IHierarchy
							listViewHierarchy = CType(MyItem.Tag, Server.IHierarchy)

							If listViewHierarchy.Heirarchy.UniqueName.ToUpper = cpHeirarchy.UniqueName.ToUpper Then
								listForChecking.ListViewControl.Items.Remove(MyItem)
							End If
						Next

						' The hierarchy leaves the source's collection only after its list items
						' are gone.
						listForChecking.CPHeirarchies.Remove(cpHeirarchy)
						listForChecking.ListViewControl.EndUpdate()
					End If

					' The dragged items themselves are dropped on the row list last.
					RowDataSource.DropDimensionOnListView(CType(MyData, ArrayList), True)
				Catch ex As Exception

				End Try


				'Menu access
				mvarRowDataSource.PrepareSetToolbar(Me)
				' Toolbars of both axes, and the filter when present, are refreshed whether or not
				' the move succeeded.
				mvarColumnDataSource.PrepareSetToolbar(Me)

				If Not mvarFilterDataSource Is Nothing Then mvarFilterDataSource.PrepareSetToolbar(Me)

				b_Refresh = True

				'OVAJ DIO SAM DODAO POSEBNO JER PONEKAD KAD BACAM DIMENZIJU U FILTER NE PREKRIJE OSTALE DIMENZIJE, PA TREBA PONOVO IZRAČUNATI MESURE KOJE SU ZA NJIH VISIBLE...
				'JER KAD SE SETA CALL NA FORMU KOJI EXECUTE JOIN KONTROLA.. ONDA NE RADE NEKE DRUGE STVARI... OD KONTROLE....
				If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then

					' Visibility is first reset from the root node of the measure tree and then
					' narrowed by SetMeasureVisibilityByDimensionData; reversing the calls would
					' leave the reset in force.
					If MySender Is mvarFilterDataSource Then
						m_MakeMeasuresVisible(mvarMeasureDimensionSource.TreeViewControl.Nodes.Item(0))
						SetMeasureVisibilityByDimensionData()
					End If

				End If

			Case QueryDesignerDataSource.PropertyEnum.MoveDimensionToColumns

				' Follows MoveDimensionToRows with the roles swapped: the source is the row list
				' or, for any other sender, the filter list.
				Dim bIsPostojiGenerate As Boolean = False

				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(ArrayList) = False Then Exit Sub

				Dim bAxisGenerate As Boolean = False

				bAxisGenerate = Me.RowDataSource.UseGenerateFunction 'This flag for function GenerateColumn


				' Leaving the rows with Generate on and exactly two row hierarchies unticks
				' Generate, resets the organize image and tells the user.
				If ((RowDataSource).GetHashCode = MySender.GetHashCode) Then 'AKO SE PREMJESTA IZ ROW DATA SE TREBA SETATI UseGenerateFunction

					If bAxisGenerate = True Then
						If Me.RowDataSource.CPHeirarchies.Count = 2 Then
							Me.RowDataSource.MenuUseGenerate.Checked = False
							Me.RowDataSource.ToolButtonOrganize.Image = Me.RowDataSource.ImageList16.Images(190)


							Dim MessageText As String

							MessageText = ""

							MessageText = "" & My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_ROWS & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0006_GENERATE_REMOVE_ROWS1 & vbNewLine

							MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

							bIsPostojiGenerate = True
						End If
					End If
				End If
				If ((RowDataSource).GetHashCode = MySender.GetHashCode) Then

					' With two row hierarchies the organize button is also disabled. With one, any
					' row functions are cleared after a message.
					If Me.RowDataSource.CPHeirarchies.Count = 2 Then
						Me.RowDataSource.ToolButtonOrganize.Enabled = False
					End If

					If Me.RowDataSource.CPHeirarchies.Count = 1 Then

						If Not Me.QueryRowFunctionSelector.ParserFunctions Is Nothing Then


							Dim MessageText As String

							MessageText = ""

							MessageText = "" & My.Resources.CubePlayerLocalization.Z0006_AXIS_FUNCTIONS_REMOVE_ROWS & vbNewLine
							MessageText = MessageText & My.Resources.CubePlayerLocalization.Z0006_AXIS_FUNCTIONS_REMOVE_ROWS1 & vbNewLine

							MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

							bIsPostojiGenerate = True

							Me.QueryRowFunctionSelector.ClearAllItems(False)
						End If

					End If
				End If


				Dim myHierar As String = ""
				Dim myHierarchy As Server.IHierarchy
				Dim cpHeirarchy As Server.CPHeirarchy = Nothing

				Try

					Dim MyTip As Type = CType(CType(MyData, ArrayList)(0), ListViewItem).Tag.GetType

					myHierarchy = CType(CType(CType(MyData, ArrayList)(0), ListViewItem).Tag, Server.IHierarchy)
					Dim cpHeirarchy2 As New Server.CPHeirarchy(myHierarchy.Heirarchy)

					Dim listForChecking As QueryDesignerDataSource
					Dim hierarchy As Server.CPHeirarchy

					If RowDataSource.GetHashCode = MySender.GetHashCode Then
						listForChecking = RowDataSource
					Else
						listForChecking = FilterDataSource
					End If

					For Each hierarchy In listForChecking.CPHeirarchies
						If listForChecking.CPHeirarchies.Item(myHierarchy.Heirarchy.UniqueName) IsNot Nothing AndAlso listForChecking.CPHeirarchies.Item(myHierarchy.Heirarchy.UniqueName).CPInnerFunctions.Count > -1 Then
							cpHeirarchy = listForChecking.CPHeirarchies.Item(myHierarchy.Heirarchy.UniqueName)
							myHierar = myHierarchy.Heirarchy.UniqueName
							Exit For
						End If
					Next

					If cpHeirarchy Is Nothing Then cpHeirarchy = cpHeirarchy2
					' The hierarchy is added to the columns before its items are removed from the
					' source and the dragged items are dropped.
					If cpHeirarchy IsNot Nothing Then ColumnDataSource.CPHeirarchies.Add(cpHeirarchy, False)

					If cpHeirarchy IsNot Nothing Then
						Dim MyItem As ListViewItem
						listForChecking.ListViewControl.BeginUpdate()

						For Each MyItem In listForChecking.ListViewControl.Items.Cast(Of ListViewItem).ToList()
							Dim listViewHierarchy As Server.IHierarchy
							listViewHierarchy = CType(MyItem.Tag, Server.IHierarchy)

							If listViewHierarchy.Heirarchy.UniqueName.ToUpper = cpHeirarchy.UniqueName.ToUpper Then
								listForChecking.ListViewControl.Items.Remove(MyItem)
							End If
						Next

						listForChecking.CPHeirarchies.Remove(cpHeirarchy)
						listForChecking.ListViewControl.EndUpdate()
					End If

					ColumnDataSource.DropDimensionOnListView(CType(MyData, ArrayList), True)
				Catch ex As Exception

				End Try

				'Menu access
				mvarRowDataSource.PrepareSetToolbar(Me)
				' Toolbars refresh regardless of how the move ended.
				mvarColumnDataSource.PrepareSetToolbar(Me)

				If Not mvarFilterDataSource Is Nothing Then mvarFilterDataSource.PrepareSetToolbar(Me)

				b_Refresh = True

				'OVAJ DIO SAM DODAO POSEBNO JER PONEKAD KAD BACAM DIMENZIJU U FILTER NE PREKRIJE OSTALE DIMENZIJE, PA TREBA PONOVO IZRAČUNATI MESURE KOJE SU ZA NJIH VISIBLE...
				'JER KAD SE SETA CALL NA FORMU KOJI EXECUTE JOIN KONTROLA.. ONDA NE RADE NEKE DRUGE STVARI... OD KONTROLE....
				If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then

					' Moves out of the filter refresh measure visibility in the same order as the
					' rows case.
					If MySender Is mvarFilterDataSource Then
						m_MakeMeasuresVisible(mvarMeasureDimensionSource.TreeViewControl.Nodes.Item(0))
						SetMeasureVisibilityByDimensionData()
					End If

				End If

			' Moves the dragged hierarchy from the column source, or from the rows for any other
			' sender, into the filter. No Try surrounds this lookup and removal, so a payload that
			' fails the casts raises to the caller.
			Case QueryDesignerDataSource.PropertyEnum.MoveDimensionToFilter
				If MyData Is Nothing Then Exit Sub
				If MyData.GetType Is GetType(ArrayList) = False Then Exit Sub


				Dim IsThatHierarchy As Server.IHierarchy

				IsThatHierarchy = CType(CType(CType(MyData, ArrayList)(0), ListViewItem).Tag, Server.IHierarchy)
				Dim MyHierarchy As New Server.CPHeirarchy(IsThatHierarchy.Heirarchy)

				Dim listForChecking As QueryDesignerDataSource
				If ColumnDataSource.GetHashCode = MySender.GetHashCode Then
					listForChecking = ColumnDataSource
				Else
					listForChecking = RowDataSource
				End If

				Dim hierarchy As Server.CPHeirarchy
				Dim hierarchy2 As Server.CPHeirarchy
				Dim relatedHierarcyPath As String

				' The lookup by unique name and the fallback to a new CPHeirarchy work as in the
				' row and column moves.
				For Each hierarchy In listForChecking.CPHeirarchies
					If listForChecking.CPHeirarchies.Item(IsThatHierarchy.Heirarchy.UniqueName) IsNot Nothing AndAlso listForChecking.CPHeirarchies.Item(IsThatHierarchy.Heirarchy.UniqueName).CPInnerFunctions.Count > -1 Then
						hierarchy2 = listForChecking.CPHeirarchies.Item(IsThatHierarchy.Heirarchy.UniqueName)
						relatedHierarcyPath = IsThatHierarchy.Heirarchy.UniqueName
						Exit For
					End If
				Next

				If hierarchy2 Is Nothing Then hierarchy2 = MyHierarchy

				If hierarchy2 IsNot Nothing Then
					Dim MyItem As ListViewItem
					listForChecking.ListViewControl.BeginUpdate()

					For Each MyItem In listForChecking.ListViewControl.Items.Cast(Of ListViewItem).ToList()
						Dim listViewHierarchy As Server.IHierarchy
						listViewHierarchy = CType(MyItem.Tag, Server.IHierarchy)

						If listViewHierarchy.Heirarchy.UniqueName.ToUpper = hierarchy2.UniqueName.ToUpper Then
							listForChecking.ListViewControl.Items.Remove(MyItem)
						End If
					Next

					' After the source items are removed, the hierarchy leaves the source
					' collection and the dragged items are dropped on the filter.
					listForChecking.CPHeirarchies.Remove(hierarchy2)
					listForChecking.ListViewControl.EndUpdate()
				End If

				FilterDataSource.DropDimensionOnListView(CType(MyData, ArrayList), True)

				Dim cc As ArrayList = CType(MyData, ArrayList)
				Dim heirarchy As Server.CPHeirarchy

				' A CPHeirarchy is then built from the first dropped item's Tag. Select Case True
				' picks the first exact type match among levels, members, time members, CP
				' members, CP levels, range members and local calculated members and sets. An
				' unmatched type or a failure adds nothing.
				If cc(0).GetType Is GetType(ListViewItem) Then
					Dim DroppedItem As ListViewItem = CType(cc(0), ListViewItem)

					Try

						Select Case True

							Case DroppedItem.Tag.GetType Is GetType(Server.Level)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.Level).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.Member)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.Member).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.TimeMember)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.TimeMember).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.CPMember)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.CPMember).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.CPLevel)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.CPLevel).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.RangeMember)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.RangeMember).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.LocalCalculatedMember)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.LocalCalculatedMember).Heirarchy)

							Case DroppedItem.Tag.GetType Is GetType(Server.LocalCalculatedSet)
								heirarchy = New Server.CPHeirarchy(CType(DroppedItem.Tag, Server.LocalCalculatedSet).Heirarchy)
						End Select

					Catch ex As Exception

					End Try

					If heirarchy IsNot Nothing Then FilterDataSource.CPHeirarchies.Add(heirarchy)

					' Here the measure visibility refresh runs for every move into the filter
					' while compatibility is on.
					If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then
						m_MakeMeasuresVisible(mvarMeasureDimensionSource.TreeViewControl.Nodes.Item(0))
						SetMeasureVisibilityByDimensionData()
					End If

				End If

				b_Refresh = True

			' Toggles a measure's display between MiniGraphType.None and "minigraph" and mirrors
			' it on the first selected item of the measure list, whose second subitem gets the new
			' type as Tag and "G" or "N" as Text.
			Case QueryDesignerDataSource.PropertyEnum.PropertyPostBack

				If MyData Is Nothing Then Exit Sub

				If Not TypeOf MyData Is Server.Measure Then Exit Sub

				Dim MyMeasure As Server.IBaseObject = CType(MyData, Server.IBaseObject)
				Dim DisplayTypeString As String = String.Empty
				Dim StringViewImage As String = String.Empty

				' A DisplayType that is neither value leaves both strings empty, and those empty
				' strings are written back.
				If MyMeasure.DisplayType Is Nothing = False Then
					Select Case MyMeasure.DisplayType

						Case MiniGraphType.None.ToString

							DisplayTypeString = "minigraph"
							StringViewImage = "G"

						Case "minigraph"

							DisplayTypeString = MiniGraphType.None.ToString
							StringViewImage = "N"


					End Select

					MyMeasure.DisplayType = DisplayTypeString
					MeasureDataSource.SelectedItems.Item(0).SubItems(1).Tag = DisplayTypeString
					MeasureDataSource.SelectedItems.Item(0).SubItems(1).Text = StringViewImage
				End If


			' Asks only for the sort and repaint below.
			Case QueryDesignerDataSource.PropertyEnum.RefreshDesigner

				b_Refresh = True

		End Select


		' Each path that reaches here repaints the sender, and b_Refresh adds a sort first.
		If b_Refresh = True Then
			MySender.SortElements(Nothing)
			MySender.HotFix_PaintElements()
		Else
			MySender.HotFix_PaintElements()
		End If

		Try

			' Whenever an axis's Generate menu is ticked, its organize button shows image 202 of
			' that axis's list; an unticked menu leaves the image as it is.
			If Not ColumnDataSource Is Nothing Then
				If ColumnDataSource.MenuUseGenerate Is Nothing = False Then
					If ColumnDataSource.MenuUseGenerate.Checked = True Then ColumnDataSource.ToolButtonOrganize.Image = ColumnDataSource.ImageList16.Images(202)
				End If
			End If

			If Not RowDataSource Is Nothing Then
				If RowDataSource.MenuUseGenerate Is Nothing = False Then
					If RowDataSource.MenuUseGenerate.Checked = True Then RowDataSource.ToolButtonOrganize.Image = RowDataSource.ImageList16.Images(202)
				End If
			End If


			' PostaviCaptionZaMjere runs last, and errors anywhere in this block are swallowed.
			Me.PostaviCaptionZaMjere()

		Catch ex As Exception

		End Try

		' The cursor ends at default on every path that gets here, undoing the wait cursors set by
		' the branches.
		Me.Cursor = Cursors.Default

	End Sub

End Class

End Namespace
