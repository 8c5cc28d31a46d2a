' Declares the numeric identifiers for the query designer's general properties and commands, and
' shows or hides nodes in its dimension tree views. Visibility changes walk each
' VisibilitySupportedNode's AllNodes recursively. Nested VisibilitySupportedNode children are
' descended into, and other children are switched through the parent's SetNodeVisibility. A child
' counts as visible when it is in the parent's Nodes collection, so only children whose state
' differs are changed. m_SetDimensionsVisibility applies this walk from the root of both the
' standard and the time dimension trees, then calls m_RefreshFind.
Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Utils
Imports GarroTix.Utils.MSOlap80.InteropAdomd

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "Declarations - Designer Created Objects"

#End Region

#Region "Declarations - Fields"

    ''' <summary>
    ''' Members take implicit values counting up from zero in declaration order, so inserting a
    ''' member anywhere shifts every later value. The four aliases at the end add no new values:
    ''' each equals the member it is assigned from, so Enum.ToString on such a value may return
    ''' either name.
    ''' </summary>
    Protected Enum GeneralPropertyEnum
        AllowDistinctMembers
        DiscardEmptyColumns
        DiscardEmptyRows
        Execute
        ExecuteManually
        ExecuteNone
        MeasureLocationColumn
        MeasureLocationRow
        AdjustMenus
        NonEmptyCrossJoin
        AllMembers_True
        AllMembers_False
        ShortNames_True
        ShortNames_False
        UseCellProperties_True
        UseCellProperties_False
        CreateLocalCube
        EditLocalCube
        EditLocalCubeStart
        UseCellPropertiesFORMAT_STRING_True
        UseCellPropertiesFORMAT_STRING_False
        UseCellPropertiesVALUE_True
        UseCellPropertiesVALUE_False
        UseCellPropertiesFORMATTED_VALUE_True
        UseCellPropertiesFORMATTED_VALUE_False
        UseCellPropertiesCELL_ORDINAL_True
        UseCellPropertiesCELL_ORDINAL_False
        UseCellPropertiesNON_EMPTY_BEHAVIOR_True
        UseCellPropertiesNON_EMPTY_BEHAVIOR_False
        UseCellPropertiesSOLVE_ORDER_True
        UseCellPropertiesSOLVE_ORDER_False
        UseCellPropertiesCELL_EVALUATION_LIST_True
        UseCellPropertiesCELL_EVALUATION_LIST_False
        UseCellPropertiesCELL_BACK_COLOR_True
        UseCellPropertiesCELL_BACK_COLOR_False
        UseCellPropertiesCELL_FORE_COLOR_True
        UseCellPropertiesCELL_FORE_COLOR_False
        UseCellPropertiesCELL_FONT_FLAG_True
        UseCellPropertiesCELL_FONT_FLAG_False
        UseCellPropertiesCELL_FONT_SIZE_True
        UseCellPropertiesCELL_FONT_SIZE_False
        CELL_PROPERTIES_SELECT
        PivotTable_ON
        PivotTable_OFF
        PivotTable
        MixedTable_ON
        MixedTable_OFF
        ' Further general properties, numbered on from MixedTable_OFF.
        FontBold
        FontItalic
        FontUnderline
        FontStrikeout
        ResultsDataExecuteQuery
        ResultsDataRefresh
        SortAscending
        SortDescending
        Underline2000
        Bold2000
        Italic2000
        Undoline2000
        NotBold2000
        NotItalic2000
        FontFore1
        FontFore2
        FontBack1
        FontBack2
        CellFore1
        CellFore2
        CellBack1
        CellBack2
        CustomMemberFore1
        CustomMemberFore2
        CustomMemberBack1
        CustomMemberBack2
        Highlight
        Writable
        RemoveMemberProperies
        ' The names the handler tests for the create and edit commands the menu methods raise.
        LocalCubeCreate = CreateLocalCube
        LocalCubeEdit = EditLocalCubeStart
        ' Run (ExecuteManually) is what the handler answers as RunQuery.
        RunQuery = ExecuteManually
        ' The cell properties command (CELL_PROPERTIES_Select) under the name its handler takes.
        CellProperties = CELL_PROPERTIES_SELECT
    End Enum

#End Region

#Region "Methods"

    ''' <summary>
    ''' Shows every hidden descendant under Node that is not a VisibilitySupportedNode. For example,
    ''' if AllNodes holds A (in Nodes), B (not in Nodes) and C (a VisibilitySupportedNode), A is
    ''' left alone, B is made visible and C is searched the same way. C itself is never passed to
    ''' SetNodeVisibility.
    ''' </summary>
    Private Sub m_MakeMeasuresVisible(ByVal Node As VisibilitySupportedNode)
        For Each NodeChild As TreeNode In Node.AllNodes
            If TypeOf NodeChild Is VisibilitySupportedNode Then
                m_MakeMeasuresVisible(DirectCast(NodeChild, VisibilitySupportedNode))
            Else
                ' The parent owns its children's visibility, so the parent's SetNodeVisibility is
                ' called with the child.
                If Not Node.Nodes.Contains(NodeChild) Then Node.SetNodeVisibility(NodeChild, True)
            End If
        Next NodeChild
    End Sub

    ''' <summary>
    ''' The visibility of all dimension nodes for both the standard and time dimension sources is set to false or true,
    ''' according to IsVisible.
    ''' </summary>
    Private Sub m_SetDimensionsVisibility(ByVal IsVisible As Boolean)
        ' Nodes(0) is taken as each tree's root. An empty tree makes the index fail, and a root
        ' that is not a VisibilitySupportedNode fails the DirectCast.
        m_SetDimensionsVisibilityRecursive(DirectCast(DirectCast(mvarStandardDimensionSource, BaseHeaderTreeView).TreeViewControl.Nodes(0), VisibilitySupportedNode), IsVisible)
        m_SetDimensionsVisibilityRecursive(DirectCast(DirectCast(mvarTimeDimensionSource, BaseHeaderTreeView).TreeViewControl.Nodes(0), VisibilitySupportedNode), IsVisible)
        ' Runs once, after both trees have been changed, rather than once per node.
        m_RefreshFind()
    End Sub

    ''' <summary>
    ''' Same walk as m_MakeMeasuresVisible but in both directions. The Contains tests mean only
    ''' children whose state differs from IsVisible reach SetNodeVisibility, so a second call with
    ''' the same value changes nothing.
    ''' </summary>
    Private Sub m_SetDimensionsVisibilityRecursive(ByVal Node As VisibilitySupportedNode, ByVal IsVisible As Boolean)
        ' AllNodes is walked instead of Nodes so that hidden children, which are absent from
        ' Nodes, are reached too.
        For Each NodeChild As TreeNode In Node.AllNodes
            If TypeOf NodeChild Is VisibilitySupportedNode Then
                m_SetDimensionsVisibilityRecursive(DirectCast(NodeChild, VisibilitySupportedNode), IsVisible)
            Else
                If IsVisible Then
                    If Not Node.Nodes.Contains(NodeChild) Then Node.SetNodeVisibility(NodeChild, True)
                Else
                    If Node.Nodes.Contains(NodeChild) Then Node.SetNodeVisibility(NodeChild, False)
                End If
            End If
        Next NodeChild
    End Sub

#End Region

End Class
End Namespace
