' Handles two context-menu actions on the results table: filtering a clicked member out of the
' current query and isolating it, plus a helper that opens the find-member dialog. Both handlers
' take an AdomdClient Member from the clicked ToolStripMenuItem's Tag and open a new QueryHistory
' entry in mvarQueryInternalBase. In designer mode they hand the work to DesignerCommandClick;
' otherwise they build MDX and pass it to ExecuteInternalQuery. When table operations exist and a
' base MDX is stored in the table style, the query is rebuilt from that base without the
' SUMA_STRING and AVG_STRING measures. With TestingMod_SumAndAverage on, the new MDX becomes the
' stored base before AdditionalRowsAndColumnsCalculation extends it.
Option Explicit On
Option Strict On

Imports GarroTix.Extensions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Extensions.Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Strings
Imports SOilz = GarroTix.Orion.Utility
Imports SOilzStr = GarroTix.Orion.UtilityStr

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region "menu_Find/menu_Isolate"

#Region "Find a member"

        ''' <summary>
        ''' Returns without doing anything unless the sender is a ToolStripMenuItem whose Tag holds
        ''' a Member that sits on a table axis. Each check compares exact types with GetType, so
        ''' subclasses of either type are rejected too.
        ''' </summary>
        Protected Friend NotOverridable Overrides Sub OnFilterFastMember(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim query01 As String = ""
            Dim member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If menuItem Is Nothing Then Exit Sub
            If menuItem.Tag Is Nothing Then Exit Sub
            If Not menuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then Exit Sub
            member = CType(menuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

            ' A result of -1 means the member is on neither the row axis nor the column axis, so
            ' there is nothing to filter.
            If GetTableAxisIndex(member) = -1 Then Exit Sub

            ' Any pending history entry is dropped, and the new one is marked FilterByFastMember.
            ' Its names are filled in further down, just before the query runs.
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.FilterByFastMember)

            ' The Count of this collection picks the strategy below. One member removes the
            ' member's whole hierarchy from its axis, and more than one builds a drill-down filter
            ' on the member.
            Dim src1 As QueryAdomdCellMembers = QueryTableResult.GetDimensionMembers_IfMoreThen2Stop(member, GetTableAxisIndex(member))
            Me.CheckForDesigner()
            ' IsItDesigner is cleared before dispatching. A member whose level name contains
            ' measuresHUn (compared case-insensitively) is removed by unique name as a single
            ' measure; any other member goes through the generic "Remove" command.
            If Me.IsItDesigner Then

                Try
                    Dim CurrentUniqueName As String = member.UniqueName
                    Me.IsItDesigner = False
                    If member.LevelName.ToUpper.Contains(Me.measuresHUn.ToUpper) Then
                        Me.DesignerCommandClick(sender, Nothing, "RemoveOneMeasure", False, member.UniqueName, Nothing, "", "", Nothing, Nothing)
                    Else
                        Me.DesignerCommandClick(sender, Nothing, "Remove", False, "", Nothing, "99", "", Nothing, Nothing)
                    End If
                Catch ex As Exception
                    SOilz.E(ex)
                End Try

            Else

                Dim query_tmp As String
                Dim cube As Cube
                Dim newQueryTableResult As QueryTableResult
                Dim countMembers As Integer
                Dim newRowdimensions As CPStrings
                Dim newColumnDimensions As CPStrings
                Dim TableStyleAxisIndex As TableAxisIndexEnum

                ' A fresh QueryTableResult is built from the stored base MDX, reusing the current
                ' row and column hierarchies, display mode and operation list.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                            Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

                    query_tmp = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    cube = QueryTableResult.SelectedCube
                    newQueryTableResult = New QueryContext.QueryTableResult(cube, query_tmp, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    newQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                    newQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                    ' An exception here is logged and the filter stops, so no query runs on an
                    ' incomplete set of measures.
                    Try
                        ' Only measures whose captions contain neither SUMA_STRING nor AVG_STRING
                        ' are copied. The sum and average rows are then produced only by
                        ' AdditionalRowsAndColumnsCalculation further down.
                        For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                            If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                                newQueryTableResult.QueryMeasures.Add(qm)
                            End If
                        Next
                    Catch ex As Exception
                        SOilz.E(ex)
                        Exit Sub
                    End Try
                Else
                    ' Without stored base MDX, the live result object itself is used, so reads
                    ' below see the current query's state directly.
                    newQueryTableResult = QueryTableResult
                End If

                countMembers = src1.Count

                If countMembers = 1 Then
                    Select Case GetTableAxisIndex(member)
                        Case TableAxisIndexEnum.ColumnAxisIndex
                            ' The column case needs at least two column hierarchies, and the
                            ' member's parent hierarchy must be among them. Every other hierarchy
                            ' is kept in order: with columns [A, B, C] and the member under B, the
                            ' MDX is built from [A, C]. With a single column hierarchy, query01
                            ' stays empty and the fallback below applies.
                            If newQueryTableResult.CPColumnQueryHierarchies Is Nothing OrElse newQueryTableResult.CPColumnQueryHierarchies.Count <= 1 Then Exit Select
                            newColumnDimensions = New CPStrings
                            If newQueryTableResult.CPColumnQueryHierarchies.Item(newQueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(member)) IsNot Nothing Then

                                For Each hierarchy As Heirarchy In newQueryTableResult.CPColumnQueryHierarchies
                                    If Not hierarchy.UniqueName.Equals(newQueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(member)) Then
                                        newColumnDimensions.Add(hierarchy.UniqueName)
                                    End If
                                Next
                                query01 = newQueryTableResult.GetColumnDimensionMdx(newColumnDimensions)
                            End If

                        Case TableAxisIndexEnum.RowAxisIndex
                            If newQueryTableResult.CPRowQueryHierarchies Is Nothing OrElse newQueryTableResult.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                            newRowdimensions = New CPStrings
                            For Each hierarchy As Heirarchy In newQueryTableResult.CPRowQueryHierarchies
                                newRowdimensions.Add(hierarchy.UniqueName)
                            Next
                            ' When there is only one row hierarchy, removing it would leave no
                            ' rows. The query is instead rebuilt from the first axis clause alone,
                            ' keeping any WITH and WHERE parts. The pieces are joined with "|"
                            ' markers and passed through OptimizeMdxCommand.
                            If newRowdimensions.Count <= 1 AndAlso newQueryTableResult.QueryAxisObjects.Count > 0 Then
                                If Not newQueryTableResult.WithClause = "" Then
                                    query01 &= "WITH|" & newQueryTableResult.WithClause & "|"
                                End If
                                query01 &= "SELECT|"
                                query01 &= newQueryTableResult.QueryAxisObjects(0).AxisClause & "|"
                                query01 &= "ON AXIS(0)|"
                                query01 &= "FROM|"
                                query01 &= newQueryTableResult.CubeName & "|"
                                If Not newQueryTableResult.WhereClause = "" Then
                                    query01 &= "WHERE|" & newQueryTableResult.WhereClause
                                End If
                                query01 = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(query01)
                            End If
                            ' With several row hierarchies, the member's parent hierarchy is
                            ' removed by name. For example, rows [Time, Product] with the member
                            ' under Product give GetRowDimensionMdx([Time]).
                            If newRowdimensions.Count > 1 AndAlso newQueryTableResult.CPRowQueryHierarchies.Item(newQueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(member)) IsNot Nothing Then

                                newRowdimensions.Remove(newQueryTableResult.SelectedCube.GetParentHeirarchyUniqueName(member))
                                query01 = newQueryTableResult.GetRowDimensionMdx(newRowdimensions)
                            End If
                    End Select
                ElseIf countMembers > 1 Then
                    ' For several members, the drill-down filter is built from a TableMember made
                    ' of the member, its parent level and its axis.
                    query01 = newQueryTableResult.QueryDrillDown.GetFilterMdx(New TableMember(member, newQueryTableResult.SelectedCube.GetParentLevel(member), GetTableAxisIndex(member)))
                End If
                ' This is the fallback when no branch above produced MDX, for example a count of
                ' zero, a single column hierarchy or a parent hierarchy not found on the axis.
                If query01 = "" Then
                    query01 = GetFilterMdx(member, Nothing)
                End If

                Me.mvarQueryInternalBase.ShortName = member.Caption
                Me.mvarQueryInternalBase.ItemUniqueName = member.UniqueName
                Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_FILTER & "( " & member.Caption & " )"

                ' The filtered MDX is saved as the new base in both the table style and
                ' TableOperationsBaseMDX before the totals are added. A later filter or isolate
                ' therefore starts from the query without the sum and average rows.
                If TestingMod_SumAndAverage Then
                    If newQueryTableResult.TableOperationsList.Count > 0 Then
                        Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", query01)
                        Me.TableOperationsBaseMDX = query01
                        query01 = Me.AdditionalRowsAndColumnsCalculation(sender, e, newQueryTableResult, query01)
                        ' SUM/AVG clicks
                    End If
                End If

                ' An empty query runs nothing, but mvarQueryInternalBase has still been replaced
                ' with the new entry.
                If Not query01 = "" Then
                    ExecuteInternalQuery(query01, False)
                End If

            End If
        End Sub


        ''' <summary>
        ''' Opens the find dialog modally over the current grid and query result, keeping both in
        ''' ggrid and qtr. ShowDialog blocks until the dialog is dismissed, after which the form is
        ''' closed and disposed. Any exception is passed to SOilz.E.
        ''' </summary>
        Public Sub ShowFind()
            Try
                Dim returnValue As Integer
                Dim result As Boolean = False
                Dim bLoadingDummy As Boolean = False

                ggrid = GridQueryControl
                qtr = QueryTableResult
                finder = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogFindMemberAtTable(ggrid, qtr)
                Me.finder.TopMost = True
                Me.finder.ShowInTaskbar = False
                Me.finder.StartPosition = FormStartPosition.CenterParent
                Me.finder.Focus()
                Me.finder.ShowDialog()
                Me.finder.Close()
                If Me.finder IsNot Nothing Then
                    Me.finder.Dispose()
                End If
                returnValue = 0
            Catch ex As Exception
                SOilz.E(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Because clickFromFastAndFinder is set to False just above, this handler always takes the
        ''' Else path and never opens the find dialog.
        ''' </summary>
        Protected Friend NotOverridable Overrides Sub OnIsolateFastMember(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim tableOperationsMdxChanged As Integer = 0
            Dim clickFromFastAndFinder As Boolean = False
            If clickFromFastAndFinder Then
                ShowFind()
            Else
                Dim isolateMdx As String = ""
                Dim member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

                ' These are the same exact-type guards as in the filter handler: an ordinary
                ' ToolStripMenuItem whose Tag is a Member.
                If sender Is Nothing Then Exit Sub
                If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
                Dim menuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
                If menuItem Is Nothing Then Exit Sub
                If menuItem.Tag Is Nothing Then Exit Sub
                If Not menuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then Exit Sub
                ' Here the history entry is created before the designer check. The non-designer
                ' path replaces it again with a fresh IsolateByFastMember entry once the axis
                ' check passes.
                If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IsolateByFastMember)
                member = DirectCast(menuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                Me.CheckForDesigner()
                If Me.IsItDesigner Then
                    Try
                        Me.IsItDesigner = False
                        ' A measure-level member is isolated by unique name through
                        ' "IsolateOneMeasure"; any other member uses the generic "Isolate"
                        ' command.
                        If member.LevelName.ToUpper.Contains(Me.measuresHUn.ToUpper) Then
                            Me.DesignerCommandClick(sender, Nothing, "IsolateOneMeasure", False, member.UniqueName, Nothing, "", "", Nothing, Nothing)
                        Else
                            Me.DesignerCommandClick(sender, Nothing, "Isolate", False, "", Nothing, "99", "", Nothing, Nothing)
                        End If
                    Catch ex As Exception
                        SOilz.E(ex)
                    End Try
                Else

                    ' Unlike the filter handler, the axis check happens only on the non-designer
                    ' path, so designer commands run even for members off the table axes.
                    If GetTableAxisIndex(member) = -1 Then Exit Sub

                    If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.IsolateByFastMember)

                    Dim newQueryTableResult As QueryTableResult
                    Dim cube As Cube
                    Dim query_tmp As String
                    ' This is the same rebuild as in the filter handler: base MDX from the table
                    ' style, with the SUMA_STRING and AVG_STRING measures left out. An exception
                    ' is logged and stops the isolate before any query runs.
                    If QueryTableResult.TableOperationsList.Count > 0 AndAlso _
                    Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                        query_tmp = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                        cube = QueryTableResult.SelectedCube
                        newQueryTableResult = New QueryContext.QueryTableResult(cube, query_tmp, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                        newQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                        newQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                        Try
                            For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                                If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                                    newQueryTableResult.QueryMeasures.Add(qm)
                                End If
                            Next
                        Catch ex As Exception
                            SOilz.E(ex)
                            Exit Sub
                        End Try
                    Else
                        newQueryTableResult = QueryTableResult
                    End If

                    ' A cell properties clause is appended only when isolate MDX was produced. It
                    ' follows a blank line under "CELL PROPERTIES", so the result keeps the cell
                    ' properties the current query requested.
                    isolateMdx = GetIsolateCellMemberMdx(member, newQueryTableResult)
                    If Not String.IsNullOrEmpty(isolateMdx) Then
                        If Not newQueryTableResult.CellPropertiesClause = "" Then
                            isolateMdx = isolateMdx & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & newQueryTableResult.CellPropertiesClause
                        End If
                    End If

                    Me.mvarQueryInternalBase.ShortName = member.Caption
                    Me.mvarQueryInternalBase.ItemUniqueName = member.UniqueName
                    Me.mvarQueryInternalBase.FriendlyName = String.Concat(My.Resources.CubePlayerLocalization.MENU_ISOLATE, "(", member.Caption, ")")

                    ' The isolate MDX without totals becomes the stored base before the extra rows
                    ' and columns are calculated. This mirrors the filter handler, so the next
                    ' operation starts from the plain isolate query.
                    If TestingMod_SumAndAverage Then
                        If newQueryTableResult.TableOperationsList.Count > 0 Then
                            Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", isolateMdx)
                            Me.TableOperationsBaseMDX = isolateMdx
                            isolateMdx = Me.AdditionalRowsAndColumnsCalculation(sender, e, newQueryTableResult, isolateMdx)
                            ' SUM/AVG clicks
                        End If
                    End If

                    ' Nothing runs when GetIsolateCellMemberMdx returned nothing, although the
                    ' history entry was already replaced.
                    If Not isolateMdx = "" Then
                        ExecuteInternalQuery(isolateMdx, False)
                    End If
                End If
            End If

        End Sub
#End Region
#End Region

    End Class

End Namespace
