' Handles context-menu clicks that cut a table query down to the worst or best N descendants of a
' clicked member at a chosen level, then re-run it. Each handler reads the menu item's tag chain
' (cell on the item, level on its owner, member on the owner's owner), asks
' ReturnMemberCountFromDialog for N, and replaces mvarQueryInternalBase with a new QueryHistory
' for the drill. The MDX comes from a working table: a table rebuilt from the stored
' TableOperationsBaseMDX when table operations exist, otherwise the live QueryTableResult. With
' TestingMod_SumAndAverage on, the new MDX is saved as the base and passed through
' AdditionalRowsAndColumnsCalculation. ExecuteInternalQuery runs only for non-empty MDX, and any
' exception is shown in a message box.
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Controls.MSOlap80.InteropAdomd

	Partial Public Class CubePlayerResultsTableSource
		Inherits CubePlayerTableSource


#Region " Isolate LevelWorst Methods "

		''' <summary>
		''' The tag chain must be: QueryTableCell on the clicked item, Level on its owner, and a
		''' non-null tag on the owner's owner. Only a QueryTableParserMember there produces MDX. Any
		''' other tag type leaves strNewBaseMDX empty, so no query runs, though
		''' mvarQueryInternalBase has still been replaced.
		''' </summary>
		Private Sub OnIsolateDescendantLevelWorst(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
			Dim strNewBaseMDX As String = ""
			If sender Is Nothing Then Exit Sub
			' GetType with IsNot is an exact type match, so a subclass of ToolStripMenuItem, or of
			' any tag type checked below, is rejected here.
			If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

			Dim clickedToolStripItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
			If clickedToolStripItem Is Nothing Then Exit Sub
			If clickedToolStripItem.Tag Is Nothing Then Exit Sub
			If clickedToolStripItem.Tag.GetType IsNot GetType(QueryTableCell) Then Exit Sub
			Dim qtc As QueryTableCell = CType(clickedToolStripItem.Tag, QueryTableCell)

			If clickedToolStripItem.OwnerItem Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.Tag Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then Exit Sub

			Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = DirectCast(clickedToolStripItem.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

			If clickedToolStripItem.OwnerItem.OwnerItem Is Nothing Then Exit Sub
			' Only null is tested here; the type of this tag is tested later, inside the Try
			' block.
			If clickedToolStripItem.OwnerItem.OwnerItem.Tag Is Nothing Then Exit Sub

			Dim nHowMany As Integer = 10

			' A result of 0 leaves the handler before the Try block, so mvarQueryInternalBase and
			' the displayed query stay as they were. The worst handlers pass False; the best
			' handler passes True.
			nHowMany = ReturnMemberCountFromDialog(clickedToolStripItem.Text, False)
			If nHowMany = 0 Then Exit Sub

			Dim mstr_Select As String = ""

			Try

				If mvarQueryInternalBase IsNot Nothing Then
					mvarQueryInternalBase = Nothing
				End If
				' The DDLEVELWS history stays only if the grandparent tag is not a parser member;
				' otherwise the next block replaces it with a DD_WORST_DESCENDANT_RV history.
				mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DDLEVELWS_Behavior)
				' New Code to reflect the latest base mdx definitions in order to insert the worst descendants
				' for all totals in Query
				Dim lstrNewBaseMDX As String = ""
				Dim lTempTable As QueryTableResult
				' When table operations exist and a base MDX is stored, the insert is built on a
				' table parsed from that stored base MDX rather than on the displayed query. The
				' measures block copies only measures whose caption contains neither SUMA_STRING
				' nor AVG_STRING. Errors in that loop are swallowed, so the rebuilt table can hold
				' only some of the measures.
				If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
					lstrNewBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

					lTempTable = New QueryTableResult(CType(QueryTableResult.SelectedCube, Cube), lstrNewBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
					lTempTable.DisplayMode = QueryTableResult.DisplayMode
					lTempTable.TableOperationsList = QueryTableResult.TableOperationsList
					' Add only the measures required for calculating totals
					Try
						For Each lQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
							If Not (lQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
								   lQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
								lTempTable.QueryMeasures.Add(lQueryMeasure)
							End If
						Next
					Catch ex As Exception
					End Try
				Else
					' Here lTempTable is the live QueryTableResult itself, so the dimension
					' extraction and insert below work on the displayed table.
					lTempTable = QueryTableResult
				End If
				If clickedToolStripItem.OwnerItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember) Then
					Dim lParserMember As QueryTableParserMember = CType(clickedToolStripItem.OwnerItem.OwnerItem.Tag, QueryTableParserMember)
					If mvarQueryInternalBase IsNot Nothing Then
						mvarQueryInternalBase = Nothing
					End If
					mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DD_WORST_DESCENDANT_RV_Behavior)
					' Sentencia para desagregar ya sea por fila o columna
					Select Case lParserMember.TableAxisIndex
						Case TableAxisIndexEnum.ROWS_Axis
							Dim lStrRowsList As New CPStrings
							lTempTable.ExtractRowDimensions(lStrRowsList, True)
							' The level's UniqueName is read through the BaseObject cast. The
							' returned set is then spliced into the query by
							' GetInsertDimensionMdx, together with the row dimensions just
							' extracted and the member's hierarchy.
							mstr_Select = GetDescendantMemberWorstString(lTempTable.QueryAxisObjects(1), lParserMember, DirectCast(lLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName, nHowMany, qtc)
							strNewBaseMDX = lTempTable.GetInsertDimensionMdx(lParserMember.Level.Heirarchy, lStrRowsList, mstr_Select, "", TableAxisIndexEnum.ROWS_Axis, True, True)

						Case TableAxisIndexEnum.COLUMNS_Axis
							Dim lStrColumnsList As New CPStrings
							lTempTable.ExtractColumnDimensions(lStrColumnsList, True)
							mstr_Select = GetDescendantMemberWorstString(lTempTable.QueryAxisObjects(0), lParserMember, DirectCast(lLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName, nHowMany, qtc)
							strNewBaseMDX = lTempTable.GetInsertDimensionMdx(lParserMember.Level.Heirarchy, lStrColumnsList, mstr_Select, "", TableAxisIndexEnum.COLUMNS_Axis, True, True)
					End Select
				End If

				' New Code to reflect the latest base mdx definitions in order to insert the worst descendants
				' for all totals in Query
				If TestingMod_SumAndAverage Then
					' The new MDX is stored in both the style key and the property before
					' AdditionalRowsAndColumnsCalculation rewrites it. The saved base is therefore
					' the query before that calculation, and the next isolate rebuilds from it.
					If lTempTable.TableOperationsList.Count > 0 AndAlso strNewBaseMDX <> "" Then
						IQueryTableStyle.SetValue("TableOperationsBaseMDX", strNewBaseMDX)
						TableOperationsBaseMDX = strNewBaseMDX
						strNewBaseMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, lTempTable, strNewBaseMDX)
					End If
				End If

			Catch ex As Exception
				' Clearing the MDX here stops the execute step below from running a half-built
				' query after a failure.
				strNewBaseMDX = ""
				MessageBox.Show(ex.Message)
			End Try

			If strNewBaseMDX <> "" Then
				ExecuteInternalQuery(strNewBaseMDX, False)
			End If

		End Sub

		''' <summary>
		''' This works the same way as OnIsolateDescendantLevelWorst, but the tags hold ADOMD client
		''' objects: a Cell on the item and a Member on the owner's owner. The axis comes from
		''' GetTableAxisIndex, the hierarchy from SelectedCube.GetParentHeirarchy, and no cell is
		''' passed to GetDescendantMemberWorstString.
		''' </summary>
		Private Sub OnIsolateDescendantLevelWorstFast(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
			Dim strNewBaseMDX As String = ""
			If sender Is Nothing Then Exit Sub
			If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

			Dim clickedToolStripItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
			If clickedToolStripItem Is Nothing Then Exit Sub
			If clickedToolStripItem.Tag Is Nothing Then Exit Sub
			If clickedToolStripItem.Tag.GetType IsNot GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then Exit Sub
			Dim lAdomdCell As Microsoft.AnalysisServices.AdomdClient.Cell = CType(clickedToolStripItem.Tag, Microsoft.AnalysisServices.AdomdClient.Cell)

			If clickedToolStripItem.OwnerItem Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.Tag Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then Exit Sub

			Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = DirectCast(clickedToolStripItem.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

			If clickedToolStripItem.OwnerItem.OwnerItem Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.OwnerItem.Tag Is Nothing Then Exit Sub
			' The member's type is checked before the Try block here, unlike the first handler, so
			' the cast at the member assignment cannot fail.
			If clickedToolStripItem.OwnerItem.OwnerItem.Tag.GetType IsNot GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then Exit Sub

			Dim nHowMany As Integer = 10

			nHowMany = ReturnMemberCountFromDialog(clickedToolStripItem.Text, False)
			If nHowMany = 0 Then Exit Sub

			Dim mstr_Select As String = ""

			Try

				If mvarQueryInternalBase IsNot Nothing Then
					mvarQueryInternalBase = Nothing
				End If
				mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DDLEVELWS_Behavior)
				' New Code to reflect the latest base mdx definitions in order to insert the worst descendants
				' for all totals in Query
				Dim lstrNewBaseMDX As String = ""
				Dim lTempTable As QueryTableResult
				If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
					lstrNewBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

					lTempTable = New QueryTableResult(CType(QueryTableResult.SelectedCube, Cube), lstrNewBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
					lTempTable.DisplayMode = QueryTableResult.DisplayMode
					lTempTable.TableOperationsList = QueryTableResult.TableOperationsList
					' Add only the measures required for calculating totals
					Try
						For Each lQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
							If Not (lQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
								   lQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
								lTempTable.QueryMeasures.Add(lQueryMeasure)
							End If
						Next
					Catch ex As Exception
					End Try
				Else
					lTempTable = QueryTableResult
				End If
				Dim lMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(clickedToolStripItem.OwnerItem.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
				If mvarQueryInternalBase IsNot Nothing Then
					mvarQueryInternalBase = Nothing
				End If
				mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DD_WORST_DESCENDANT_RV_Behavior)
				' Sentencia para desagregar ya sea por fila o columna
				Select Case GetTableAxisIndex(lMember)
					Case TableAxisIndexEnum.ROWS_Axis
						Dim lStrRowsList As New CPStrings
						lTempTable.ExtractRowDimensions(lStrRowsList, True)
						mstr_Select = GetDescendantMemberWorstString(lTempTable.QueryAxisObjects(1), lMember, DirectCast(lLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName, nHowMany)
						strNewBaseMDX = lTempTable.GetInsertDimensionMdx(lTempTable.SelectedCube.GetParentHeirarchy(lMember), lStrRowsList, mstr_Select, "", TableAxisIndexEnum.ROWS_Axis, True, True)

					Case TableAxisIndexEnum.COLUMNS_Axis
						Dim lStrColumnsList As New CPStrings
						lTempTable.ExtractColumnDimensions(lStrColumnsList, True)
						mstr_Select = GetDescendantMemberWorstString(lTempTable.QueryAxisObjects(0), lMember, DirectCast(lLevel, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName, nHowMany)
						strNewBaseMDX = lTempTable.GetInsertDimensionMdx(lTempTable.SelectedCube.GetParentHeirarchy(lMember), lStrColumnsList, mstr_Select, "", TableAxisIndexEnum.COLUMNS_Axis, True, True)
				End Select
				' New Code to reflect the latest base mdx definitions in order to insert the worst descendants
				' for all totals in Query
				If TestingMod_SumAndAverage Then
					' As in the first handler, the pre-calculation MDX becomes the stored base,
					' and only the copy returned by AdditionalRowsAndColumnsCalculation is
					' executed.
					If lTempTable.TableOperationsList.Count > 0 AndAlso strNewBaseMDX <> "" Then
						IQueryTableStyle.SetValue("TableOperationsBaseMDX", strNewBaseMDX)
						TableOperationsBaseMDX = strNewBaseMDX
						strNewBaseMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, lTempTable, strNewBaseMDX)
					End If
				End If

			Catch ex As Exception
				strNewBaseMDX = ""
				MessageBox.Show(ex.Message)
			End Try

			If strNewBaseMDX <> "" Then
				ExecuteInternalQuery(strNewBaseMDX, False)
			End If

		End Sub

#End Region

#Region " Isolate LevelBest Methods "

		''' <summary>
		''' Unlike the worst handlers, this needs no Level on the owner item.
		''' GetDrillDownLevelBestMDX returns the whole query, which is executed directly instead of
		''' being spliced in through GetInsertDimensionMdx.
		''' </summary>
		Private Sub OnIsolateLevelBest(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
			If sender Is Nothing Then Exit Sub
			If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

			Dim clickedToolStripItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
			If clickedToolStripItem Is Nothing Then Exit Sub
			If clickedToolStripItem.Tag Is Nothing Then Exit Sub
			If clickedToolStripItem.Tag.GetType IsNot GetType(QueryTableCell) Then Exit Sub
			Dim qtc As QueryTableCell = CType(clickedToolStripItem.Tag, QueryTableCell)

			' The owner item only has to exist; its Tag is never read in this handler.
			If clickedToolStripItem.OwnerItem Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.OwnerItem Is Nothing Then Exit Sub
			If clickedToolStripItem.OwnerItem.OwnerItem.Tag Is Nothing Then Exit Sub

			Dim nHowMany As Integer = 10

			nHowMany = ReturnMemberCountFromDialog(clickedToolStripItem.Text, True)
			If nHowMany = 0 Then Exit Sub

			Dim mstr_Select As String = ""

			Try

				If mvarQueryInternalBase IsNot Nothing Then
					mvarQueryInternalBase = Nothing
				End If
				' The DDLEVELBS history is kept for every grandparent tag type. Only the
				' parser-member path fills in its names below.
				mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DDLEVELBS_Behavior)
				' New Code to reflect the latest base mdx definitions in order to insert the worst descendants
				' for all totals in Query
				Dim lstrNewBaseMDX As String = ""
				Dim lTempTable As QueryTableResult
				If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
					lstrNewBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

					lTempTable = New QueryTableResult(CType(QueryTableResult.SelectedCube, Cube), lstrNewBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
					lTempTable.DisplayMode = QueryTableResult.DisplayMode
					lTempTable.TableOperationsList = QueryTableResult.TableOperationsList
					' Add only the measures required for calculating totals
					Try
						For Each lQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures
							If Not (lQueryMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
								   lQueryMeasure.MeasureCaption.Contains(AVG_STRING)) Then
								lTempTable.QueryMeasures.Add(lQueryMeasure)
							End If
						Next
					Catch ex As Exception
					End Try
				Else
					lTempTable = QueryTableResult
				End If
				If clickedToolStripItem.OwnerItem.OwnerItem.Tag.GetType Is GetType(QueryTableParserMember) Then
					Dim lParserMember As QueryTableParserMember = CType(clickedToolStripItem.OwnerItem.OwnerItem.Tag, QueryTableParserMember)
					' The parser member and the cell are wrapped in TableMember and TableCell for
					' QueryDrillDown. Any other tag type leaves mstr_Select empty, so nothing
					' runs.
					mstr_Select = lTempTable.QueryDrillDown.GetDrillDownLevelBestMDX(New TableMember(lParserMember), nHowMany, New TableCell(qtc))
					mvarQueryInternalBase.ShortName = lParserMember.Caption
					mvarQueryInternalBase.ItemUniqueName = lParserMember.UniqueName
					' The friendly name is the localized resource text followed by the caption in
					' parentheses; for a caption North it ends in "(North)".
					mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0022_DDLEVEL_EX_TOP & "(" & lParserMember.Caption & ")"
				End If

				' New Code to reflect the latest base mdx definitions in order to insert the worst descendants
				' for all totals in Query
				If TestingMod_SumAndAverage Then
					' The best handler keeps its query in mstr_Select, so mstr_Select is what gets
					' stored as the base and then expanded.
					If lTempTable.TableOperationsList.Count > 0 AndAlso mstr_Select <> "" Then
						IQueryTableStyle.SetValue("TableOperationsBaseMDX", mstr_Select)
						TableOperationsBaseMDX = mstr_Select
						mstr_Select = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, lTempTable, mstr_Select)
					End If
				End If

			Catch ex As Exception
				mstr_Select = ""
				MessageBox.Show(ex.Message)
			End Try

			' Runs only when a query was produced. An exception in the Try block clears
			' mstr_Select, so nothing runs.
			If mstr_Select <> "" Then
				ExecuteInternalQuery(mstr_Select, False)
			End If

		End Sub


#End Region


	End Class

End Namespace
