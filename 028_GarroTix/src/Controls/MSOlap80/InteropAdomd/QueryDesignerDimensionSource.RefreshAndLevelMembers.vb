' Rebuilds the children of the tree node that is selected when Refresh is chosen from the context
' menu, picking the action from the runtime type of the object in the node's Tag. For levels and
' members, the existing children are replaced by one placeholder child and the node is collapsed,
' so it still shows as expandable but holds no real members. Calculated members, calculated sets,
' inner query groups, named set groups, query measure groups and measure dimensions are cleared
' and refilled at once through the matching Add routine. The level member selection override first
' hides the finder, then either opens member search or defers to the base class.
Imports System




Imports System.Drawing


Imports System.Windows.Forms


Imports GarroTix.Common.Utils

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdConstants
Imports GarroTix.Controls.MSOlap80.InteropMdx
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

#Region " Refresh "

    ''' <summary>
    ''' Refresh handler
    ''' </summary>
    Private Sub OnMenuRefresh(ByVal sender As Object, ByVal e As EventArgs) Handles menuRefresh.Click

        ' With no selected node or no Tag there is nothing to identify, so the handler does
        ' nothing.
        If mvarSelectedNode Is Nothing Then
            Return

        End If

        If mvarSelectedNode.Tag Is Nothing Then
            Return
        End If

        ' Select Case True runs the first case whose expression is True. The Tag's exact type is
        ' compared with GetType, so a subclass of a listed type matches no case and is left
        ' unchanged.
        Select Case True

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.Level)

                Dim l As Server.Level = DirectCast(mvarSelectedNode.Tag, Server.Level)
                ' Measure levels are never refreshed and keep their current children.
                If l.IsMeasureLevel Then
                    Return

                End If
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                ' The placeholder is the only child left, so the tree still draws an expand marker
                ' for the level.
                Dim dummy As TreeNode = New TreeNode("_Dummy_node_")
                mvarSelectedNode.Nodes.Add(dummy)
                mvarSelectedNode.Collapse()

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.Member)

                Dim l As Server.Member = DirectCast(mvarSelectedNode.Tag, Server.Member)
                ' Members reporting zero or fewer children, and measure members, are skipped, so a
                ' leaf never gains a placeholder.
                If l.MemberChildrenCardinality <= 0 OrElse l.IsMeasureMember Then
                    Return

                End If
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                Dim dummy As TreeNode = New TreeNode("_Dummy_node_")
                mvarSelectedNode.Nodes.Add(dummy)
                mvarSelectedNode.Collapse()

            ' Unlike levels and members, these collection nodes are repopulated immediately rather
            ' than deferred through a placeholder.
            Case mvarSelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedMembers)
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                AddLocalCalculatedMembers(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedSets)
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                AddLocalCalculatedSets(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.CPInnerQueryGroups)
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                AddInnerQueryGroups(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.CPInnerQueryGroup)
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                AddInnerQueries(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.NamedSetGroups)
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                AddNamedSetGroups(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.NamedSetGroup)
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If
                AddNamedSets(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.CPMeasureGroup)
                Dim measGroup As Server.CPMeasureGroup
                measGroup = DirectCast(mvarSelectedNode.Tag, Server.CPMeasureGroup)
                ' Only measure groups of the Query type are rebuilt; any other measure group keeps
                ' its children untouched.
                If measGroup.MeasureGroupType = Server.MeasureGroupEnum.Query Then
                    If mvarSelectedNode.GetNodeCount(False) > 0 Then
                        mvarSelectedNode.Nodes.Clear()
                    End If
                    AddMeasures(mvarSelectedNode)
                End If

            Case mvarSelectedNode.Tag.GetType Is GetType(Server.Dimension)
                Dim dim1 As Server.Dimension
                dim1 = DirectCast(mvarSelectedNode.Tag, Server.Dimension)
                ' Only measure dimensions are handled. The node is cleared before the server type
                ' is checked, so an unlisted server type or an empty Heirarchies collection leaves
                ' it with no children.
                If dim1.IsMeasureDimension Then
                    If mvarSelectedNode.GetNodeCount(False) > 0 Then
                        mvarSelectedNode.Nodes.Clear()
                    End If
                    Select Case dim1.ServerType
                        Case Server.OlapServerType.Analysis
                            If dim1.Heirarchies.Count > 0 Then
                                AddHierarchies(mvarSelectedNode)
                            End If
                        ' For the Essbase21 server type the measure dimension is filled with
                        ' measure groups instead of hierarchies.
                        Case Server.OlapServerType.Essbase21
                            If dim1.Heirarchies.Count > 0 Then
                                AddMeasureGroups(mvarSelectedNode)
                            End If
                    End Select

                End If


        End Select

    End Sub

#End Region

    Public Overrides Function SelectLevelMembers(ByRef StartLevel As Server.Level, Optional ByVal IsSearch As String = "") As Server.Members
        ' Any exception raised while hiding the finder is swallowed, so member selection always
        ' goes ahead.
        Try
            If Not Me Is Nothing Then
                If Not finder Is Nothing Then
                    finder.Hide()

                End If

            End If
        Catch ex As Exception

        End Try

        ' The value "TreeNodeClick" routes the request to the member search handler instead of the
        ' base selection.
        If IsSearch = "TreeNodeClick" Then
            OnMenuSearchMembers(Me, Nothing)

        Else
            Return MyBase.SelectLevelMembers(StartLevel, IsSearch)

        End If

        ' Reached only after the search branch, so a search request always returns Nothing to the
        ' caller.
        Return Nothing
    End Function

End Class
End Namespace
