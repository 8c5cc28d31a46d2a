' Builds and runs the MDX behind the table's Filter Parent and Isolate Parent menu commands for
' CubePlayerTableSource. Both handlers read the clicked QueryTableParserMember from the menu
' item's Tag and replace the shared mvarQueryInternalBase with a new QueryHistory labelled from
' the member. Each works out a count of ".Parent" steps from the member's level depth and passes
' any MDX it gets to ExecuteInternalQuery. GetIsolateParanetMdx wraps QueryTableResult's isolate
' expression in a full SELECT and prunes calculated WITH members of the same dimension.
' GetWhereClause2005 lists filter-axis members of the last cell set that the WHERE text names but
' a given filter collection does not. Query text is built as pipe-separated pieces and passed
' through CommonRoutines.OptimizeMdxCommand.
#Region " Imports "

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Metadata
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MetaDataContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OlapEnums
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTixAdomdConstants

Imports GarroTix.Controls.MSOlap80.InteropAdomd.ContextSourceEnums
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ClientGuiEnums
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MetaDataContext.Enums

Imports GarroTix.Orion
Imports GarroTix.Orion.Core


#End Region

Namespace Controls.MSOlap80.InteropAdomd

	Partial Public Class CubePlayerTableSource
		Inherits CubePlayerBaseSource

#Region " Events "
		''' <summary>
		''' Click handler for Filter Parent. It returns silently unless the sender's exact type is
		''' ToolStripMenuItem and the Tag's exact type is QueryTableParserMember; the GetType
		''' comparison rejects subclasses.
		''' </summary>
		Private Sub OnFilterParent(ByVal sender As Object, ByVal e As EventArgs)
			If (sender Is Nothing) Then Return
			If (sender.GetType IsNot GetType(ToolStripMenuItem)) Then Return
			Dim MyToolStripMenuItem As ToolStripMenuItem

			MyToolStripMenuItem = CType(sender, ToolStripMenuItem)

			If (MyToolStripMenuItem Is Nothing) Then Return
			If (MyToolStripMenuItem.Tag Is Nothing) Then Return
			If (MyToolStripMenuItem.Tag.GetType IsNot GetType(QueryTableParserMember)) Then Return

			Dim MyQueryTableMember As QueryTableParserMember
			Dim mvarMdxQuery As String = ""
			Dim MyQueryTableHierarchy As QueryTableParserHeirarchy
			Dim MyQueryTableMember2 As QueryTableParserMember
			Dim CurrentLevelDepth As Integer = 0

			If (mvarQueryInternalBase IsNot Nothing) Then mvarQueryInternalBase = Nothing
			' The previous history entry is dropped before any axis check. Later early returns
			' leave this fresh entry in place without labels or a query.
			mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.FilterParent)

			MyQueryTableMember = MyToolStripMenuItem.Tag

			CurrentLevelDepth = 0
			Dim levelDepthStar As String = ""

			' A member below the top level (LevelDepth > 0) is handled by counting parent steps. A
			' top-level member instead gets a query that rebuilds its axis without its own
			' hierarchy.
			If (MyQueryTableMember.LevelDepth > 0) Then
				Select Case MyQueryTableMember.TableAxisIndex
					Case TableAxisIndexEnum.ColumnIndex
						If (QueryTableResult.TableColumnParser.Hierarchies Is Nothing) Then Return
						MyQueryTableHierarchy = QueryTableResult.TableColumnParser.Hierarchies.Item(MyQueryTableMember.HierarchyUniqueName)
						If (MyQueryTableHierarchy Is Nothing) Then Return
						If (MyQueryTableHierarchy.TableLevels Is Nothing) Then Return
						If (MyQueryTableHierarchy.TableLevels.Count <= 0) Then Return
						If (MyQueryTableHierarchy.ParserMembers Is Nothing) Then Return
						If (MyQueryTableHierarchy.ParserMembers.Count <= 0) Then Return
						MyQueryTableMember2 = MyQueryTableHierarchy.ParserMembers.Item(MyQueryTableMember.UniqueName)
						' Example: with 4 table levels and LevelDepth 1, 4 - 1 - 1 = 2, so
						' ".Parent.Parent" is built below. A member on the last level gives 0, so
						' no MDX is built and nothing is executed.
						CurrentLevelDepth = MyQueryTableHierarchy.TableLevels.Count - MyQueryTableMember.LevelDepth - 1
					Case TableAxisIndexEnum.RowIndex
						If (QueryTableResult.TableRowParser.Hierarchies Is Nothing) Then Return
						MyQueryTableHierarchy = QueryTableResult.TableRowParser.Hierarchies.Item(MyQueryTableMember.HierarchyUniqueName)
						If (MyQueryTableHierarchy Is Nothing) Then Return
						If (MyQueryTableHierarchy.TableLevels Is Nothing) Then Return
						If (MyQueryTableHierarchy.TableLevels.Count <= 0) Then Return
						If (MyQueryTableHierarchy.ParserMembers Is Nothing) Then Return
						If (MyQueryTableHierarchy.ParserMembers.Count <= 0) Then Return
						MyQueryTableMember2 = MyQueryTableHierarchy.ParserMembers.Item(MyQueryTableMember.UniqueName)
						CurrentLevelDepth = MyQueryTableHierarchy.TableLevels.Count - MyQueryTableMember.LevelDepth - 1
				End Select
			Else
				' cpStr gathers every other hierarchy on the same axis. The member's own hierarchy
				' is left out, so the rebuilt axis no longer shows it.
				Dim cpStr As New GarroTix.Strings.CPStrings
				Select Case MyQueryTableMember.TableAxisIndex
					Case TableAxisIndexEnum.ColumnIndex
						If (QueryTableResult.TableColumnParser.Hierarchies Is Nothing) Then Return
						If (QueryTableResult.TableColumnParser.Hierarchies.Count <= 0) Then Return
						For Each TableHierarchy As QueryTableParserHeirarchy In QueryTableResult.TableColumnParser.Hierarchies
							If (TableHierarchy.HiearchyUniqueName <> MyQueryTableMember.HierarchyUniqueName) Then cpStr.Add(TableHierarchy.HiearchyUniqueName)
						Next
						' If no other hierarchy is on the column axis, nothing is left to show.
						' The handler then quits before the labels are set.
						If (cpStr.Count < 1) Then Return
						mvarMdxQuery = QueryTableResult.GetColumnDimensionMdx(cpStr)
						mvarMdxQuery = CommonRoutines.OptimizeMdxCommand(mvarMdxQuery)
					Case TableAxisIndexEnum.RowIndex
						If (QueryTableResult.TableRowParser.Hierarchies Is Nothing) Then Return
						If (QueryTableResult.TableRowParser.Hierarchies.Count <= 0) Then Return
						For Each TableHierarchy As QueryTableParserHeirarchy In QueryTableResult.TableRowParser.Hierarchies
							If (TableHierarchy.HiearchyUniqueName <> MyQueryTableMember.HierarchyUniqueName) Then cpStr.Add(TableHierarchy.HiearchyUniqueName)
						Next
						Dim cpStrCount1 As Integer = cpStr.Count
						' On the row axis, removing the only hierarchy leaves a one-axis query: an
						' optional WITH, the first axis clause on AXIS(0), the cube and an
						' optional WHERE. If QueryAxisObjects is empty, the query stays empty and
						' nothing runs.
						If (cpStrCount1 = 0) Then
							If (QueryTableResult.QueryAxisObjects.Count > 0) Then
								If (QueryTableResult.WithClause <> "") Then mvarMdxQuery &= "WITH|" & QueryTableResult.WithClause & "|"

								mvarMdxQuery &= "SELECT|"
								mvarMdxQuery &= QueryTableResult.QueryAxisObjects.Item(0).AxisClause & "|"
								mvarMdxQuery &= "ON AXIS(0)|"
								mvarMdxQuery &= "FROM|"
								mvarMdxQuery &= QueryTableResult.CubeName & "|"
								If (QueryTableResult.WhereClause <> "") Then mvarMdxQuery &= "WHERE|" & QueryTableResult.WhereClause
								mvarMdxQuery = CommonRoutines.OptimizeMdxCommand(mvarMdxQuery)
							End If
						ElseIf (cpStrCount1 > 0) Then
							mvarMdxQuery = QueryTableResult.GetRowDimensionMdx(cpStr)
							mvarMdxQuery = CommonRoutines.OptimizeMdxCommand(mvarMdxQuery)
						End If
				End Select
			End If

			' This is reached only with a positive depth from the LevelDepth > 0 branch. It sets
			' mvarMdxQuery from the drill-down builder's filter-parent MDX and appends the
			' result's CELL PROPERTIES clause when one exists.
			If (CurrentLevelDepth > 0) Then
				For i As Integer = 1 To CurrentLevelDepth
					levelDepthStar &= ".Parent"
				Next
				mvarMdxQuery = QueryTableResult.QueryDrillDown.GetFilterParentMdx(MyQueryTableMember, levelDepthStar)
				If QueryTableResult.CellPropertiesClause <> "" Then
					mvarMdxQuery &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
				End If
			End If

			' The entry is labelled with the member's caption as short name, its unique name, and
			' "Filter Parent ( caption )" as friendly name.
			CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = MyQueryTableMember.Caption
			CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = MyQueryTableMember.UniqueName
			CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "Filter Parent ( " & MyQueryTableMember.Caption & " )"

			' An empty query, as for a last-level member, runs nothing, but the labelled history
			' entry still replaces the old one.
			If (mvarMdxQuery <> "") Then ExecuteInternalQuery(mvarMdxQuery, False)
		End Sub

		''' <summary>
		''' Isolate Parent handler, with the same sender and Tag checks as OnFilterParent. It always
		''' asks GetIsolateParentMdx for the query, even with zero parent steps.
		''' </summary>
		Private Sub OnIsolateParent(ByVal sender As Object, ByVal e As EventArgs)
			If (sender Is Nothing) Then Return
			If (sender.GetType IsNot GetType(ToolStripMenuItem)) Then Return
			Dim MyToolStripMenuItem As ToolStripMenuItem

			MyToolStripMenuItem = CType(sender, ToolStripMenuItem)

			If (MyToolStripMenuItem Is Nothing) Then Return
			If (MyToolStripMenuItem.Tag Is Nothing) Then Return
			If (MyToolStripMenuItem.Tag.GetType IsNot GetType(QueryTableParserMember)) Then Return
			Dim mvarMdxQuery As String = ""
			Dim MyQueryTableMember As QueryTableParserMember
			Dim MyQueryTableHierarchy As QueryTableParserHeirarchy
			Dim MyQueryTableMember2 As QueryTableParserMember
			Dim CurrentLevelDepth As Integer = 0

			If (mvarQueryInternalBase IsNot Nothing) Then mvarQueryInternalBase = Nothing
			mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IsolateParent)

			MyQueryTableMember = MyToolStripMenuItem.Tag

			If (MyQueryTableMember Is Nothing) Then Return
			CurrentLevelDepth = 0
			Dim leveldepthStat As String = ""

			Select Case MyQueryTableMember.TableAxisIndex
				Case TableAxisIndexEnum.ColumnIndex
					If (QueryTableResult.TableColumnParser.Hierarchies Is Nothing) Then Return
					MyQueryTableHierarchy = QueryTableResult.TableColumnParser.Hierarchies.Item(MyQueryTableMember.HierarchyUniqueName)
					If (MyQueryTableHierarchy Is Nothing) Then Return
					If (MyQueryTableHierarchy.TableLevels Is Nothing) Then Return
					If (MyQueryTableHierarchy.TableLevels.Count <= 0) Then Return
					If (MyQueryTableHierarchy.ParserMembers Is Nothing) Then Return
					If (MyQueryTableHierarchy.ParserMembers.Count <= 0) Then Return
					MyQueryTableMember2 = MyQueryTableHierarchy.ParserMembers.Item(MyQueryTableMember.UniqueName)
					' When the parser member carries a Member object, the step count is that
					' object's LevelDepth minus the parser member's LevelDepth. For example, 3 - 1
					' = 2 gives ".Parent.Parent". Otherwise the table-level formula from
					' OnFilterParent is used.
					If (MyQueryTableMember.Member IsNot Nothing) Then
						CurrentLevelDepth = MyQueryTableMember.Member.LevelDepth - MyQueryTableMember.LevelDepth
					Else
						CurrentLevelDepth = MyQueryTableHierarchy.TableLevels.Count - MyQueryTableMember.LevelDepth - 1
					End If
				Case TableAxisIndexEnum.RowIndex
					If (QueryTableResult.TableRowParser.Hierarchies Is Nothing) Then Return
					MyQueryTableHierarchy = QueryTableResult.TableRowParser.Hierarchies.Item(MyQueryTableMember.HierarchyUniqueName)
					If (MyQueryTableHierarchy Is Nothing) Then Return
					If (MyQueryTableHierarchy.TableLevels Is Nothing) Then Return
					If (MyQueryTableHierarchy.TableLevels.Count <= 0) Then Return
					If (MyQueryTableHierarchy.ParserMembers Is Nothing) Then Return
					If (MyQueryTableHierarchy.ParserMembers.Count <= 0) Then Return
					MyQueryTableMember2 = MyQueryTableHierarchy.ParserMembers.Item(MyQueryTableMember.UniqueName)
					If (MyQueryTableMember.Member IsNot Nothing) Then
						CurrentLevelDepth = MyQueryTableMember.Member.LevelDepth - MyQueryTableMember.LevelDepth
					Else
						CurrentLevelDepth = MyQueryTableHierarchy.TableLevels.Count - MyQueryTableMember.LevelDepth - 1
					End If
			End Select

			' A zero or negative depth, or an axis index outside the two cases, leaves
			' leveldepthStat empty. That empty suffix is still passed on.
			If (CurrentLevelDepth > 0) Then
				For i As Integer = 1 To CurrentLevelDepth
					leveldepthStat &= ".Parent"
				Next
			End If

			' Unlike OnFilterParent, no CELL PROPERTIES clause is appended here.
			mvarMdxQuery = QueryTableResult.QueryDrillDown.GetIsolateParentMdx(MyQueryTableMember, leveldepthStat)

			CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = MyQueryTableMember.Caption
			CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = MyQueryTableMember.UniqueName
			CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "Isolate Parent ( " & MyQueryTableMember.Caption & " )"

			If (mvarMdxQuery <> "") Then ExecuteInternalQuery(mvarMdxQuery, False)
		End Sub
#End Region

#Region " Methods "


		''' <summary>
		''' Builds a complete SELECT that puts QueryTableResult's isolate-parent set on the clicked
		''' member's axis. It keeps the other axis, the cube and the WHERE clause from the current
		''' result, and returns "" when GetIsolateParentMdxCommand yields nothing.
		''' </summary>
		Friend Function GetIsolateParanetMdx(ByVal MyMdxTableCellMember As QueryTableParserMember) As String
			Dim MdxQuery As String = ""
			Dim mvarTempMdx As String = ""
			Dim WithMdx As String = ""

			mvarTempMdx = QueryTableResult.GetIsolateParentMdxCommand(MyMdxTableCellMember)

			If (mvarTempMdx <> "") Then
				If (QueryTableResult.WithClause <> "") Then WithMdx = QueryTableResult.WithClause

				'IMPORTANT: clean all extra with expressions in Query Table Cubes!
				If WithMdx <> "" Then
					Dim WithItemUniqueName As String = ""
					Try
						Dim MyQueryTableMembers As QueryTableParserMembers = Nothing
						Dim WithMember As QueryWithMember
						Dim assigned As Boolean
						Dim intIndex1 As Integer

						QueryTableResult.ExtractWithMembers() 'Note: if not executed the QueryWithMembers Collection is nothing

						' The pruning below removes items from QueryTableResult.QueryWithMembers
						' itself. The removed calculated members are therefore gone from that
						' result object, not just from this query.
						If (QueryTableResult.QueryWithMembers.Count > 0) Then
							MyQueryTableMembers = QueryTableResult.GetDimensionMembers(MyMdxTableCellMember, True)
							If (MyQueryTableMembers IsNot Nothing) Then
								If (MyQueryTableMembers.Count > 0) Then
									Dim mList As GarroTix.Strings.CPStrings
									mList = New GarroTix.Strings.CPStrings
									If (QueryTableResult.QueryWithMembers.Item(MyMdxTableCellMember.UniqueName) IsNot Nothing) Then
										WithItemUniqueName = QueryTableResult.QueryWithMembers.Item(MyMdxTableCellMember.UniqueName).Expression
									End If
									' Collects the WITH members of the same dimension, except the
									' clicked member itself; names are compared
									' case-insensitively.
									For intIndex1 = 0 To MyQueryTableMembers.Count - 1
										If (Not MyQueryTableMembers.Item(intIndex1).UniqueName.ToUpper.Equals(MyMdxTableCellMember.UniqueName.ToUpper)) Then
											If (QueryTableResult.QueryWithMembers.Item(MyQueryTableMembers.Item(intIndex1).UniqueName) IsNot Nothing) Then
												mList.Add(MyQueryTableMembers.Item(intIndex1).UniqueName)
											End If
										End If
									Next

									' With no such members, Exit Try leaves WithMdx as the
									' original WITH clause, unchanged.
									If (mList.Count = 0) Then Exit Try

									' A listed member is kept only if its unique name appears as
									' text in the clicked member's own WITH expression; the rest
									' are removed. If the clicked member is not a WITH member,
									' WithItemUniqueName is "" and every listed member is removed.
									For intIndex1 = 0 To mList.Count - 1
										assigned = False
										If WithItemUniqueName.Contains(mList.Item(intIndex1)) Then
											assigned = True
											Continue For
										End If
										If (Not assigned) Then
											If (QueryTableResult.QueryWithMembers.Item(mList.Item(intIndex1)) IsNot Nothing) Then
												QueryTableResult.QueryWithMembers.Remove(QueryTableResult.QueryWithMembers.Item(mList.Item(intIndex1)))
											End If
										End If
									Next
									' WithMdx is rebuilt from the surviving members, each added as
									' " expression|".
									WithMdx = ""
									If QueryTableResult.QueryWithMembers.Count > 0 Then
										For Each WithMember In QueryTableResult.QueryWithMembers
											WithMdx &= " " & WithMember.Expression & "|"
										Next
									End If
								End If
							End If
						End If

					Catch ex As Exception
						'nothing could be made here
					End Try
					' Exceptions during pruning are swallowed. WithMdx then holds whatever it had
					' at the failure, which is the original clause if the failure came before the
					' rebuild.
					If WithMdx <> "" Then
						MdxQuery &= "WITH|" & WithMdx & "|"
					End If
				End If
				MdxQuery &= "SELECT|"
				' Column axis: the isolate set replaces axis 0 and keeps NON EMPTY if the original
				' axis 0 clause starts with it (trimmed, case-insensitive); axis 1 is copied
				' as-is. Row axis: axis 0 is copied verbatim, and the set replaces axis 1, taking
				' NON EMPTY from the original axis 1.
				Select Case MyMdxTableCellMember.TableAxisIndex
					Case TableAxisIndexEnum.ColumnIndex
						If (QueryTableResult.QueryAxisObjects.Count > 0) Then
							If Microsoft.VisualBasic.Left(Trim(QueryTableResult.QueryAxisObjects.Item(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then MdxQuery &= "NON EMPTY|"

							MdxQuery &= mvarTempMdx & "|"
							MdxQuery &= "ON AXIS(0)|"
						End If
						If (QueryTableResult.QueryAxisObjects.Count > 1) Then
							MdxQuery &= ",|"
							MdxQuery &= QueryTableResult.QueryAxisObjects.Item(1).AxisClause & "|"
							MdxQuery &= "ON AXIS(1)|"
						End If
					Case TableAxisIndexEnum.RowIndex
						' The row case reads Item(0) directly, so the result must hold at least
						' one axis object here.
						MdxQuery &= QueryTableResult.QueryAxisObjects.Item(0).AxisClause & "|"
						MdxQuery &= "ON AXIS(0),|"
						If (QueryTableResult.QueryAxisObjects.Count > 1) Then
							If Microsoft.VisualBasic.Left(Trim(QueryTableResult.QueryAxisObjects.Item(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then MdxQuery &= "NON EMPTY|"
						End If
						MdxQuery &= mvarTempMdx & "|"
						MdxQuery &= "ON AXIS(1)|"
				End Select
				MdxQuery &= "FROM|"
				MdxQuery &= QueryTableResult.CubeName & "|"
				If (QueryTableResult.WhereClause <> "") Then MdxQuery &= "WHERE|" & QueryTableResult.WhereClause
				MdxQuery = CommonRoutines.OptimizeMdxCommand(MdxQuery)
			End If
			Return MdxQuery
		End Function

		''' <summary>
		''' Returns the unique names of filter-axis members from the last cell set that the current
		''' WHERE text names but MyTableFillters does not, joined by " ,|". It returns "" if the
		''' filters are null or empty, or if the result, cube, cell set or filter axis is missing.
		''' </summary>
		Friend Function GetWhereClause2005(ByRef MyTableFillters As QueryTableFilters) As String
			Dim mvarWhereClause As String = ""
			If (MyTableFillters Is Nothing) Then Return mvarWhereClause
			If (MyTableFillters.Count <= 0) Then Return mvarWhereClause
			If (QueryTableResult Is Nothing) Then Return mvarWhereClause
			If (mvarCurrentCube Is Nothing) Then Return mvarWhereClause
			If (QueryTableResult.CellSet Is Nothing) Then Return mvarWhereClause
			If (QueryTableResult.CellSet.FilterAxis Is Nothing) Then Return mvarWhereClause
			Dim PositionEnumerator As PositionCollection.Enumerator
			Dim MembersEnumerator As MemberCollection.Enumerator
			Dim tempPosition As Position
			Dim tempMember As Microsoft.AnalysisServices.AdomdClient.Member
			Dim tempLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
			Dim tempDefaultMember As String
			Dim assigned As Boolean
			Dim MyQueryTableFilter As QueryTableFilter

			PositionEnumerator = QueryTableResult.CellSet.FilterAxis.Positions.GetEnumerator
			While (PositionEnumerator.MoveNext)
				tempPosition = PositionEnumerator.Current
				MembersEnumerator = tempPosition.Members.GetEnumerator
				While (MembersEnumerator.MoveNext)
					tempMember = MembersEnumerator.Current
					tempLevel = Nothing
					' Members whose level is not found in mvarCurrentCube are skipped. So are
					' members whose hierarchy's default member is an empty string.
					tempLevel = mvarCurrentCube.LevelFromUniqueName(tempMember.LevelName)
					If (tempLevel IsNot Nothing) Then
						assigned = False
						tempDefaultMember = ""
						tempDefaultMember = tempLevel.Heirarchy.DefaultMember
						If (tempDefaultMember <> "") Then
							' A non-default member whose unique name matches a filter's
							' (case-sensitive Equals) is already covered and is left out. The
							' hierarchy's default member skips this check.
							If (Not tempMember.UniqueName.Equals(tempDefaultMember)) Then
								For Each MyQueryTableFilter In MyTableFillters
									If (MyQueryTableFilter.UniqueName.Equals(tempMember.UniqueName)) Then
										assigned = True
										Exit For
									End If
								Next
							End If
							' Members whose unique name does not occur in the WhereClause text are
							' also left out. Example: the filter axis has [A].&[1] and [B].&[2],
							' the filters hold [A].&[1], and the WHERE text names both; the result
							' is "[B].&[2]".
							If (Not assigned) AndAlso (Not QueryTableResult.WhereClause.Contains(tempMember.UniqueName)) Then assigned = True
							If (Not assigned) Then
								If (mvarWhereClause <> "") Then mvarWhereClause &= " ," & "|"
								mvarWhereClause &= tempMember.UniqueName
							End If
						End If
					End If
				End While
			End While

			If (mvarWhereClause <> "") Then
				Return mvarWhereClause
			Else
				Return ""
			End If

		End Function

#End Region

	End Class

End Namespace
