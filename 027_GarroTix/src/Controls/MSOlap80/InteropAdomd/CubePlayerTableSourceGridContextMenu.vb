' Handles a context-menu request to remove members from one hierarchy in the cube player's table.
' The clicked item's Tag identifies the hierarchy and its current members, and the user picks
' members in an isolate dialog. The result then either goes to the designer command path or is
' used to rebuild the MDX. The rebuilt query wraps the clicked axis's set in Filter(set,
' NOT(expression)) and copies the other axis and the WITH, WHERE and CELL PROPERTIES clauses from
' a base result. When table operations are active, that base comes from the stored
' TableOperationsBaseMDX, and the new MDX is stored back before sum and average rows are appended.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ConnectionManager

Namespace Controls.MSOlap80.InteropAdomd


	Partial Public Class CubePlayerTableSource
		Inherits CubePlayerBaseSource
		Implements IQueryGridSyle

		' use a public variable for testing

#Region "Remove Members"
		''' <summary>
		''' Each early exit leaves the query untouched: there must be a cell set, a current cube,
		''' and a ToolStripMenuItem sender carrying a Tag.
		''' </summary>
		Protected Sub OnMenuRemoveMembers(ByVal sender As Object, ByVal e As EventArgs)

			If (QueryTableResult Is Nothing) Then Exit Sub
			If (QueryTableResult.CellSet Is Nothing) Then Exit Sub
			If (mvarCurrentCube Is Nothing) Then Exit Sub

			If (sender Is Nothing) Then Exit Sub
			' The comparison is on the exact runtime type, so a subclass of ToolStripMenuItem is
			' rejected too.
			If (sender.GetType IsNot GetType(ToolStripMenuItem)) Then Exit Sub

			Dim currentItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

			If (currentItem Is Nothing) Then Exit Sub
			If (currentItem.Tag Is Nothing) Then Exit Sub

			Dim members As QueryTableParserMembers = Nothing
			Dim members_fast As QueryAdomdCellMembers = Nothing

			Dim currParserMember As QueryTableParserMember = Nothing
			Dim cmElement As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

			Dim HeirUniname As String = ""
			Dim preDefMDX As String = ""
			Dim newMemberExpression As String = ""

			' -1 means no axis is known yet; it survives only when the Tag is neither handled
			' type, and the check after the Select then exits.
			Dim currTableAxisIndex As TableAxisIndexEnum = CType(-1, TableAxisIndexEnum)

			Const doQueryElement As Boolean = True

			' Select Case on a constant True runs the first Case whose expression is True, so this
			' dispatches on the Tag's exact type: a parser member yields the full member list, an
			' AdomdClient Member yields the fast list and its axis from GetTableAxisIndex.
			Select Case doQueryElement

				Case currentItem.Tag.GetType Is GetType(QueryTableParserMember)
					currParserMember = CType(currentItem.Tag, QueryTableParserMember)
					HeirUniname = currParserMember.HierarchyUniqueName
					members = QueryTableResult.GetDimensionMembers(currParserMember, True)
					currTableAxisIndex = currParserMember.TableAxisIndex

				Case currentItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
					cmElement = CType(currentItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
					HeirUniname = mvarCurrentCube.GetParentHeirarchyUniqueName(cmElement)
					members_fast = QueryTableResult.GetDimensionMembers_FastMethod(cmElement, Me.GetTableAxisIndex(cmElement))
					currTableAxisIndex = Me.GetTableAxisIndex(cmElement)

			End Select

			If (HeirUniname = "") Then Exit Sub
			If (currTableAxisIndex = CType(-1, TableAxisIndexEnum)) Then Exit Sub

			Dim commandChanged As Boolean

			Dim selectedHierarchy = mvarCurrentCube.HeirarchyFromUniqueName(HeirUniname)
			If (selectedHierarchy Is Nothing) Then
				Exit Sub
			End If

			With New DialogIsolateDimensionMembers(selectedHierarchy, True)

				.ImageList16 = Me.ImageList16
				.ImageList16Olap = Me.ImageList16Olap
				.SetButtonIcons()

				' Only one of the two lists was filled above, so at most one reaches the dialog;
				' if neither was filled, Members is left unset.
				Select Case True
					Case members IsNot Nothing
						.Members = members
					Case members_fast IsNot Nothing
						.Members = members_fast
				End Select

				' The existing WITH clause goes in and is read back after OK into preDefMDX,
				' together with the removal expression in MdxCommand.
				.WithMemberExpression = QueryTableResult.WithClause

				.ShowDialog(Me)

				' commandChanged turns True only on OK; the dialog is closed and disposed on both
				' outcomes.
				commandChanged = False
				If (.DialogOk = True) Then
					newMemberExpression = .MdxCommand
					preDefMDX = .WithMemberExpression
					commandChanged = True
				End If

				.Close()
				.Dispose()
			End With

			If (commandChanged = True) Then

				' In designer mode the removal goes to DesignerCommandClick instead of MDX. A
				' hierarchy whose unique name starts with measuresHUn (case-insensitive) uses
				' "RemoveMoreMeasures"; any other uses "Remove". The method then returns without
				' building a query.
				Call CheckForDesigner()
				If IsItDesigner = True Then

					Try

						IsItDesigner = False
						' Remove measures
						If selectedHierarchy.UniqueName.ToUpper.StartsWith(Me.measuresHUn.ToUpper) Then Call Me.DesignerCommandClick(sender, Nothing, "RemoveMoreMeasures", False, newMemberExpression, Nothing, "", "", Nothing, Nothing) Else Call Me.DesignerCommandClick(sender, Nothing, "Remove", True, newMemberExpression, Nothing, "99", "", Nothing, Nothing)
					Catch ex As Exception
						' A failing designer command is passed to the utility handler, and the
						' method still returns below.
						Global.GarroTix.Orion.Utility.E(ex)
					End Try

					Exit Sub

				End If

			End If

			Dim oldQueryTableResult As QueryTableResult

			' The If(...,1,0)=1 form is a plain boolean test: table operations exist and a base
			' MDX is stored. The base result is then rebuilt from that MDX with the same cube and
			' row/column hierarchies. Measures whose captions contain SUMA_STRING or AVG_STRING
			' are skipped, so the filter applies to the query without the appended totals.
			If If(Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False, 1, 0) = 1 Then

				Dim currOQT As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
				oldQueryTableResult = New QueryTableResult(Me.QueryTableResult.SelectedCube, currOQT, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)

				oldQueryTableResult.DisplayMode = Me.QueryTableResult.DisplayMode
				oldQueryTableResult.TableOperationsList = Me.QueryTableResult.TableOperationsList

				Try

					For Each qm As QueryMeasure In Me.QueryTableResult.QueryMeasures

						' if measure caption contains AVG or SUM next measure 
						If qm.MeasureCaption.Contains(SUMA_STRING) OrElse qm.MeasureCaption.Contains(AVG_STRING) Then Continue For

						' add given measure 
						oldQueryTableResult.QueryMeasures.Add(qm)

					Next

				Catch exc As Exception


				End Try

			Else
				' Without table operations the live result serves as the base directly.
				oldQueryTableResult = Me.QueryTableResult

			End If


			Dim newMDX As String = ""
			Dim newMDX2 As String = ""

			' On Cancel, or when the dialog returns no expression, newMDX stays empty and nothing
			' is executed at the end.
			If (newMemberExpression <> "") Then

				Dim queryCmndPropertiesNewMember As String = ""
				Dim queryCmndPropertiesNewMember_Dim As String = ""

				Dim perCmndPropertiesNewMember As String = ""
				Dim perCmndPropertiesPerNewMember_Dim As String = ""

				' For each existing axis, NoDimensionPropertiesString gives the axis set and
				' DimensionPropertiesString(True) its properties list; a missing axis leaves both
				' strings empty.
				If (oldQueryTableResult.QueryAxisObjects.Count > 0) Then

					queryCmndPropertiesNewMember_Dim = oldQueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
					queryCmndPropertiesNewMember += oldQueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)

				End If

				If (oldQueryTableResult.QueryAxisObjects.Count > 1) Then

					perCmndPropertiesPerNewMember_Dim = oldQueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
					perCmndPropertiesNewMember += oldQueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)

				End If

				' Each fragment is followed by "|", and the assembled string is passed through
				' CommonRoutines.OptimizeMdxCommand. The filter goes on whichever axis the clicked
				' member came from, and the other axis is copied unchanged.
				Select Case currTableAxisIndex

					Case TableAxisIndexEnum.Axis0Index
						' The columns case needs only an axis 0 set; axis 1 is added when present.
						' With set S and expression E this yields "SELECT|Filter|(|S,
						' |NOT|(|E|)|)|ON AXIS(0)|…FROM|cube|".
						If (queryCmndPropertiesNewMember_Dim <> "") Then

							If (oldQueryTableResult.WithClause <> "") Then
								newMDX += "WITH|" + oldQueryTableResult.WithClause + "|"
							End If

							newMDX += "SELECT|"

							If (oldQueryTableResult.IsNonEmptyDefinedOnColumn = True) Then
								newMDX += "NON EMPTY|"
							End If

							newMDX += "Filter|"

							newMDX += "(|"

							newMDX += queryCmndPropertiesNewMember_Dim
							newMDX += ", |"

							newMDX += "NOT|"
							newMDX += "(|"
							newMDX += newMemberExpression + "|"
							newMDX += ")|"
							newMDX += ")|"

							If (queryCmndPropertiesNewMember <> "") Then

								newMDX += "DIMENSION PROPERTIES|"
								newMDX += queryCmndPropertiesNewMember + "|"

							End If

							newMDX += "ON AXIS(0)|"

							If (perCmndPropertiesPerNewMember_Dim <> "") Then

								newMDX += ",|"

								If (oldQueryTableResult.IsNonEmptyDefinedOnRow = True) Then
									newMDX += "NON EMPTY|"
								End If

								newMDX += perCmndPropertiesPerNewMember_Dim + "|"

								If (perCmndPropertiesNewMember <> "") Then

									newMDX += "DIMENSION PROPERTIES|"
									newMDX += perCmndPropertiesNewMember + "|"

								End If

								newMDX += "ON AXIS(1)|"

							End If

							newMDX += "FROM|"
							newMDX += oldQueryTableResult.CubeName + "|"

							If (oldQueryTableResult.WhereClause <> "") Then
								' WHERE gets no trailing "|", and CELL PROPERTIES is preceded by
								' two line breaks; the rows branch builds them the same way.
								newMDX += "WHERE|" & oldQueryTableResult.WhereClause
							End If

							If (oldQueryTableResult.CellPropertiesClause <> "") Then
								newMDX += vbCrLf + vbCrLf + "CELL PROPERTIES|" & oldQueryTableResult.CellPropertiesClause
							End If

							newMDX = CommonRoutines.OptimizeMdxCommand(newMDX)

						End If

					Case TableAxisIndexEnum.Axis1Index
						' The rows case needs both sets, because axis 0 is always emitted before
						' the filtered axis 1.
						If (queryCmndPropertiesNewMember_Dim <> "") AndAlso (perCmndPropertiesPerNewMember_Dim <> "") Then

							If (oldQueryTableResult.WithClause <> "") Then
								newMDX += "WITH|" + oldQueryTableResult.WithClause + "|"
							End If

							newMDX += "SELECT|"

							If (oldQueryTableResult.IsNonEmptyDefinedOnColumn = True) Then
								newMDX += "NON EMPTY|"
							End If

							newMDX += queryCmndPropertiesNewMember_Dim + "|"

							If (queryCmndPropertiesNewMember <> "") Then

								newMDX += "DIMENSION PROPERTIES|"
								newMDX += queryCmndPropertiesNewMember + "|"

							End If

							newMDX += "ON AXIS(0)|"
							newMDX += ",|"

							If (oldQueryTableResult.IsNonEmptyDefinedOnRow = True) Then
								newMDX += "NON EMPTY|"
							End If

							newMDX += "Filter|"

							newMDX += "(|"

							newMDX += perCmndPropertiesPerNewMember_Dim
							newMDX += ", |"

							newMDX += "NOT|"
							newMDX += "(|"
							newMDX += newMemberExpression + "|"
							newMDX += ")|"
							newMDX += ")|"

							If (perCmndPropertiesNewMember <> "") Then

								newMDX += "DIMENSION PROPERTIES|"
								newMDX += perCmndPropertiesNewMember + "|"

							End If

							newMDX += "ON AXIS(1)|"

							newMDX += "FROM|"
							newMDX += oldQueryTableResult.CubeName + "|"

							If (oldQueryTableResult.WhereClause <> "") Then
								newMDX += "WHERE|" & oldQueryTableResult.WhereClause
							End If

							If (oldQueryTableResult.CellPropertiesClause <> "") Then
								newMDX += vbCrLf + vbCrLf + "CELL PROPERTIES|" & oldQueryTableResult.CellPropertiesClause
							End If

							newMDX = CommonRoutines.OptimizeMdxCommand(newMDX)

						End If

				End Select

			End If

			' A new history entry of kind IsolateMembers replaces the internal base. Its names are
			' filled only when the hierarchy's unique name differs from its dimension's, e.g.
			' "Dim.Hier" with the localized remove-member caption.
			mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IsolateMembers)

			If (Not selectedHierarchy.Dimension.UniqueName = selectedHierarchy.UniqueName) Then
				mvarQueryInternalBase.ShortName = selectedHierarchy.Dimension.Name + "." + selectedHierarchy.Name
				mvarQueryInternalBase.ItemUniqueName = selectedHierarchy.Dimension.UniqueName + "." + selectedHierarchy.UniqueName
				mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0013_REMOVE_MEMBER & " (" + mvarQueryInternalBase.ShortName + ")"
			End If

			' The filtered MDX is stored as the new base before
			' AdditionalRowsAndColumnsCalculation appends sum and average, so a later removal
			' starts again from a query without them.
			If Me.TestingMod_SumAndAverage = True Then

				' added for #clear
				If Me.QueryTableResult.TableOperationsList.Count > 0 AndAlso newMDX <> "" Then

					IQueryTableStyle.SetValue("TableOperationsBaseMDX", newMDX)

					' Treba nadovezati na novi mdx summ i average
					newMDX = AdditionalRowsAndColumnsCalculation(sender, e, oldQueryTableResult, newMDX)

				End If

			End If

			' Only a non-empty command is executed, so the designer path and a cancelled dialog
			' never reach the server.
			If (newMDX <> "") Then
				ExecuteInternalQuery(newMDX, False)
			End If

		End Sub
#End Region

		''' <summary>
		''' Read-only access to the mvarExceptionMeasure field; the remove-members handler neither
		''' reads nor writes it.
		''' </summary>
		Public ReadOnly Property ExceptionMeasure As QueryMeasure
			Get
				Return mvarExceptionMeasure
			End Get
		End Property

	End Class

End Namespace
