' Builds and prunes the tree of one cube's dimensions and hierarchies shown in this
' dimension-selection dialog. InitialiseControlState stores two parallel lists of query strings
' that name excluded dimensions and hierarchies. It then rebuilds the tree from mvarCube through
' AddDimensions, which puts dimension nodes under a single cube node. When only some of a
' dimension's hierarchies are excluded, AddDimensions adds the remaining ones either directly or
' inside display-folder group nodes. InitialiseFilterMembers1 runs against the tree once it
' exists: it removes each collected dimension or hierarchy node whose default member is absent
' from a given filter axis, and it finds those nodes again through GetNode by their Tag objects.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.ErrorProcessing
Imports GarroTix.Common.ErrorProcessing.Common.ErrorInfo
Imports GarroTix.Common.ErrorProcessing.Common.ErrorInfo.ErrorDetails
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.groupsets
Imports System.Linq
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.CP3.Expressions
Imports C1.Win.C1FlexGrid


Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogSelectDimension
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Private Variables"


#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Keeps only those dimension and hierarchy nodes whose default member appears somewhere on
    ''' MyFilterAxis. It collects every candidate node's tagged object, strikes from that list each
    ''' one whose default member is found among the axis members, and then removes the tree nodes of
    ''' whatever is left. Example: a hierarchy with default member "[Time].[All]" stays only if some
    ''' position on the axis holds a member with that unique name. A hierarchy whose default member
    ''' is empty is never struck, so its node is always removed.
    ''' </summary>
    Public Sub InitialiseFilterMembers1(ByRef MyFilterAxis As Axis)
        Dim arryRemoveNodes As New ArrayList
        Dim mvarStringDefaultMember As String
        ' Any failure lands in the empty Catch and ends the method silently, for example a
        ' dimension with no hierarchies at Heirarchies(0). Because removals happen only in the
        ' last loop, a failure during the two passes leaves the tree untouched.
        Try

            If MyFilterAxis Is Nothing Then Exit Sub
            If mvarCube Is Nothing Then Exit Sub
            If Me.IsDisposed Then Exit Sub
            If Me.DesignMode Then Exit Sub
            If TreeViewDimensions.IsDisposed Then Exit Sub

            ' The tree must already hold the cube node built by InitialiseControlState, because
            ' Nodes(0) is taken as that cube node.
            If TreeViewDimensions.GetNodeCount(False) <= 0 Then Exit Sub

            Dim mynode As System.Windows.Forms.TreeNode = TreeViewDimensions.Nodes(0)
            Dim mvarTreeNode As System.Windows.Forms.TreeNode
            If mynode.GetNodeCount(False) = 0 Then Exit Sub

            Dim mvarDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension
            Dim mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            ' First pass. A childless node tagged with a Dimension is itself a candidate. A node
            ' with children instead contributes each direct child tagged with a Heirarchy.
            ' Children tagged otherwise, such as hierarchy group nodes, and everything beneath
            ' them are never candidates.
            For Each mvarTreeNode In mynode.Nodes
                If Not mvarTreeNode.Tag Is Nothing Then
                    If mvarTreeNode.GetNodeCount(False) <= 0 Then
                        ' GetType Is compares the exact runtime type, so a tag of a derived type
                        ' would not match.
                        If (mvarTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)) Then
                            mvarDimension = mvarTreeNode.Tag
                            arryRemoveNodes.Add(mvarDimension)
                        End If
                    Else
                        For Each mvarTreeNode1 As System.Windows.Forms.TreeNode In mvarTreeNode.Nodes
                            If Not mvarTreeNode1.Tag Is Nothing Then
                                If mvarTreeNode1.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                    mvarHeirarchy = mvarTreeNode1.Tag
                                    arryRemoveNodes.Add(mvarHeirarchy)
                                End If
                            End If
                        Next
                    End If
                End If
            Next


            ' Second pass mirrors the first, so each candidate added above is reached again here
            ' and taken off the list once its default member is seen on the axis.
            For Each mvarTreeNode In mynode.Nodes
                '--------------------------------------------------
                mvarStringDefaultMember = ""
                If Not mvarTreeNode.Tag Is Nothing Then
                    If mvarTreeNode.GetNodeCount(False) <= 0 Then
                        If (mvarTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)) Then
                            mvarDimension = mvarTreeNode.Tag
                            ' A childless dimension node is judged only by the default member of
                            ' its first hierarchy.
                            mvarStringDefaultMember = mvarDimension.Heirarchies(0).DefaultMember
                            If Not mvarStringDefaultMember = "" Then
                                Dim foundDefaultMember As Boolean = False
                                For Each mvarPosition As Position In MyFilterAxis.Positions
                                    ' Stops scanning further positions once the inner loop has
                                    ' found the member, since the inner Exit For only leaves the
                                    ' member loop.
                                    If foundDefaultMember Then Exit For
                                    For Each mvarMember As Member In mvarPosition.Members
                                        If mvarMember.UniqueName.Equals(mvarStringDefaultMember) Then
                                            ' ArrayList.Remove drops the first element equal to
                                            ' the object; if the object is not in the list,
                                            ' nothing happens.
                                            arryRemoveNodes.Remove(mvarDimension)
                                            foundDefaultMember = True
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    Else
                        For Each mvarTreeNode1 As System.Windows.Forms.TreeNode In mvarTreeNode.Nodes
                            mvarStringDefaultMember = ""
                            If Not mvarTreeNode1.Tag Is Nothing Then
                                If mvarTreeNode1.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                    mvarHeirarchy = mvarTreeNode1.Tag
                                    mvarStringDefaultMember = mvarHeirarchy.DefaultMember
                                    If Not mvarStringDefaultMember = "" Then
                                        Dim foundDefaultMember As Boolean = False
                                        For Each mvarPosition As Position In MyFilterAxis.Positions
                                            If foundDefaultMember Then Exit For
                                            For Each mvarMember As Member In mvarPosition.Members
                                                If mvarMember.UniqueName.Equals(mvarStringDefaultMember) Then
                                                    arryRemoveNodes.Remove(mvarHeirarchy)
                                                    foundDefaultMember = True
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
            Next
            '--------------------------------------------------
            If arryRemoveNodes Is Nothing Then Exit Sub
            ' An empty list here means every candidate's default member was found on the axis, so
            ' the tree is left as it is.
            If arryRemoveNodes.Count <= 0 Then Exit Sub
            Dim mvarIndex As Integer
            ' Each node is looked up again by its tagged object rather than kept from the passes.
            ' Removing a node does not disturb this loop because the loop walks the list, not the
            ' tree. A dimension node whose hierarchy children are all removed stays in the tree
            ' with no children.
            For mvarIndex = 0 To arryRemoveNodes.Count - 1
                Dim mvarRemoveNode As TreeNode = GetNode(mynode, arryRemoveNodes(mvarIndex))
                If Not mvarRemoveNode Is Nothing Then mvarRemoveNode.Remove()
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Saves the exclusion lists and rebuilds the tree from scratch. AddDimensions reads
    ''' MyDimensions and MyHeirarchies as parallel lists, where entry i of each describes the same
    ''' excluded item. Matching is done by unique name against each QueryString's Value.
    ''' </summary>
    Public Sub InitialiseControlState(ByRef MyDimensions As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStrings, ByRef MyHeirarchies As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStrings)
        Try

            ' Image indices refer to ImageList16. Any failure while styling the buttons and icon
            ' is swallowed, so the tree is still built.
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception

        End Try

        ' The lists are stored before the disposed and design-mode checks, so they are kept even
        ' when the tree is not rebuilt.
        mvarDimensions = MyDimensions
        mvarHeirarchies = MyHeirarchies

        If Me.IsDisposed Then Exit Sub

        If Me.DesignMode Then Exit Sub
        If TreeViewDimensions.IsDisposed Then Exit Sub

        ' Clearing happens before the cube checks, so a missing or disconnected cube leaves an
        ' empty tree rather than a stale one.
        TreeViewDimensions.SelectedNode = Nothing
        TreeViewDimensions.Nodes.Clear()

        If mvarCube Is Nothing Then Exit Sub

        If Not mvarCube.Database.IsConnected Then Exit Sub


        Dim CubeNode As System.Windows.Forms.TreeNode

        TreeViewDimensions.BeginUpdate()
        ' Image index 5 marks the cube. The name is shown unless the cube has a non-empty caption
        ' that differs from the name, in which case the caption is shown.
        CubeNode = New System.Windows.Forms.TreeNode(mvarCube.Name, 5, 5)

        If ((mvarCube.Caption = "")) OrElse mvarCube.Name.Equals(mvarCube.Caption) Then
            'do nothing
        Else
            CubeNode.Text = mvarCube.Caption
        End If

        ' The cube object is kept on the root node, which InitialiseFilterMembers1 later reads as
        ' Nodes(0).
        CubeNode.Tag = mvarCube

        ' Children are added before the cube node is expanded and inserted into the tree, all
        ' between BeginUpdate and EndUpdate so the control redraws once.
        Call AddDimensions(CubeNode)

        CubeNode.Expand()

        TreeViewDimensions.Nodes.Add(CubeNode)
        TreeViewDimensions.EndUpdate()
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Created on first read with both constructor flags True and reused afterwards, so every
    ''' caller gets the same instance and never Nothing.
    ''' </summary>
    Public ReadOnly Property FilterParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
        Get
            If mvarFilterParserObjects Is Nothing Then mvarFilterParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
            Return mvarFilterParserObjects
        End Get
    End Property

    ''' <summary>
    ''' Returns String.Empty instead of Nothing when no expression has been set, and caches that
    ''' empty string in the field.
    ''' </summary>
    Public ReadOnly Property WithMemberExpression As String
        Get
            If mvarWithMemberExpression Is Nothing Then mvarWithMemberExpression = String.Empty
            Return mvarWithMemberExpression
        End Get
    End Property


#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Finds the node under the cube node whose Tag equals MyObject. It searches the same two
    ''' shapes that InitialiseFilterMembers1 collects: childless Dimension nodes, and Heirarchy
    ''' children of nodes that have children. Returns the first match, or Nothing when MyObject is
    ''' Nothing or no node matches. Hierarchies nested inside group nodes are not searched.
    ''' </summary>
    Private Function GetNode(ByVal myCubeNode As System.Windows.Forms.TreeNode, ByVal MyObject As Object) As System.Windows.Forms.TreeNode
        If MyObject Is Nothing Then Return Nothing
        For Each mvarTreeNode1 As System.Windows.Forms.TreeNode In myCubeNode.Nodes
            If Not mvarTreeNode1.Tag Is Nothing Then
                If mvarTreeNode1.GetNodeCount(False) <= 0 Then
                    If (mvarTreeNode1.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)) Then
                        If (mvarTreeNode1.Tag.Equals(MyObject)) Then
                            Return mvarTreeNode1
                        End If
                    End If
                Else
                    For Each mvarTreeNode2 As System.Windows.Forms.TreeNode In mvarTreeNode1.Nodes
                        If Not mvarTreeNode2.Tag Is Nothing Then
                            If mvarTreeNode2.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                If (mvarTreeNode2.Tag.Equals(MyObject)) Then
                                    Return mvarTreeNode2
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Parameterless overload that hides the tab headers and shows the first page. It does nothing
    ''' when the form or tree is disposed or the form is in design mode.
    ''' </summary>
    Private Sub InitialiseControlState()

        If Me.IsDisposed Then Exit Sub

        If Me.DesignMode Then Exit Sub
        If TreeViewDimensions.IsDisposed Then Exit Sub

        Me.tabMain.HideTabs = True

        Me.tabMain.SelectedPageIndex = 0

    End Sub

    ''' <summary>
    ''' Returns the text before the first dot, so "[Time].[Year]" gives "[Time]". A string without a
    ''' dot, or whose first dot is at index 0, is returned whole. AddDimensions uses this to derive
    ''' a dimension name when no paired entry exists in mvarDimensions.
    ''' </summary>
    Private Function GetDimensionNameFromUniqueName(ByVal MyUniqueName As String) As String
        Dim mvarDimension As String = MyUniqueName
        Dim mvarIndex As Integer = mvarDimension.IndexOf(".")
        If mvarIndex > 0 Then
            mvarDimension = Microsoft.VisualBasic.Left(mvarDimension, mvarIndex)
        Else
            mvarDimension = MyUniqueName
        End If
        Return mvarDimension
    End Function

    ''' <summary>
    ''' Adds one node for each cube dimension that the lists do not fully exclude. A dimension
    ''' without true hierarchies is shown unless its unique name is in mvarDimensions. A dimension
    ''' with true hierarchies is shown only while at least one of its hierarchies is not excluded.
    ''' If some hierarchies are excluded, only the rest are added here; if none are, AddHierarchies
    ''' fills the node.
    ''' </summary>
    Private Sub AddDimensions(ByVal MyCubeNode As System.Windows.Forms.TreeNode)

        ' A cube without dimensions leaves the cube node with no children.
        If mvarCube.Dimensions Is Nothing Then Exit Sub
        If mvarCube.Dimensions.Count <= 0 Then Exit Sub

        For Each MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In mvarCube.Dimensions
            If MyDimension.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.oltAnalysisServices Then
                If Not MyDimension.HierarchyGroups Is Nothing Then
                End If
            End If

            Dim mvarBlnDimensionFoundInCollection As Boolean = False

            Select Case MyDimension.HasTrueHierarchies
                Case False

                    ' Matching is by exact, case-sensitive string equality between the unique name
                    ' and each QueryString's Value.
                    If Not (mvarDimensions Is Nothing OrElse mvarDimensions.Count <= 0) Then
                        For Each mvarQueryString As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryString In mvarDimensions
                            If MyDimension.UniqueName.Equals(mvarQueryString.Value) Then
                                mvarBlnDimensionFoundInCollection = True
                                Exit For
                            End If
                        Next
                    End If

                    If Not mvarBlnDimensionFoundInCollection Then

                        Dim mvarDimensionNode As System.Windows.Forms.TreeNode
                        ' Image 8 marks a virtual dimension and image 6 marks any other.
                        If MyDimension.IsVirtual Then
                            mvarDimensionNode = New System.Windows.Forms.TreeNode(MyDimension.Name, 8, 8)
                            mvarDimensionNode.Tag = MyDimension
                        Else
                            mvarDimensionNode = New System.Windows.Forms.TreeNode(MyDimension.Name, 6, 6)
                            mvarDimensionNode.Tag = MyDimension
                        End If

                        ' The caption replaces the name only when it is non-empty and differs from
                        ' it; the same rule is applied to every node built in this method.
                        If ((MyDimension.Caption = "")) OrElse MyDimension.Name.Equals(MyDimension.Caption) Then
                            'do nothing
                        Else
                            mvarDimensionNode.Text = MyDimension.Caption
                        End If

                        MyCubeNode.Nodes.Add(mvarDimensionNode)
                    End If

                Case True

                    ' Counts the pairs of hierarchy and list entry that exclude one of this
                    ' dimension's hierarchies.
                    Dim UpshotsQueryString As Integer = 0

                    For Each UnknownHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyDimension.Heirarchies

                        If Not (mvarHeirarchies Is Nothing OrElse mvarHeirarchies.Count <= 0) Then
                            For mvarIndex As Integer = 0 To mvarHeirarchies.Count - 1

                                ' The hierarchy must be named at index i of mvarHeirarchies, and
                                ' its dimension must match entry i of mvarDimensions. When
                                ' mvarDimensions is Nothing or too short, the dimension is instead
                                ' taken from the hierarchy's unique name. Example: hierarchies
                                ' {"[Time].[Year]"} with dimensions {"[Time]"} gives a count of 1
                                ' for dimension [Time].
                                If UnknownHeirarchy.UniqueName.Equals(mvarHeirarchies(mvarIndex).Value) Then
                                    If Not mvarDimensions Is Nothing AndAlso mvarIndex <= mvarDimensions.Count - 1 Then
                                        If UnknownHeirarchy.Dimension.UniqueName.Equals(mvarDimensions(mvarIndex).Value) Then
                                            UpshotsQueryString += 1
                                        End If
                                    Else
                                        If UnknownHeirarchy.Dimension.UniqueName.Equals(GetDimensionNameFromUniqueName(mvarHeirarchies(mvarIndex).Value)) Then
                                            UpshotsQueryString += 1
                                        End If
                                    End If
                                End If

                            Next
                        End If

                    Next


                    ' Example: if [Time] has 3 hierarchies and 1 is counted, 3 > 1, so [Time] is
                    ' shown with its other 2. If all 3 are counted, [Time] is left out entirely.
                    If MyDimension.Heirarchies.Count > UpshotsQueryString Then

                        Dim mvarDimensionNode As System.Windows.Forms.TreeNode
                        If MyDimension.IsVirtual Then
                            mvarDimensionNode = New System.Windows.Forms.TreeNode(MyDimension.Name, 8, 8)
                            mvarDimensionNode.Tag = MyDimension
                        Else
                            mvarDimensionNode = New System.Windows.Forms.TreeNode(MyDimension.Name, 6, 6)
                            mvarDimensionNode.Tag = MyDimension
                        End If

                        If ((MyDimension.Caption = "")) OrElse MyDimension.Name.Equals(MyDimension.Caption) Then
                            'do nothing
                        Else
                            mvarDimensionNode.Text = MyDimension.Caption
                        End If

                        MyCubeNode.Nodes.Add(mvarDimensionNode)

                        ' With nothing counted, the whole dimension goes to AddHierarchies.
                        ' Otherwise each hierarchy is added here unless its unique name appears in
                        ' mvarHeirarchies.
                        If UpshotsQueryString > 0 Then

                            Dim blnAddHeirarchies As System.Boolean


                            For Each UnknownHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyDimension.Heirarchies

                                If Not mvarHeirarchies Is Nothing Then
                                    If mvarHeirarchies.Count > 0 Then

                                        ' Unlike the count above, this test checks only the
                                        ' hierarchy's unique name and not the paired dimension
                                        ' entry.
                                        blnAddHeirarchies = True

                                        For mvarIndex As Integer = 0 To mvarHeirarchies.Count - 1
                                            If UnknownHeirarchy.UniqueName.Equals(mvarHeirarchies(mvarIndex).Value) Then
                                                blnAddHeirarchies = False
                                            End If
                                        Next

                                        If blnAddHeirarchies Then

                                            ' Analysis Services hierarchies get icons by origin:
                                            ' 48 for attribute, 47 for user-defined and 46 for
                                            ' property. A hierarchy of any other origin is not
                                            ' added.
                                            If MyDimension.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.oltAnalysisServices Then

                                                If UnknownHeirarchy.HierarchyGroup Is Nothing Then

                                                    Select Case UnknownHeirarchy.HierarchyOrigin
                                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.oltAttributeHierarchy
                                                            Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 48, 48)
                                                            If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                                'do nothing
                                                            Else
                                                                childNode.Text = UnknownHeirarchy.Caption
                                                            End If
                                                            childNode.Tag = UnknownHeirarchy
                                                            mvarDimensionNode.Nodes.Add(childNode)
                                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.oltUserDefinedHierarchy
                                                            Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 47, 47)
                                                            If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                                'do nothing
                                                            Else
                                                                childNode.Text = UnknownHeirarchy.Caption
                                                            End If
                                                            childNode.Tag = UnknownHeirarchy
                                                            mvarDimensionNode.Nodes.Add(childNode)
                                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.oltPropertyHierarchy
                                                            Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 46, 46)
                                                            If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                                'do nothing
                                                            Else
                                                                childNode.Text = UnknownHeirarchy.Caption
                                                            End If
                                                            childNode.Tag = UnknownHeirarchy
                                                            mvarDimensionNode.Nodes.Add(childNode)
                                                    End Select
                                                Else
                                                    ' A hierarchy with a group is placed under a group
                                                    ' node for its DisplayFolder, looked up in the
                                                    ' dimension's HierarchyGroups. If that lookup
                                                    ' returns Nothing, or the dimension has no groups,
                                                    ' the hierarchy is not added.
                                                    Dim mvarHierarchyGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup = Nothing
                                                    Dim mvarblnHierarchyGroupFoundInCollection As Boolean = False
                                                    Dim mvarHierarchyGroupNode As System.Windows.Forms.TreeNode = Nothing

                                                    If Not MyDimension.HierarchyGroups Is Nothing Then
                                                        If MyDimension.HierarchyGroups.Count > 0 Then
                                                            mvarHierarchyGroup = MyDimension.HierarchyGroups(UnknownHeirarchy.DisplayFolder)
                                                            If Not mvarHierarchyGroup Is Nothing Then
                                                                If (mvarDimensionNode.GetNodeCount(False) > 0) Then
                                                                    ' The loop variable is the node declared above, so
                                                                    ' Exit For leaves it pointing at the matching group
                                                                    ' node. Otherwise a new group node with icon 0
                                                                    ' replaces it below, so hierarchies that share a
                                                                    ' folder share one group node.
                                                                    For Each mvarHierarchyGroupNode In mvarDimensionNode.Nodes
                                                                        If (Not mvarHierarchyGroupNode.Tag Is Nothing) AndAlso mvarHierarchyGroupNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup) Then
                                                                            If CType(mvarHierarchyGroupNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup).Name.Equals(UnknownHeirarchy.DisplayFolder) Then
                                                                                mvarblnHierarchyGroupFoundInCollection = True
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    Next

                                                                Else
                                                                    mvarblnHierarchyGroupFoundInCollection = False
                                                                End If
                                                                If Not mvarblnHierarchyGroupFoundInCollection Then
                                                                    mvarHierarchyGroupNode = New System.Windows.Forms.TreeNode(mvarHierarchyGroup.Name, 0, 0)
                                                                    mvarHierarchyGroupNode.Tag = mvarHierarchyGroup
                                                                    mvarDimensionNode.Nodes.Add(mvarHierarchyGroupNode)
                                                                End If
                                                                ' By this point the group node is set, either found
                                                                ' in the loop or newly created.
                                                                If Not mvarHierarchyGroupNode Is Nothing Then
                                                                    Select Case UnknownHeirarchy.HierarchyOrigin
                                                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.oltAttributeHierarchy
                                                                            Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 48, 48)
                                                                            If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                                                'do nothing
                                                                            Else
                                                                                childNode.Text = UnknownHeirarchy.Caption
                                                                            End If
                                                                            childNode.Tag = UnknownHeirarchy
                                                                            mvarHierarchyGroupNode.Nodes.Add(childNode)
                                                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.oltUserDefinedHierarchy
                                                                            Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 47, 47)
                                                                            If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                                                'do nothing
                                                                            Else
                                                                                childNode.Text = UnknownHeirarchy.Caption
                                                                            End If
                                                                            childNode.Tag = UnknownHeirarchy
                                                                            mvarHierarchyGroupNode.Nodes.Add(childNode)
                                                                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyOriginEnum.oltPropertyHierarchy
                                                                            Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 46, 46)
                                                                            If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                                                'do nothing
                                                                            Else
                                                                                childNode.Text = UnknownHeirarchy.Caption
                                                                            End If
                                                                            childNode.Tag = UnknownHeirarchy
                                                                            mvarHierarchyGroupNode.Nodes.Add(childNode)
                                                                    End Select

                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Hierarchies from other server types use icon 11
                                                ' and are added directly under the dimension,
                                                ' without grouping or origin checks.
                                                Dim childNode As New System.Windows.Forms.TreeNode(UnknownHeirarchy.Name, 11, 11)
                                                If ((UnknownHeirarchy.Caption = "")) OrElse UnknownHeirarchy.Name.Equals(UnknownHeirarchy.Caption) Then
                                                    'do nothing
                                                Else
                                                    childNode.Text = UnknownHeirarchy.Caption
                                                End If
                                                childNode.Tag = UnknownHeirarchy
                                                mvarDimensionNode.Nodes.Add(childNode)
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        Else
                            ' Delegates to AddHierarchies when none of this dimension's
                            ' hierarchies are excluded.
                            AddHierarchies(mvarDimensionNode)
                        End If

                    End If
            End Select
        Next
    End Sub

#End Region

End Class
End Namespace
