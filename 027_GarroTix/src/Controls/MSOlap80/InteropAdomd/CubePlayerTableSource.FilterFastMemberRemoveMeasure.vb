' Handles a menu click whose Tag holds an ADOMD Member. It either removes that measure or
' hierarchy through the designer, or builds and runs MDX that filters the table by the member.
' Outside designer mode it first picks a base QueryTableResult, rebuilding it from the stored
' "TableOperationsBaseMDX" when table operations exist. It then generates MDX by member count and
' axis, falling back to GetFilterMdx when nothing was produced. It records the step in a fresh
' QueryHistory kept in mvarQueryInternalBase and passes the MDX to ExecuteInternalQuery.
' QueryTableResult, mvarQueryInternalBase and the stored base MDX are class state that this
' handler may replace.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Math
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common
Imports GarroTix.Converters
Imports GarroTix.Strings
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ExcelEffects

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource



        ''' <summary>
        ''' The type checks compare exact runtime types, so a sender that derives from
        ''' ToolStripMenuItem, or a Tag that derives from Member, is ignored.
        ''' </summary>
        Private Sub OnFilterFastMember_RemoveEMasure( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs)


            ' An empty string means no MDX has been produced yet. Later steps test for "" to
            ' choose the fallback and to decide whether anything runs.
            Dim strExecuteMDX = ""
            Dim filterMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            ' A Nothing sender matches this empty branch, so the handler ends without acting.
            If sender Is Nothing Then
            ElseIf sender.GetType Is GetType(ToolStripMenuItem) = False Then
                Exit Sub
            Else
                Dim MenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If MenuItem Is Nothing Then Exit Sub
                If MenuItem.Tag Is Nothing Then Exit Sub
                If MenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) = False Then Exit Sub

                filterMember = CType(MenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                ' Undefined means the member's hierarchy was not found on rows, columns or the
                ' filter axis, so there is nothing to filter by.
                Dim filterMemberAxisType = GetTableAxisIndex(filterMember)

                If filterMemberAxisType = TableAxisIndexEnum.Undefined Then
                    ' The filter cannot be recognized as row, column of filter hierarchy !
                    Exit Sub
                End If

                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If

                ' The history entry is created before the designer check. Its names are only
                ' filled in on the non-designer path.
                mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.FilteredComboSearchRequest)

                ' The Count of this result drives the Select Case below: exactly one leads to
                ' per-axis handling, more than one to a drill-down filter.
                Dim memberDimInfo As QueryAdomdCellMembers = _
                            QueryTableResult.GetDimensionMembers_IfMoreThen2Stop(filterMember, _
                                        GetTableAxisIndex(filterMember))
                ' Called just before IsItDesigner is read, so the branch below uses the value as
                ' it stands after this call.
                CheckForDesigner()

                If Me.IsItDesigner Then
                    Try

                        ' A True result ends the handler without sending any designer command.
                        Dim res As Boolean = RemoveMeasureCheck(filterMember.UniqueName)

                        If res Then Exit Sub

                        ' The flag is cleared before either command is sent, so it stays False
                        ' afterwards whichever command runs.
                        Me.IsItDesigner = False

                        ' A case-insensitive match of measuresHUn in the level name marks a
                        ' measure, which is removed by unique name. Any other member takes the
                        ' generic "Remove" command.
                        If filterMember.LevelName.ToUpper().Contains(measuresHUn.ToUpper()) Then

                            Me.DesignerCommandClick(sender, Nothing, _
                                                "RemoveOneMeasure", _
                                                False, _
                                                filterMember.UniqueName, Nothing, _
                                                "", "", _
                                                Nothing, Nothing)


                        Else
                            Me.DesignerCommandClick(sender, Nothing, _
                                                "Remove", _
                                                False, _
                                                "", Nothing, _
                                                "99", "", _
                                                Nothing, Nothing)

                        End If

                    Catch ex As Exception
                        ' Failures are reported through E and not rethrown, so the click never
                        ' raises an exception to the menu.
                        GarroTix.Orion.Utility.E(ex)
                    End Try


                Else


                    Dim originalQuery As String
                    Dim tableOperation As QueryTableResult
                    Dim mvarCube As Cube

                    ' It may (or may not) differ, if query results
                    ' are resulting from Drill Request
                    If Me.QueryTableResult.TableOperationsList.Count > 0 _
                          AndAlso Not String.IsNullOrEmpty( _
                                  Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) _
                    Then

                        ' This runs only when table operations exist and a base MDX was stored.
                        ' The replacement result is built from that base query with the current
                        ' row and column hierarchies.
                        originalQuery = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                        mvarCube = Me.QueryTableResult.SelectedCube
                        tableOperation = New QueryTableResult(mvarCube, originalQuery, _
                            Me.QueryTableResult.CPRowQueryHierarchies, _
                                    Me.QueryTableResult.CPColumnQueryHierarchies, False)

                        ' The operations list is assigned, not copied, so both results share one
                        ' list.
                        tableOperation.TableOperationsList = Me.QueryTableResult.TableOperationsList
                        tableOperation.DisplayMode = Me.QueryTableResult.DisplayMode


                        Try
                            For Each tempMeasure As QueryMeasure In _
                                Me.QueryTableResult.QueryMeasures

                                ' A measure whose caption contains either constant is left out, so
                                ' those captions are not carried into the rebuilt result.
                                If tempMeasure.MeasureCaption.Contains(SUMA_STRING) OrElse _
                                tempMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                Else
                                    tableOperation.QueryMeasures.Add(tempMeasure)
                                End If
                            Next

                        Catch ex As Exception

                        End Try


                        ' Every later Me.QueryTableResult reference in this handler reads the
                        ' rebuilt result.
                        Me.QueryTableResult = tableOperation

                    Else

                        ' With no operations, tableOperation and QueryTableResult refer to the
                        ' same object.
                        tableOperation = Me.QueryTableResult

                    End If

                    'The query is not executed, and the string of the filtering Query 
                    'is only generated, for subsequent execution
                    Select Case memberDimInfo.Count
                        Case 1
                            Select Case GetTableAxisIndex(filterMember)

                                Case TableAxisIndexEnum.Columns

                                    ' At least two column hierarchies are needed, since one is
                                    ' about to be left out. With fewer, strExecuteMDX stays empty
                                    ' and the fallback below applies.
                                    If tableOperation.CPColumnQueryHierarchies Is Nothing OrElse _
                                      tableOperation.CPColumnQueryHierarchies.Count <= 1 Then

                                        Exit Select
                                    End If

                                    Dim membersDimension1 As New CPStrings

                                    ' For columns [Time], [Product] and a member of [Product], the
                                    ' list ends up holding only [Time], and the column MDX is
                                    ' built from it.
                                    If Not tableOperation.CPColumnQueryHierarchies(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(filterMember)) Is Nothing Then


                                        For Each Member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.QueryTableResult.CPColumnQueryHierarchies
                                            If Not CType(Member, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.Equals(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(filterMember)) Then
                                                membersDimension1.Add(CType(Member, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName)
                                            End If
                                        Next

                                        strExecuteMDX = Me.QueryTableResult.GetColumnDimensionMdx(membersDimension1)
                                    End If

                                Case TableAxisIndexEnum.Rows
                                    ' Rows need at least one hierarchy. With none, the fallback
                                    ' filter is used.
                                    If tableOperation.CPRowQueryHierarchies Is Nothing OrElse _
                                       tableOperation.CPRowQueryHierarchies.Count <= 0 Then
                                        Exit Select
                                    End If
                                    Dim membersDimension1 As New CPStrings
                                    For Each dim1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In Me.QueryTableResult.CPRowQueryHierarchies

                                        membersDimension1.Add(CType(dim1, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName)

                                    Next
                                    ' With a single row hierarchy, removing it leaves no rows. The
                                    ' query is therefore rebuilt from the first axis clause on
                                    ' AXIS(0) alone, keeping any WITH and WHERE. Its pieces are
                                    ' joined with "|" and passed to OptimizeMdxCommand.
                                    If membersDimension1.Count <= 1 AndAlso _
                                        Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
                                        If Me.QueryTableResult.WithClause <> "" Then
                                            strExecuteMDX += "WITH|" + Me.QueryTableResult.WithClause + "|"
                                        End If

                                        strExecuteMDX += "SELECT|"
                                        strExecuteMDX += (Me.QueryTableResult.QueryAxisObjects(0).AxisClause + "|")
                                        strExecuteMDX += "ON AXIS(0)|"

                                        strExecuteMDX += "FROM|"
                                        strExecuteMDX += Me.QueryTableResult.CubeName + "|"

                                        If Me.QueryTableResult.WhereClause <> "" Then
                                            strExecuteMDX += "WHERE|" + Me.QueryTableResult.WhereClause
                                        End If

                                        'Generate ExecuteMDX
                                        strExecuteMDX = CommonRoutines.OptimizeMdxCommand(strExecuteMDX)

                                    End If

                                    ' For rows [Geo], [Time] and a member of [Time], [Time] is
                                    ' removed from the list, and the row MDX is built from [Geo]
                                    ' alone.
                                    If membersDimension1.Count > 1 AndAlso _
                                       Not Me.QueryTableResult.CPRowQueryHierarchies( _
                                       Me.mvarCurrentCube.GetParentHeirarchyUniqueName(filterMember)) Is Nothing Then
                                        membersDimension1.Remove(Me.mvarCurrentCube.GetParentHeirarchyUniqueName(filterMember))
                                        strExecuteMDX = Me.QueryTableResult.GetRowDimensionMdx(membersDimension1)
                                    End If
                            End Select

                        ' With several members, the filter comes from QueryDrillDown, given the
                        ' member, its parent level and its axis.
                        Case Is > 1

                            strExecuteMDX = _
                                            Me.QueryTableResult.QueryDrillDown.GetFilterMdx(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(filterMember, _
                                                                Me.mvarCurrentCube.GetParentLevel(filterMember), _
                                                                        GetTableAxisIndex(filterMember)))

                    End Select


                    ' This catches every case that produced no MDX, including a member count of
                    ' zero and the Exit Select paths above.
                    If strExecuteMDX = "" _
                    Then
                        strExecuteMDX = GetFilterMdx(filterMember, Nothing)
                    End If

                    ' The history entry is named from the member. For a caption of "2004", the
                    ' friendly name is the localized MENU_FILTER text followed by "( 2004 )".
                    mvarQueryInternalBase.ShortName = filterMember.Caption
                    mvarQueryInternalBase.ItemUniqueName = filterMember.UniqueName

                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_FILTER _
                    & "( " & filterMember.Caption + " )"

                    ' The filter MDX is saved as the new base, in both the style and the property,
                    ' before AdditionalRowsAndColumnsCalculation extends it. A later rebuild
                    ' therefore starts from the filtered query without the added rows and columns.
                    If Me.TestingMod_SumAndAverage = True Then
                        If tableOperation.TableOperationsList.Count > 0 _
                         Then

                            ' It may (or may not) differ, if query results
                            ' are resulting from Drill Request
                            Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", _
                                                         strExecuteMDX)
                            Me.TableOperationsBaseMDX = strExecuteMDX

                            strExecuteMDX = Me.AdditionalRowsAndColumnsCalculation(sender, e, tableOperation, strExecuteMDX)
                        End If
                    End If

                    ' The query runs only when some MDX was produced.
                    If strExecuteMDX <> "" Then
                        Me.ExecuteInternalQuery( _
                            strExecuteMDX, _
                            False _
                            )
                    End If

                End If

            End If


        End Sub

    End Class
End Namespace
