' Narrows the dimension tree of DialogSelectDimension to the dimensions and hierarchies whose
' default member appears among the members of a filter axis. Both InitialiseFilterMembers
' overloads make three passes over the first root node of TreeViewDimensions. The first pass lists
' each Dimension tag on a childless dimension node and each Heirarchy tag below the dimension
' nodes. The second pass takes off that list every item whose default member is found on the axis,
' and the third pass removes the node that GetNode returns for each item still listed. The
' two-argument overload also keeps any node whose dimension or hierarchy matches the given Level
' by unique name, and both overloads read the mvarCube field's ServerType, so the cube and the
' tree must be filled before either is called.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common

Namespace Dialogs.MSOlap80.InteropAdomd
    Partial Public Class DialogSelectDimension
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
#Region " Variables / Fields "
#End Region

#Region " Methods "
        ''' <summary>
        ''' Sets up the Heirarchy list
        ''' </summary>  
        Public Sub InitialiseFilterMembers(ByRef MyFilterAxis As Microsoft.AnalysisServices.AdomdClient.Axis)
            ' Holds Dimension and Heirarchy objects together in one untyped list. ArrayList.Remove
            ' in the second pass drops the first item that Equals the given object and does
            ' nothing when none does, so removing an item that was never listed is harmless.
            Dim arrHeirarchies As New System.Collections.ArrayList
            ' The empty Catch turns any exception into a silent return. Only the third pass edits
            ' the tree, so an exception thrown earlier leaves the tree untouched, while one thrown
            ' during the third pass leaves the nodes already removed gone.
            Try
                Dim strDefault As String
                Dim objDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension
                Dim objHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim bolFound As Boolean
                Dim nodRoot As System.Windows.Forms.TreeNode
                Dim nodDimension As System.Windows.Forms.TreeNode, nodHeirarchy As System.Windows.Forms.TreeNode
                Dim nodHeirarchyGroup As System.Windows.Forms.TreeNode, nodNode As System.Windows.Forms.TreeNode
                Dim objPos As Microsoft.AnalysisServices.AdomdClient.Position, objMember As Microsoft.AnalysisServices.AdomdClient.Member

                ' Each guard returns without touching the tree: no axis, no cube in mvarCube (its
                ' ServerType is read below), a disposed form or tree, design-time hosting, or a
                ' tree with no nodes.
                If MyFilterAxis Is Nothing Then Exit Sub
                If mvarCube Is Nothing Then Exit Sub
                If Me.IsDisposed = True Then Exit Sub
                If Me.DesignMode = True Then Exit Sub
                If TreeViewDimensions.IsDisposed = True Then Exit Sub
                If TreeViewDimensions.GetNodeCount(False) <= 0 Then Exit Sub
                ' Only the first root node is walked, so any other root nodes and their children
                ' are left exactly as they are.
                nodRoot = TreeViewDimensions.Nodes.Item(0)
                ' GetNodeCount(False) counts direct children only, so a root with no dimension
                ' nodes ends the method here.
                If nodRoot.GetNodeCount(False) = 0 Then Exit Sub
                ' First pass: build the candidate list from every dimension node directly under
                ' the root.
                For Each nodDimension In nodRoot.Nodes
                    ' In VB, Is and = have the same precedence and are evaluated left to right, so
                    ' this reads (Tag Is Nothing) = False, meaning the node carries a tag.
                    ' Untagged nodes are skipped in every pass.
                    If nodDimension.Tag Is Nothing = False Then
                        ' A dimension node with no child nodes stands for the dimension itself and
                        ' is listed whole. A node with children is searched for hierarchy tags
                        ' instead, and the dimension object itself is never listed.
                        If nodDimension.GetNodeCount(False) <= 0 Then
                            ' GetType Is GetType(...) demands the exact runtime type, so a tag of
                            ' a derived type does not match and is not listed.
                            If nodDimension.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) = True Then
                                objDimension = CType(nodDimension.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                                arrHeirarchies.Add(objDimension)
                            End If
                        Else
                            ' Only on Analysis Services 2005 are HierarchyGroup nodes expected
                            ' between a dimension and its hierarchies. Every other server type is
                            ' read as dimension, then hierarchy directly.
                            Select Case mvarCube.ServerType
                                Case OlapServerType.AnalysisServices2005
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            ' Select Case on a Boolean: True handles a Heirarchy
                                            ' tag, and Case Else handles every other tag type, of
                                            ' which only HierarchyGroup is acted on.
                                            Select Case nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                Case True
                                                    objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                    arrHeirarchies.Add(objHeirarchy)
                                                Case Else
                                                    ' Group nodes themselves are never listed, so the
                                                    ' third pass never removes them, even when every
                                                    ' hierarchy under them is removed.
                                                    If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup) = True Then
                                                        If nodHeirarchy.GetNodeCount(False) > 0 Then
                                                            ' This loop walks the group node's own children,
                                                            ' so each Heirarchy under the group is listed once.
                                                            For Each nodHeirarchyGroup In nodHeirarchy.Nodes
                                                                If nodHeirarchyGroup.Tag Is Nothing = False Then
                                                                    If nodHeirarchyGroup.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                                        objHeirarchy = CType(nodHeirarchyGroup.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                                        arrHeirarchies.Add(objHeirarchy)
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next
                                ' For other server types, child nodes with any tag other than
                                ' Heirarchy, including HierarchyGroup, are skipped, so hierarchies
                                ' nested in a group would stay in the tree.
                                Case Else
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                arrHeirarchies.Add(objHeirarchy)
                                            End If
                                        End If
                                    Next
                            End Select
                        End If
                    End If
                Next
                ' Second pass: walk the same nodes with the same branching as the first pass and
                ' take off the list each item whose default member is on the filter axis. Those
                ' items therefore keep their tree nodes in the third pass.
                For Each nodDimension In nodRoot.Nodes
                    strDefault = ""
                    If nodDimension.Tag Is Nothing = False Then
                        If nodDimension.GetNodeCount(False) <= 0 Then
                            If nodDimension.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) = True Then
                                objDimension = CType(nodDimension.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                                ' A childless dimension is judged by the default member of its
                                ' first hierarchy, not by anything on the dimension object itself.
                                strDefault = objDimension.Heirarchies.Item(0).DefaultMember
                                ' A VB string comparison treats Nothing as equal to "", so a
                                ' missing default member and an empty one both skip the search.
                                ' The item then stays listed and its node is removed in the third
                                ' pass.
                                If strDefault <> "" Then
                                    bolFound = False
                                    ' The axis is scanned position by position and member by
                                    ' member. UniqueName.Equals is an exact, case-sensitive match.
                                    ' Exit For leaves only the inner member loop, so bolFound
                                    ' stops the position loop at the top of its next turn.
                                    For Each objPos In MyFilterAxis.Positions
                                        If bolFound = True Then Exit For
                                        For Each objMember In objPos.Members
                                            If objMember.UniqueName.Equals(strDefault) = True Then
                                                ' Example: with the list [A, H1, H2], if A's default
                                                ' member is on the axis, the list becomes [A
                                                ' removed] = [H1, H2] and A's node survives the
                                                ' third pass.
                                                arrHeirarchies.Remove(objDimension)
                                                bolFound = True
                                                Exit For
                                            End If
                                        Next
                                    Next
                                End If
                            End If ' End If nodDimension.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) = True Then
                        Else
                            ' Same branching as the first pass, so each item listed there is
                            ' looked up again here by its own node.
                            Select Case mvarCube.ServerType
                                Case OlapServerType.AnalysisServices2005
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            Select Case nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                Case True
                                                    strDefault = "" ' set the default member to nothing
                                                    objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                    ' Unlike a childless dimension, a hierarchy is
                                                    ' judged by its own default member.
                                                    strDefault = objHeirarchy.DefaultMember
                                                    If strDefault <> "" Then
                                                        bolFound = False
                                                        For Each objPos In MyFilterAxis.Positions
                                                            If bolFound = True Then Exit For
                                                            For Each objMember In objPos.Members
                                                                If objMember.UniqueName.Equals(strDefault) = True Then
                                                                    ' Only the matching hierarchy leaves the list. Its
                                                                    ' siblings under the same dimension are still
                                                                    ' removed from the tree unless their own default
                                                                    ' members are found.
                                                                    arrHeirarchies.Remove(objHeirarchy)
                                                                    bolFound = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                        Next
                                                    End If

                                                Case Else
                                                    ' Hierarchies inside a HierarchyGroup are checked
                                                    ' one level down, the same depth at which the first
                                                    ' pass listed them. Deeper nodes are neither listed
                                                    ' nor checked.
                                                    If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup) = True Then
                                                        If nodHeirarchy.GetNodeCount(False) > 0 Then
                                                            For Each nodNode In nodHeirarchy.Nodes
                                                                strDefault = "" ' set the default member to nothing
                                                                If nodNode.Tag Is Nothing = False Then
                                                                    If nodNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                                        objHeirarchy = CType(nodNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                                        strDefault = objHeirarchy.DefaultMember
                                                                        If strDefault <> "" Then
                                                                            bolFound = False
                                                                            For Each objPos In MyFilterAxis.Positions
                                                                                If bolFound = True Then Exit For
                                                                                For Each objMember In objPos.Members
                                                                                    If objMember.UniqueName.Equals(strDefault) = True Then
                                                                                        arrHeirarchies.Remove(objHeirarchy)
                                                                                        bolFound = True
                                                                                        Exit For
                                                                                    End If
                                                                                Next
                                                                            Next
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next

                                ' Non-2005 servers check only the direct Heirarchy children of
                                ' each dimension node, matching what the first pass listed.
                                Case Else
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        strDefault = "" ' set the default member to nothing
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                strDefault = objHeirarchy.DefaultMember
                                                If strDefault <> "" Then
                                                    bolFound = False
                                                    For Each objPos In MyFilterAxis.Positions
                                                        If bolFound = True Then Exit For
                                                        For Each objMember In objPos.Members
                                                            If objMember.UniqueName.Equals(strDefault) = True Then
                                                                arrHeirarchies.Remove(objHeirarchy)
                                                                bolFound = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    Next
                                                End If
                                            End If
                                        End If
                                    Next
                            End Select
                        End If
                    End If
                Next
                ' Third pass: every item still listed had no default member on the axis, or had
                ' none at all, and its node is removed.
                If arrHeirarchies Is Nothing = True Then Exit Sub
                If arrHeirarchies.Count <= 0 Then Exit Sub
                For X As Integer = 0 To arrHeirarchies.Count - 1
                    ' The node that GetNode returns for the listed object is removed, and a
                    ' Nothing result is skipped. Dimension nodes that had children were never
                    ' listed, so they stay even when left empty. Example: if [A, H1, H2] shrinks
                    ' to [H2], only H2's node goes.
                    nodNode = GetNode(nodRoot, arrHeirarchies.Item(X))
                    ' Looping over the list by index, rather than over the tree with For Each,
                    ' means removing a node never changes a collection that is being enumerated.
                    If nodNode Is Nothing = False Then nodNode.Remove()
                Next

            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Sets up the Heirarchy list
        ''' </summary>
        Public Sub InitialiseFilterMembers(ByRef MyFilterAxis As Microsoft.AnalysisServices.AdomdClient.Axis, _
        ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
            ' Runs the same three passes as the one-argument overload. The last pass differs: it
            ' keeps the node that belongs to MyLevel's dimension or hierarchy. MyFilterAxis and
            ' MyLevel are passed ByRef but never reassigned, so the caller's variables are
            ' unchanged.
            Dim arrHeirarchies As New System.Collections.ArrayList
            ' The empty Catch ends the method silently. If MyLevel is Nothing, the first
            ' comparison in the last pass throws. Nodes removed earlier in that pass stay removed,
            ' and the rest of the listed nodes are kept.
            Try
                Dim strDefault As String
                Dim objDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension
                Dim objHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim nodRoot As System.Windows.Forms.TreeNode
                Dim nodDimension As System.Windows.Forms.TreeNode, nodHeirarchy As System.Windows.Forms.TreeNode
                Dim nodHeirarchyGroup As System.Windows.Forms.TreeNode, nodNode As System.Windows.Forms.TreeNode
                Dim objMember As Microsoft.AnalysisServices.AdomdClient.Member
                Dim objPos As Microsoft.AnalysisServices.AdomdClient.Position
                Dim bolFound As Boolean

                ' Same guards as the other overload. MyLevel is not checked here, so a missing
                ' level only shows up in the last pass.
                If MyFilterAxis Is Nothing Then Exit Sub
                If mvarCube Is Nothing Then Exit Sub
                If Me.IsDisposed = True Then Exit Sub
                If Me.DesignMode = True Then Exit Sub
                If TreeViewDimensions.IsDisposed = True Then Exit Sub
                If TreeViewDimensions.GetNodeCount(False) <= 0 Then Exit Sub
                nodRoot = TreeViewDimensions.Nodes.Item(0)
                If nodRoot.GetNodeCount(False) = 0 Then Exit Sub
                ' First pass, identical to the one-argument overload: list Dimension tags of
                ' childless dimension nodes and Heirarchy tags beneath the others.
                For Each nodDimension In nodRoot.Nodes
                    If nodDimension.Tag Is Nothing = False Then
                        If nodDimension.GetNodeCount(False) <= 0 Then
                            If nodDimension.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) = True Then
                                objDimension = CType(nodDimension.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                                arrHeirarchies.Add(objDimension)
                            End If
                        Else
                            ' On Analysis Services 2005, hierarchies may sit one level further
                            ' down, under a HierarchyGroup node. Other server types read only
                            ' direct children.
                            Select Case mvarCube.ServerType
                                Case OlapServerType.AnalysisServices2005
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            Select Case nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                Case True
                                                    objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                    arrHeirarchies.Add(objHeirarchy)
                                                Case Else
                                                    ' The group node is not listed itself. Only its
                                                    ' Heirarchy-tagged children become candidates.
                                                    If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup) = True Then
                                                        If nodHeirarchy.GetNodeCount(False) > 0 Then
                                                            ' This walks the group's own children, so every
                                                            ' Heirarchy under the group is listed once.
                                                            For Each nodHeirarchyGroup In nodHeirarchy.Nodes
                                                                If nodHeirarchyGroup.Tag Is Nothing = False Then
                                                                    If nodHeirarchyGroup.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                                        objHeirarchy = CType(nodHeirarchyGroup.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                                        arrHeirarchies.Add(objHeirarchy)
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next

                                ' Other server types list only direct Heirarchy children.
                                ' Group-tagged children and anything beneath them are ignored.
                                Case Else
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                arrHeirarchies.Add(objHeirarchy)
                                            End If
                                        End If
                                    Next
                            End Select
                        End If
                    End If
                Next
                ' Second pass: take off the list each item whose default member's unique name is
                ' found among the members of any axis position.
                For Each nodDimension In nodRoot.Nodes
                    strDefault = ""
                    If nodDimension.Tag Is Nothing = False Then
                        If nodDimension.GetNodeCount(False) <= 0 Then
                            If nodDimension.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) = True Then
                                objDimension = CType(nodDimension.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                                ' The first hierarchy's default member stands for the whole
                                ' childless dimension.
                                strDefault = objDimension.Heirarchies.Item(0).DefaultMember
                                ' Nothing and "" compare equal here, so an item without a default
                                ' member is never matched and stays listed for the last pass.
                                If strDefault <> "" Then
                                    bolFound = False
                                    ' bolFound ends the position loop at the start of the next
                                    ' turn once a match has been removed, since the inner Exit For
                                    ' leaves only the member loop.
                                    For Each objPos In MyFilterAxis.Positions
                                        If bolFound = True Then Exit For
                                        For Each objMember In objPos.Members
                                            If objMember.UniqueName.Equals(strDefault) = True Then
                                                arrHeirarchies.Remove(objDimension)
                                                bolFound = True
                                                Exit For
                                            End If
                                        Next
                                    Next
                                End If
                            End If ' End If nodDimension.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) = True Then
                        Else
                            ' Mirrors the first pass's branching, so each listed hierarchy is
                            ' found again from its own node.
                            Select Case mvarCube.ServerType
                                Case OlapServerType.AnalysisServices2005
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            Select Case nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                Case True
                                                    strDefault = "" ' set the default member to nothing
                                                    objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                    ' A hierarchy node uses its own default member
                                                    ' rather than one taken from its dimension.
                                                    strDefault = objHeirarchy.DefaultMember
                                                    If strDefault <> "" Then
                                                        bolFound = False
                                                        For Each objPos In MyFilterAxis.Positions
                                                            If bolFound = True Then Exit For
                                                            For Each objMember In objPos.Members
                                                                If objMember.UniqueName.Equals(strDefault) = True Then
                                                                    arrHeirarchies.Remove(objHeirarchy)
                                                                    bolFound = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                        Next
                                                    End If

                                                ' HierarchyGroup children are checked one level
                                                ' down, matching the depth at which they were
                                                ' listed.
                                                Case Else
                                                    If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup) = True Then
                                                        If nodHeirarchy.GetNodeCount(False) > 0 Then
                                                            For Each nodNode In nodHeirarchy.Nodes
                                                                strDefault = "" ' set the default member to nothing
                                                                If nodNode.Tag Is Nothing = False Then
                                                                    If nodNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                                        objHeirarchy = CType(nodNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                                        strDefault = objHeirarchy.DefaultMember
                                                                        If strDefault <> "" Then
                                                                            bolFound = False
                                                                            For Each objPos In MyFilterAxis.Positions
                                                                                If bolFound = True Then Exit For
                                                                                For Each objMember In objPos.Members
                                                                                    If objMember.UniqueName.Equals(strDefault) = True Then
                                                                                        arrHeirarchies.Remove(objHeirarchy)
                                                                                        bolFound = True
                                                                                        Exit For
                                                                                    End If
                                                                                Next
                                                                            Next
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next

                                ' Non-2005 servers: only direct Heirarchy children are checked, as
                                ' in the first pass.
                                Case Else
                                    For Each nodHeirarchy In nodDimension.Nodes
                                        strDefault = "" ' set the default member to nothing
                                        If nodHeirarchy.Tag Is Nothing = False Then
                                            If nodHeirarchy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                                objHeirarchy = CType(nodHeirarchy.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                                strDefault = objHeirarchy.DefaultMember
                                                If strDefault <> "" Then
                                                    bolFound = False
                                                    For Each objPos In MyFilterAxis.Positions
                                                        If bolFound = True Then Exit For
                                                        For Each objMember In objPos.Members
                                                            If objMember.UniqueName.Equals(strDefault) = True Then
                                                                arrHeirarchies.Remove(objHeirarchy)
                                                                bolFound = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    Next
                                                End If
                                            End If
                                        End If
                                    Next
                            End Select
                        End If
                    End If
                Next
                ' Third pass: each item still listed gets its node removed, unless that node
                ' belongs to MyLevel.
                If arrHeirarchies Is Nothing = True Then Exit Sub
                If arrHeirarchies.Count <= 0 Then Exit Sub
                bolFound = False
                For X As Integer = 0 To arrHeirarchies.Count - 1
                    nodNode = GetNode(nodRoot, arrHeirarchies.Item(X))
                    If nodNode Is Nothing = False AndAlso nodNode.Tag Is Nothing = False Then
                        bolFound = False ' reset for the next check
                        ' A Dimension tag is compared with MyLevel.Dimension and a Heirarchy tag
                        ' with MyLevel.Heirarchy, both by UniqueName with an exact, case-sensitive
                        ' match. A node with any other tag type leaves bolFound False and is
                        ' removed.
                        Select Case nodNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                            Case True
                                ' Example: if this childless dimension's UniqueName equals the
                                ' UniqueName of MyLevel.Dimension read through BaseObject,
                                ' bolFound becomes True and the node stays, even though its
                                ' default member was not on the axis.
                                If CType(nodNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName. _
                                Equals(CType(MyLevel.Dimension, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) = True Then bolFound = True

                            Case Else
                                ' Only a Heirarchy tag is compared here. A hierarchy under a
                                ' different dimension, or a different hierarchy of the same
                                ' dimension, does not match and is removed.
                                If nodNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = True Then
                                    If CType(nodNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName. _
                                    Equals(CType(MyLevel.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) = True Then bolFound = True
                                End If
                        End Select
                        ' Only unmatched nodes are removed. At most the nodes tied to MyLevel's
                        ' dimension or hierarchy survive among the items left on the list.
                        If bolFound = False Then
                            '  this node is either a heirarchy or dimension node
                            nodNode.Remove()
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try

        End Sub
#End Region

    End Class


End Namespace
