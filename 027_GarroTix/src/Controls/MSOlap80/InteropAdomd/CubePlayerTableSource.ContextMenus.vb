' Rebuilds the cube grid's MDX query when the user picks "move to another axis" or "push to
' filter" from a context menu on a row or column member. Each handler takes the member from the
' clicked menu item's Tag and finds its parent hierarchy. It then picks a QueryTableResult to work
' from: a new one parsed from the stored TableOperationsBaseMDX when table operations exist,
' otherwise the shared QueryTableResult. New MDX is built according to whether the member sits on
' the row or the column axis. In designer mode the request is handed to DesignerCommandClick as a
' named command. Otherwise a QueryHistory entry is stored in mvarQueryInternalBase and the MDX
' goes to LetsExecute, after AdditionalRowsAndColumnsCalculation when that mode is on.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.InteropAdomd.FormCubeSource.CubeQueryHistory
Imports GarroTix.Common.Tooltips
Imports GarroTix.Orion
Imports GarroTix.Strings
Imports GarroTix.Forms.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Menu's Event Handler ( MOVE, DELETE, SORT, ROLLUP )"

#Region " Handle MOVE_TO_ANOTHER_AXIS "

        ''' <summary>
        ''' Moves the hierarchy that owns the clicked member from rows to columns or the other way.
        ''' The Tag may be a QueryTableParserMember wrapper or a raw AdomdClient Member. Any other
        ''' Tag type, a missing Tag, or a sender whose type is not exactly ToolStripMenuItem ends
        ''' the handler with nothing changed.
        ''' </summary>
        Private Sub OnMenuMoveToAnotherAxis(ByVal MySender As Object, ByVal e As System.EventArgs) Handles MenuMoveToAnotherAxis.Click
            Dim LastMDX As String = String.Empty
            If MySender Is Nothing Then Return
            If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Return
            Dim menuItem As ToolStripMenuItem = MySender
            If menuItem Is Nothing Then Return
            If menuItem.Tag Is Nothing Then Return

            Dim tagMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            Select Case menuItem.Tag.GetType
                Case GetType(QueryTableParserMember)
                    tagMember = DirectCast(menuItem.Tag, QueryTableParserMember).Member
                Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    tagMember = DirectCast(menuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
            End Select

            If tagMember Is Nothing Then Return

            ' The hierarchy unique name is what each axis list is compared against below, and it
            ' also names the history entry and the designer command.
            Dim HierarchyUniqueName = mvarCurrentCube.GetParentHeirarchyUniqueName(tagMember)
            If String.IsNullOrEmpty(HierarchyUniqueName) Then Return

            Dim TabImeKolone As New CPStrings
            Dim CurrentCommand As String = ""

            'prvo utvrdi kolona je li u pitanju. To trebam saznati da bih mogao nesto uraditi.
            'Trebam reci u druge brojeve da li je kolona u queryHierarhiji, ili je red u queryHierarhiji
            Dim vQueryTableResult As QueryTableResult
            ' When table operations are listed and a base MDX was saved under the key
            ' TableOperationsBaseMDX, a separate QueryTableResult is parsed from that base text.
            ' It copies the cube, the axis hierarchies, the display mode and the operation list,
            ' so the new query is derived from the base text rather than from the shared result.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                Dim lMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                vQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, lMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                vQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                vQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
                Try

                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out of
                    ' the copy. An exception while copying is swallowed, which leaves the copy
                    ' with only the measures added before it.
                    For Each measuree As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not measuree.MeasureCaption.Contains(SUMA_STRING) AndAlso Not measuree.MeasureCaption.Contains(AVG_STRING) Then
                            vQueryTableResult.QueryMeasures.Add(measuree)
                        End If
                    Next

                Catch ex As Exception
                End Try
            Else
                ' Without table operations the shared instance is used directly, so later
                ' assignments such as WithClause change QueryTableResult itself.
                vQueryTableResult = QueryTableResult
            End If

            ' TabImeKolone gathers the other hierarchies on the member's axis. For example, with
            ' rows [Date] and [Product], moving [Product] gives TabImeKolone = {[Date]}, and the
            ' MDX builder places [Product] on columns.
            Select Case GetTableAxisIndex(tagMember)
                Case TableAxisIndexEnum.ROW_INDEX
                    For Each t As Heirarchy In QueryTableResult.CPRowQueryHierarchies
                        If Not t.UniqueName.Equals(HierarchyUniqueName) Then TabImeKolone.Add(t.UniqueName)
                    Next
                    ' Both branches call GetMoveToColumnsMdx, so the row case builds MDX even when
                    ' the moved hierarchy was the only one on rows.
                    If TabImeKolone.Count > 0 Then
                        LastMDX = vQueryTableResult.GetMoveToColumnsMdx(TabImeKolone, HierarchyUniqueName)
                        LastMDX = CommonRoutines.OptimizeMdxCommand(LastMDX)
                    ElseIf TabImeKolone.Count = 0 Then
                        LastMDX = vQueryTableResult.GetMoveToColumnsMdx(TabImeKolone, HierarchyUniqueName)
                        LastMDX = CommonRoutines.OptimizeMdxCommand(LastMDX)
                    End If

                    ' CurrentCommand records the source axis. The designer commands and the
                    ' WITH-member checks branch on it. If the axis index matches neither case, it
                    ' stays empty.
                    CurrentCommand = "Row"
                Case TableAxisIndexEnum.COLUMN_INDEX
                    For Each t As Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                        If Not t.UniqueName.Equals(HierarchyUniqueName) Then TabImeKolone.Add(t.UniqueName)
                    Next
                    ' On the column axis, MDX is built only when another column hierarchy remains.
                    ' Moving the last column hierarchy leaves LastMDX empty, and the LastMDX <> ""
                    ' test below then skips the history entry and execution.
                    If TabImeKolone.Count > 0 Then
                        LastMDX = vQueryTableResult.GetMoveToRowsMDX(TabImeKolone, HierarchyUniqueName)
                        LastMDX = CommonRoutines.OptimizeMdxCommand(LastMDX)
                    End If
                    CurrentCommand = "Col"
                Case Else
            End Select

            ' IsItDesigner is read right after CheckForDesigner. When it is true, the flag is
            ' cleared before forwarding, so each designer command covers a single click, and the
            ' MDX built above is not used.
            CheckForDesigner()
            If IsItDesigner = True Then
                Try
                    IsItDesigner = False
                    ' The measures hierarchy, matched case-insensitively by the measuresHUn
                    ' prefix, gets direction-specific command names. Every other hierarchy is sent
                    ' as "MoveH" with the same arguments.
                    If HierarchyUniqueName.ToUpper.StartsWith(measuresHUn.ToUpper) Then
                        If CurrentCommand = "Row" Then
                            DesignerCommandClick(MySender, Nothing, "MoveMeasuresToColumn", True, HierarchyUniqueName, Nothing, "10", CurrentCommand, Nothing, Nothing)
                        ElseIf CurrentCommand = "Col" Then
                            DesignerCommandClick(MySender, Nothing, "MoveMeasuresToRow", True, HierarchyUniqueName, Nothing, "10", CurrentCommand, Nothing, Nothing)
                        End If
                    Else
                        DesignerCommandClick(MySender, Nothing, "MoveH", True, HierarchyUniqueName, Nothing, "10", CurrentCommand, Nothing, Nothing)
                    End If
                Catch ex As Exception
                    ' Failures while forwarding are reported through Utility.E instead of being
                    ' raised.
                    GarroTix.Orion.Utility.E(ex)
                End Try
            Else

                ' WITH members are extracted before they are counted. When any exist, the
                ' CheckWithMembers routines can end the handler: a column move checks column
                ' operations and then rank, and a row move checks row operations.
                If vQueryTableResult.WithClause <> "" Then
                    vQueryTableResult.ExtractWithMembers()
                End If

                If vQueryTableResult.QueryWithMembers.Count > 0 Then
                    If CurrentCommand = "Col" Then
                        If CheckWithMembers_COLUMN_OPERATION("") Then Exit Sub
                        If CheckWithMembers_RANK("") Then Exit Sub
                    Else
                        If CheckWithMembers_ROW_OPERATION("") Then Exit Sub
                    End If
                End If


                ' The WITH clause is replaced by WithClauseCotrrection's result before the new
                ' query is sent.
                vQueryTableResult.WithClause = WithClauseCotrrection()
                If LastMDX <> "" Then
                    ' The current query's CELL PROPERTIES clause is re-appended after a blank
                    ' line, so the new query asks for the same cell properties.
                    If vQueryTableResult.CellPropertiesClause <> "" Then LastMDX &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & vQueryTableResult.CellPropertiesClause
                    If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing


                    ' A new MoveToAxis history entry replaces any pending one. All three names
                    ' come from the hierarchy, e.g. FriendlyName
                    ' "MoveToAxis([Product].[Category])".
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.MoveToAxis)
                    mvarQueryInternalBase.ShortName = HierarchyUniqueName
                    mvarQueryInternalBase.ItemUniqueName = HierarchyUniqueName
                    mvarQueryInternalBase.FriendlyName = "MoveToAxis(" & HierarchyUniqueName & ")"

                    ' With TestingMod_SumAndAverage on and operations listed, the freshly built
                    ' MDX is saved as the new base before AdditionalRowsAndColumnsCalculation
                    ' runs. The next menu action therefore reparses this MDX rather than the
                    ' calculated output, and the calculated text is what gets executed.
                    If TestingMod_SumAndAverage Then
                        If vQueryTableResult.TableOperationsList.Count > 0 Then
                            IQueryTableStyle.SetValue("TableOperationsBaseMDX", LastMDX)
                            TableOperationsBaseMDX = LastMDX
                            LastMDX = AdditionalRowsAndColumnsCalculation(Me, e, vQueryTableResult, LastMDX)
                        End If
                    End If
                    LetsExecute(LastMDX)
                End If
            End If


        End Sub

#End Region

#Region " Menu's Push To Filter"

        ''' <summary>
        ''' Routes the base class's push-to-filter entry point to the same handler the menu click
        ''' uses.
        ''' </summary>
        Public Overrides Sub OnMenuPushToFilter(ByVal sender As Object, ByVal e As System.EventArgs)
            OnMenuPushDimensionToFilter(sender, e)
        End Sub

        ''' <summary>
        ''' Dashboard variant: Me.Tag is cast to CubePlayerDashboardDataSource and ParentForm to
        ''' FormQueryDashBoardSource, and the panel and group item names are passed on. Any
        ''' exception, including a failed cast, is swallowed, so the click then does nothing.
        ''' </summary>
        Private Sub OnMenuUseAsFilter(ByVal MySender As Object, ByVal e As System.EventArgs)
            Try
                Dim qdbeds As CubePlayerDashboardDataSource = Me.Tag
                Dim _dashBoardGroup As String = qdbeds.QueryDashBoardPanel.QueryDashBoardGroup.ItemName
                Dim _dashBoardDockingWindow As String = qdbeds.QueryDashBoardPanel.ItemName
                Dim _keycolumn As String = ""
                Dim F As FormQueryDashBoardSource = Me.ParentForm
                F.UseAsFilter_DB_ExecuteQuery(MySender, e, _dashBoardDockingWindow, _dashBoardGroup)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Pushes the clicked member to the filter. In dashboard mode (IsItDAmode) the work goes to
        ''' OnMenuUseAsFilter. Otherwise MDX is built from the other hierarchies on the member's
        ''' axis together with the member's own unique name.
        ''' </summary>
        Public Sub OnMenuPushDimensionToFilter(ByVal MySender As Object, ByVal e As System.EventArgs) Handles MenuPushDimensionToFilter.Click

            If IsItDAmode Then
                OnMenuUseAsFilter(MySender, e)
            Else

                Dim LastMDX As String = String.Empty
                Dim HierarchyUniqueName As String
                Dim actionName As String

                If MySender Is Nothing Then Return
                If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Return
                Dim menuItem As ToolStripMenuItem = MySender
                If menuItem Is Nothing Then Return
                If menuItem.Tag Is Nothing Then Return

                Dim tagMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                ' actionName starts as "Row" and changes only in the column case, so an
                ' unrecognised axis index is still reported as "Row".
                actionName = "Row"

                Select Case menuItem.Tag.GetType
                    Case GetType(QueryTableParserMember)
                        tagMember = DirectCast(menuItem.Tag, QueryTableParserMember).Member
                    Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        tagMember = DirectCast(menuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                End Select

                If tagMember Is Nothing Then Return

                HierarchyUniqueName = mvarCurrentCube.GetParentHeirarchyUniqueName(tagMember)
                If String.IsNullOrEmpty(HierarchyUniqueName) Then Return

                Dim TabImeKolone As New CPStrings

                'prvo utvrdi kolona je li u pitanju. To trebam saznati da bih mogao nesto uraditi.
                'Trebam reci u druge brojeve da li je kolona u queryHierarhiji, ili je red u queryHierarhiji

                Dim vQueryTableResult2 As QueryTableResult
                ' Same base-MDX reparse and measure filtering as the move handler, with the same
                ' fallback to the shared result.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    Dim lMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    vQueryTableResult2 = New QueryTableResult(QueryTableResult.SelectedCube, lMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    vQueryTableResult2.DisplayMode = QueryTableResult.DisplayMode
                    vQueryTableResult2.TableOperationsList = QueryTableResult.TableOperationsList
                    Try

                        For Each measuree As QueryMeasure In QueryTableResult.QueryMeasures
                            If Not measuree.MeasureCaption.Contains(SUMA_STRING) AndAlso Not measuree.MeasureCaption.Contains(AVG_STRING) Then
                                vQueryTableResult2.QueryMeasures.Add(measuree)
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                Else
                    vQueryTableResult2 = QueryTableResult
                End If

                ' Unlike the move handler, the axis lists are read from the chosen result, and the
                ' member's unique name rather than the hierarchy's is passed to the MDX builders.
                Select Case GetTableAxisIndex(tagMember)
                    Case TableAxisIndexEnum.ROW_INDEX
                        For Each t As Heirarchy In vQueryTableResult2.CPRowQueryHierarchies
                            If Not t.UniqueName.Equals(HierarchyUniqueName) Then TabImeKolone.Add(t.UniqueName)
                        Next
                        ' The row branch builds MDX in every case. The column branch needs at
                        ' least one other column hierarchy, otherwise LastMDX stays empty and
                        ' nothing is executed.
                        If TabImeKolone.Count >= 0 Then
                            LastMDX = vQueryTableResult2.GetRowDimensionMdx(TabImeKolone, tagMember.UniqueName)
                            LastMDX = CommonRoutines.OptimizeMdxCommand(LastMDX)
                        End If
                    Case TableAxisIndexEnum.COLUMN_INDEX
                        For Each t As Heirarchy In vQueryTableResult2.CPColumnQueryHierarchies
                            If Not t.UniqueName.Equals(HierarchyUniqueName) Then TabImeKolone.Add(t.UniqueName)
                        Next
                        If TabImeKolone.Count > 0 Then
                            LastMDX = vQueryTableResult2.GetColumnDimensionMdx(TabImeKolone, tagMember.UniqueName)
                            LastMDX = CommonRoutines.OptimizeMdxCommand(LastMDX)
                        End If
                        actionName = "Col"
                    Case Else
                End Select

                CheckForDesigner()

                If IsItDesigner = True Then
                    Try
                        IsItDesigner = False
                        ' In designer mode the member's unique name is appended after "||" so the
                        ' command carries both the hierarchy and the member, e.g.
                        ' "[Product].[Category]||[Product].[Category].&[4]". For measures a
                        ' message box is shown first, and the same command goes out for either
                        ' direction.
                        HierarchyUniqueName &= "||" & tagMember.UniqueName
                        If HierarchyUniqueName.ToUpper.StartsWith(measuresHUn.ToUpper) Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0030_PUSH_TO_FILTER & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            If actionName = "Row" Then
                                DesignerCommandClick(MySender, Nothing, "PushToFilterMeasures", True, HierarchyUniqueName, Nothing, "99", actionName, Nothing, Nothing)
                            ElseIf actionName = "Col" Then
                                DesignerCommandClick(MySender, Nothing, "PushToFilterMeasures", True, HierarchyUniqueName, Nothing, "99", actionName, Nothing, Nothing)
                            End If
                        Else
                            DesignerCommandClick(MySender, Nothing, "PushToFilter", True, HierarchyUniqueName, Nothing, "99", actionName, Nothing, Nothing)
                        End If
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                    End Try
                Else

                    ' Cell properties are appended only when a query was built.
                    If LastMDX <> "" Then
                        If vQueryTableResult2.CellPropertiesClause <> "" Then LastMDX &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & vQueryTableResult2.CellPropertiesClause
                        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing

                        ' The history entry also uses the MoveToAxis kind but is named after the
                        ' member's caption, with the localized push-to-filter prefix, e.g.
                        ' "<prefix>(Bikes)".
                        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.MoveToAxis)
                        mvarQueryInternalBase.ShortName = tagMember.Caption
                        mvarQueryInternalBase.ItemUniqueName = tagMember.UniqueName
                        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0006_PUSH_TO_FILTER & "(" & mvarQueryInternalBase.ShortName & ")"

                        ' LastCommand marks the query about to run as a push to filter.
                        LastCommand = "PUSH_TO_FILTER"

                        If TestingMod_SumAndAverage Then
                            If vQueryTableResult2.TableOperationsList.Count > 0 Then
                                ' The new MDX is saved as the base and then read back to parse a
                                ' fresh QueryTableResult, with the same SUMA_STRING/AVG_STRING
                                ' measure filtering as above.
                                IQueryTableStyle.SetValue("TableOperationsBaseMDX", LastMDX)
                                Dim lMDX As String = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                                Dim _QueryTableResult As New QueryTableResult(vQueryTableResult2.SelectedCube, lMDX, vQueryTableResult2.CPRowQueryHierarchies, vQueryTableResult2.CPColumnQueryHierarchies, False)
                                _QueryTableResult.DisplayMode = vQueryTableResult2.DisplayMode
                                _QueryTableResult.TableOperationsList = vQueryTableResult2.TableOperationsList
                                Try
                                    For Each measuree As QueryMeasure In vQueryTableResult2.QueryMeasures
                                        If Not measuree.MeasureCaption.Contains(SUMA_STRING) AndAlso Not measuree.MeasureCaption.Contains(AVG_STRING) Then
                                            _QueryTableResult.QueryMeasures.Add(measuree)
                                        End If
                                    Next
                                Catch ex As Exception

                                End Try

                                ' The pushed hierarchy is removed from the copy's axis list so the
                                ' calculation sees only the axes that remain. Exit For right after
                                ' Remove stops the enumeration before it continues over the
                                ' changed collection.
                                Select Case GetTableAxisIndex(tagMember)
                                    Case TableAxisIndexEnum.ROW_INDEX
                                        For Each t As Heirarchy In _QueryTableResult.CPRowQueryHierarchies
                                            If t.UniqueName.Equals(HierarchyUniqueName) Then
                                                _QueryTableResult.CPRowQueryHierarchies.Remove(t)
                                                Exit For
                                            End If
                                        Next
                                    Case TableAxisIndexEnum.COLUMN_INDEX
                                        For Each t As Heirarchy In _QueryTableResult.CPColumnQueryHierarchies
                                            If t.UniqueName.Equals(HierarchyUniqueName) Then
                                                _QueryTableResult.CPColumnQueryHierarchies.Remove(t)
                                                Exit For
                                            End If
                                        Next
                                    Case Else
                                End Select

                                TableOperationsBaseMDX = LastMDX
                                ' The calculation receives the original sender and event arguments
                                ' together with the reduced result.
                                LastMDX = AdditionalRowsAndColumnsCalculation(MySender, e, _QueryTableResult, LastMDX)
                            End If
                        End If
                        ' LetsExecute runs whenever LastMDX is not empty, whether or not the
                        ' calculation step ran.
                        LetsExecute(LastMDX)
                    End If

                End If


            End If



        End Sub

#End Region

#End Region

    End Class
End Namespace
