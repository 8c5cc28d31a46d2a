' Reorders the dimensions on the grid's column axis when a position menu item is chosen, with the
' item's Tag holding the hierarchy unique names in their new order. In designer mode the new order
' and the first changed index go to DesignerCommandClick as a "HierarchyMove" command. Otherwise a
' QueryHistory entry is built and the MDX is regenerated and executed. When sum or average table
' operations exist, the MDX is rebuilt from the stored base MDX without the added measures, so the
' totals can be added back.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Strings
Imports GarroTix.Common
Imports GarroTix.Common.Errors
Imports GarroTix.Commons
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEnums
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Orion
Imports GarroTix.Parser.MsOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPFilter
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Slicers
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Common.CPExpressions


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Protected Events"

    ''' <summary>
    ''' Handles the columnDimensionPositionSP of the tree menu.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Protected Sub OnMenuColumnDimensionPositionSP(ByVal sender As Object, ByVal e As EventArgs)
        Dim strValue As String = ""
        Dim strFallBack As String = ""

        If (sender Is Nothing) Then Return
        ' The check compares exact types, so an instance of a class derived from ToolStripMenuItem
        ' is ignored as well.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Return

        Dim menuItem As ToolStripMenuItem = sender
        If menuItem Is Nothing Then Return
        If menuItem.Tag Is Nothing Then Return
        ' The Tag must be exactly a CPStrings, holding the hierarchy unique names in the order the
        ' user wants on the column axis.
        If menuItem.Tag.GetType IsNot GetType(CPStrings) Then Return

        Dim l_UniqueDimList As CPStrings = menuItem.Tag
        If (l_UniqueDimList Is Nothing) Then Return
        ' With zero or one name there is nothing to reorder, so the handler does nothing.
        If (l_UniqueDimList.Count() <= 1) Then Return

        Dim newValue As String = ""
        newValue = l_UniqueDimList(0)

        CheckForDesigner()

        ' Designer mode only records the move as a designer command; the query is not executed
        ' here.
        If IsItDesigner Then
            Try
                ' getting new value;
                newValue = ""
                ' Joins the names with "||", so {"[A]","[B]","[C]"} becomes "[A]||[B]||[C]".
                For i As Integer = 0 To l_UniqueDimList.Count - 1
                    If i = 0 Then
                        newValue &= l_UniqueDimList(i)
                    Else
                        newValue &= "||" & l_UniqueDimList(i)
                    End If
                Next i

                ' getting the first position that changed.
                Dim j As Integer = 0
                ' Keeps 0 when every current column hierarchy matches the new list at the same
                ' index.
                Dim pos As Integer = 0
                ' Compares current and new order index by index and stops at the first difference.
                ' For example, current [A],[C],[B] against new [A],[B],[C] gives pos 1.
                For j = 0 To QueryTableResult.CPColumnQueryHierarchies.Count - 1
                    If Not (QueryTableResult.CPColumnQueryHierarchies(j).UniqueName = l_UniqueDimList(j)) Then
                        pos = j
                        Exit For
                    End If
                Next

                IsItDesigner = False
                DesignerCommandClick(sender, Nothing, _
                                     "HierarchyMove", _
                                     False, _
                                     newValue, _
                                     Nothing, _
                                     pos.ToString, _
                                     "Col", Nothing, Nothing)
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            ' Each non-designer move starts a fresh history entry of type eMoveDimension for the
            ' query that is run at the end.
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
            ' populating internalQueryBase.
            mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.eMoveDimension)

            ' --- Adding back of total rows - Start ------------------------------------------------------------------
            Dim baseMdxCommand As String
            Dim newQueryTableResult As QueryTableResult

            ' The base query is rebuilt only when table operations exist and a non-empty base MDX
            ' was stored for them. Without both, the current result is reused as is.
            Dim addTotalBackQueryTable As Boolean = (QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")))

            If addTotalBackQueryTable Then
                baseMdxCommand = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                ' Builds a result from the stored base MDX but with the current row and column
                ' hierarchies, so the new column MDX starts from the query before totals were
                ' added.
                newQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, _
                                                            baseMdxCommand, _
                                                            QueryTableResult.CPRowQueryHierarchies, _
                                                            QueryTableResult.CPColumnQueryHierarchies, False)

                newQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                newQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                ' Archiving Measures since New Measures have been added by the Controls(Like Sum and Average)
                Try
                    For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                        ' Measures whose caption contains SUMA_STRING or AVG_STRING are skipped,
                        ' because the table operations add them. Any error while copying is
                        ' swallowed, leaving whatever measures were copied before it.
                        If Not (measure.MeasureCaption.Contains(SUMA_STRING) OrElse measure.MeasureCaption.Contains(AVG_STRING)) Then
                            newQueryTableResult.QueryMeasures.Add(measure)
                        End If
                    Next

                Catch ex As Exception
                End Try

            Else
                ' Both variables now refer to the same object, so later reads of
                ' newQueryTableResult see the live result.
                newQueryTableResult = QueryTableResult
            End If

            ' Getting the name of the moved dimension.
            Try
                Dim dim_name As String = ""
                Dim dim_unique_name As String = ""

                Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = GridQueryResults
                ' The moved item comes from the grid cell under the stored mouse row and column.
                ' With no user data there, the naming step is skipped and the history entry keeps
                ' no name.
                If l_Grid.GetUserData(mvarMouseRow, mvarMouseCol) Is Nothing Then
                    GoTo jump_here
                End If

                Dim currentObjectType As Object = l_Grid.GetUserData(mvarMouseRow, mvarMouseCol)
                Dim currentObjType As Type = currentObjectType.GetType
                ' checking is it measure or not?


                Dim conditionResult As Boolean = True
                ' Because conditionResult is True, each branch is taken only when the cell's
                ' object is exactly that type.
                If conditionResult = (GetType(Dimension) Is currentObjType) Then
                    ' Setting dimension.
                    dim_unique_name = CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Dimension).UniqueName
                    dim_name = CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Dimension).Name
                ElseIf conditionResult = (GetType(Heirarchy) Is currentObjType) Then
                    ' Setting Heirarchy.
                    dim_unique_name = CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy).UniqueName
                    ' A hierarchy whose unique name equals its dimension's unique name is named by
                    ' the dimension alone; any other hierarchy is named "Dimension.Hierarchy".
                    If CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy).Dimension.UniqueName = _
                        CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy).UniqueName Then
                        dim_name = CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy).Dimension.Name
                    Else
                        dim_name = CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy).Dimension.Name & "." & _
                            CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy).Name
                    End If
                    ' If type is member then.
                ElseIf conditionResult = (GetType(Microsoft.AnalysisServices.AdomdClient.Member) Is currentObjType) Then
                    Dim levelObj As Level = Nothing
                    ' Checking here the level is nothing or not.
                    levelObj = Me.mvarCurrentCube.LevelFromUniqueName(CType(CType(l_Grid.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.Member).LevelName, String))
                    If levelObj Is Nothing OrElse levelObj.Heirarchy Is Nothing Then
                        GoTo jump_here
                    End If
                    dim_unique_name = levelObj.Heirarchy.UniqueName
                    If levelObj.Heirarchy.UniqueName = levelObj.Dimension.UniqueName Then
                        dim_name = levelObj.Dimension.Name
                    Else
                        dim_name = levelObj.Dimension.Name & "." & levelObj.Heirarchy.Name
                    End If
                End If
                ' jump label to skip the remaining checks.
jump_here:
                ' Finally set the dimension name and dimension unique name for the object.
                l_Grid = Nothing
                ' Names are written to the history entry only when both were found, so a failed
                ' lookup leaves the entry's existing names unchanged.
                If dim_name <> "" AndAlso dim_unique_name <> "" Then
                    mvarQueryInternalBase.ShortName = dim_name
                    mvarQueryInternalBase.ItemUniqueName = dim_unique_name
                    mvarQueryInternalBase.FriendlyName = "Move Dimension ( " & mvarQueryInternalBase.ShortName & " )"
                End If
            Catch ex As Exception
            End Try

            ' Builds the column-axis MDX in the new order from either the base result or the
            ' current one, then runs it through OptimizeMdxCommand.
            strValue = newQueryTableResult.GetColumnDimensionMdx(l_UniqueDimList)
            strValue = CommonRoutines.OptimizeMdxCommand(strValue)


            ' The CELL PROPERTIES clause is appended after a blank line, so the reordered query
            ' asks for the same cell properties.
            If newQueryTableResult.CellPropertiesClause <> "" Then
                strValue &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & newQueryTableResult.CellPropertiesClause
            End If

            If strValue <> "" Then
                ' Adding back the total rows after removing
                If TestingMod_SumAndAverage = True Then

                    ' Totals are rebuilt only when TestingMod_SumAndAverage is set and the result
                    ' carries table operations. In every other case the plain reordered MDX is
                    ' executed.
                    Dim addTotalBack As Boolean = (newQueryTableResult.TableOperationsList.Count > 0)

                    If addTotalBack Then
                        ' The reordered MDX becomes the new stored base and is read back, so the
                        ' next move or total rebuild starts from this order.
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", strValue)

                        baseMdxCommand = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                        Dim tempQueryTableResult As New QueryTableResult _
                        (newQueryTableResult.SelectedCube, _
                        baseMdxCommand, _
                        newQueryTableResult.CPRowQueryHierarchies, _
                        newQueryTableResult.CPColumnQueryHierarchies, False)

                        tempQueryTableResult.TableOperationsList = newQueryTableResult.TableOperationsList

                        ' Archiving Measures since New Measures have been added by the Controls(Like Sum and Average)
                        Try
                            For Each measure As QueryMeasure In newQueryTableResult.QueryMeasures
                                If Not (measure.MeasureCaption.Contains(SUMA_STRING) OrElse _
                                    measure.MeasureCaption.Contains(AVG_STRING)) Then
                                    tempQueryTableResult.QueryMeasures.Add(measure)
                                End If
                            Next

                        Catch ex As Exception
                        End Try

                        ' Open new Reference of CPColumnQueryHeirarchy.
                        Dim l_CP As New CPQueryHierarchies
                        ' Rebuilds the temporary column hierarchies in the order of the name list.
                        ' Names with no matching hierarchy are skipped, and hierarchies not named
                        ' in the list are dropped by the Clear below.
                        For Each dim_UniqueName As String In l_UniqueDimList
                            For Each dim_obj As Heirarchy In tempQueryTableResult.CPColumnQueryHierarchies
                                If dim_obj.UniqueName.Equals(dim_UniqueName) Then
                                    l_CP.Add(dim_obj)
                                    Exit For
                                End If
                            Next
                        Next
                        tempQueryTableResult.CPColumnQueryHierarchies.Clear()
                        For Each dim_obj As Heirarchy In l_CP
                            tempQueryTableResult.CPColumnQueryHierarchies.Add(dim_obj)
                        Next

                        ' The base MDX is also kept in TableOperationsBaseMDX.
                        ' AdditionalRowsAndColumnsCalculation then produces the MDX that adds the
                        ' total rows and columns on top of it.
                        TableOperationsBaseMDX = strValue
                        strValue = AdditionalRowsAndColumnsCalculation(Nothing, _
                                            Nothing, tempQueryTableResult, strValue)
                    End If

                End If
                ' Runs the final MDX, with or without totals, through the same internal path. This
                ' happens only when the generated MDX is not empty.
                ExecuteInternalQuery(strValue, True)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
