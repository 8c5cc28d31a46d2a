' Shows one cube as a tree of its dimensions, with hierarchies or hierarchy groups beneath them,
' and lets the user pick a dimension or a hierarchy. The constructor stores the cube and attaches
' a tooltip to the tree. InitialiseControlState must be called next to set captions and build the
' tree; it builds nothing when the cube is Nothing or its database is not connected. Mouse-down
' hit-tests the tree, records the clicked node and enables OK only for pickable tags, while
' mouse-move shows that tag's ShortTooltip. OK and Cancel set DialogOk and hide the form, after
' which the caller reads DialogOk and Heirarchy.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupCubeDimensions
    Private mvarCube As Cube
    Private mvarArrayList As ArrayList
    Private mvarMembersTooltip As GarroTix.Common.Tooltips
    ''' <summary>
    ''' Node picked by the last mouse-down whose Tag was not Nothing; every mouse-down clears it
    ''' first, and the Heirarchy property reads it.
    ''' </summary>
    Private mvarSelectedNode As TreeNode
    ''' <summary>
    ''' Stays False until OK is clicked, and Cancel sets it back to False.
    ''' </summary>
    Private mvarDialogOk As Boolean
    Private mvarHeirarchy As Heirarchy

    Public Sub New(ByRef MyCube As Cube)
        ' This call is required by the designer.
        InitializeComponent()
        mvarCube = MyCube
        mvarSelectedNode = Nothing
        mvarHeirarchy = Nothing
        ' Needs the tree's window handle, so it must come after InitializeComponent has created
        ' TreeViewControl; reading Handle forces the handle to be created.
        mvarMembersTooltip = New GarroTix.Common.Tooltips(TreeViewControl.Handle.ToInt32, "", False)
        Me.KeyPreview = True
    End Sub

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            ' Nothing when no node was clicked or the click landed off a label.
            If mvarSelectedNode Is Nothing Then Return Nothing
            If mvarSelectedNode.Tag Is Nothing Then Return Nothing

            ' Select Case True idiom: the first Case whose test is True wins, and GetType Is
            ' matches the exact type only.
            Const CUBE_EXCLUDED As Boolean = True
            Select Case CUBE_EXCLUDED
                Case mvarSelectedNode.Tag.GetType Is GetType(Dimension)
                    ' A dimension stands for its first hierarchy; a Cube or HierarchyGroup tag
                    ' falls to Case Else and yields Nothing.
                    Return DirectCast(mvarSelectedNode.Tag, Dimension).Heirarchies(0)
                Case mvarSelectedNode.Tag.GetType Is GetType(Heirarchy)
                    Return DirectCast(mvarSelectedNode.Tag, Heirarchy)
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    Public Sub InitialiseControlState()
        ' Any failure setting texts, images or icon is swallowed, so the tree is still built.
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_POPUP_CUBE_DIMENSIONS_CAPTION
        Catch ex As System.Exception
        End Try
        If mvarCube Is Nothing Then Exit Sub
        If Not mvarCube.Database.IsConnected Then Exit Sub

        'set treeview images
        TreeViewControl.ImageList = ImageList16Olap

        ' Suppresses redraw while nodes are added; EndUpdate repaints once.
        TreeViewControl.BeginUpdate()

        Dim myCubeNode As TreeNode
        myCubeNode = New TreeNode(mvarCube.Name, 5, 5)
        myCubeNode.Tag = mvarCube
        AddDimensions(myCubeNode)
        ' Expanded before it is added, so the dimensions show as soon as the tree appears.
        myCubeNode.Expand()
        TreeViewControl.Nodes.Add(myCubeNode)

        TreeViewControl.EndUpdate()
    End Sub

    Private Sub AddDimensions(ByVal MyCubeNode As TreeNode)
        If mvarCube.Dimensions Is Nothing Then Exit Sub
        If mvarCube.Dimensions.Count <= 0 Then Exit Sub

        Dim myDimension As Dimension
        Dim myDimensionNode As TreeNode
        ' The standard, time and measure checks are separate Ifs, not an If/ElseIf chain, so a
        ' dimension flagged two ways gets two nodes.
        For Each myDimension In mvarCube.Dimensions
            If myDimension.IsStandardDimension Then
                If myDimension.IsVirtual Then
                    myDimensionNode = New TreeNode(myDimension.Name, 8, 8)
                    myDimensionNode.Tag = myDimension
                Else
                    myDimensionNode = New TreeNode(myDimension.Name, 6, 6)
                    myDimensionNode.Tag = myDimension
                End If
                MyCubeNode.Nodes.Add(myDimensionNode)

                ' A 2000 server gets a flat hierarchy list and a 2005 server gets hierarchy
                ' groups; any other server type leaves the dimension node without children.
                Select Case myDimension.ServerType
                    Case OlapServerType.MSOLAPServer_2000
                        If myDimension.Heirarchies.Count > 0 Then AddHierarchies(myDimensionNode)
                    Case OlapServerType.MSOLAPServer_2005
                        If myDimension.Heirarchies.Count > 0 Then AddHierarchyGroups(myDimensionNode)
                End Select
            End If

            If myDimension.IsTimeDimension Then
                myDimensionNode = New TreeNode(myDimension.Name, 9, 9)
                myDimensionNode.Tag = myDimension
                MyCubeNode.Nodes.Add(myDimensionNode)

                Select Case myDimension.ServerType
                    Case OlapServerType.MSOLAPServer_2000
                        If myDimension.Heirarchies.Count > 0 Then AddHierarchies(myDimensionNode)
                    Case OlapServerType.MSOLAPServer_2005
                        If myDimension.Heirarchies.Count > 0 Then AddHierarchyGroups(myDimensionNode)
                End Select
            End If

            ' Measure dimensions get a node with no children.
            If myDimension.IsMeasureDimension Then
                myDimensionNode = New TreeNode(myDimension.Name, 10, 10)
                myDimensionNode.Tag = myDimension
                MyCubeNode.Nodes.Add(myDimensionNode)
            End If
        Next
    End Sub

#Region " Add sub-structures "
    Private Sub AddHierarchies(ByVal DimensionNode As TreeNode)
        Dim myDimension As Dimension
        ' Relies on the caller having set the node's Tag to a Dimension.
        myDimension = DimensionNode.Tag
        ' Without true hierarchies the node stays a leaf, which is also the case where mouse-down
        ' enables OK for the dimension itself.
        If Not myDimension.HasTrueHierarchies Then Exit Sub

        Dim myHeirarchy As Heirarchy
        Dim myHeirarchyNode As TreeNode

        For Each myHeirarchy In myDimension.Heirarchies

            myHeirarchyNode = New TreeNode(myHeirarchy.Name, 11, 11)
            myHeirarchyNode.Tag = myHeirarchy
            DimensionNode.Nodes.Add(myHeirarchyNode)
        Next
    End Sub

    Private Sub AddHierarchyGroups(ByVal DimensionNode As TreeNode)
        Dim myDimension As Dimension
        myDimension = DimensionNode.Tag

        ' Any exception is swallowed, keeping whatever nodes were added before it.
        Try
            Dim myHierarchy As Heirarchy
            'hierarchies in group
            If Not myDimension.HierarchyGroups Is Nothing AndAlso myDimension.HierarchyGroups.Count > 0 Then
                'add each heirarchey group
                Dim myHierarchyGroup As HierarchyGroup
                Dim myHierarchyGroupNode As TreeNode
                ' Group nodes are tagged with a HierarchyGroup, which mouse-down has no case for,
                ' so picking a group leaves OK disabled.
                For Each myHierarchyGroup In myDimension.HierarchyGroups
                    myHierarchyGroupNode = New TreeNode(myHierarchyGroup.Name, 0, 0)
                    myHierarchyGroupNode.Tag = myHierarchyGroup
                    DimensionNode.Nodes.Add(myHierarchyGroupNode)

                    'add hierarchies to heirarchies group
                    Dim myOK As Boolean
                    Dim myHierarchyNode As TreeNode
                    If Not myHierarchyGroup.Hierarchies Is Nothing AndAlso myHierarchyGroup.Hierarchies.Count > 0 Then
                        For Each myHierarchy In myHierarchyGroup.Hierarchies
                            ' A hierarchy is listed under a group only when its DisplayFolder
                            ' equals the group name; others in the group get no node. A Nothing
                            ' DisplayFolder matches no group.
                            myOK = String.Equals(myHierarchy.DisplayFolder, myHierarchyGroup.Name)
                            If myOK Then
                                ' Only Attribute, ParentChild and User origins get a node, each
                                ' with its own icon; other origins are dropped.
                                Select Case myHierarchy.HierarchyOrigin
                                    Case HierarchyOriginEnum.Attribute
                                        myHierarchyNode = New TreeNode(myHierarchy.Name, 48, 48)
                                        myHierarchyNode.Tag = myHierarchy
                                        myHierarchyGroupNode.Nodes.Add(myHierarchyNode)
                                    Case HierarchyOriginEnum.ParentChild
                                        myHierarchyNode = New TreeNode(myHierarchy.Name, 47, 47)
                                        myHierarchyNode.Tag = myHierarchy
                                        myHierarchyGroupNode.Nodes.Add(myHierarchyNode)
                                    Case HierarchyOriginEnum.User
                                        myHierarchyNode = New TreeNode(myHierarchy.Name, 46, 46)
                                        myHierarchyNode.Tag = myHierarchy
                                        myHierarchyGroupNode.Nodes.Add(myHierarchyNode)
                                End Select
                            End If
                        Next 'HierarchyGroup.Hierarchies
                    End If
                Next ' Dimension.HierarchyGroups
            End If
            'hierarchies NOT in group
            For Each myHierarchy In myDimension.Heirarchies
                ' Hierarchies that belong to a group are skipped here because the loop above
                ' handles them.
                If myHierarchy.HierarchyGroup Is Nothing Then
                    Select Case myHierarchy.HierarchyOrigin
                        Case HierarchyOriginEnum.Attribute
                            Dim myHierarchyNode As TreeNode
                            myHierarchyNode = New TreeNode(myHierarchy.Name, 48, 48)
                            myHierarchyNode.Tag = myHierarchy
                            DimensionNode.Nodes.Add(myHierarchyNode)
                        Case HierarchyOriginEnum.ParentChild
                            Dim myHierarchyNode As TreeNode
                            myHierarchyNode = New TreeNode(myHierarchy.Name, 47, 47)
                            myHierarchyNode.Tag = myHierarchy
                            DimensionNode.Nodes.Add(myHierarchyNode)
                        Case HierarchyOriginEnum.User
                            Dim myHierarchyNode As TreeNode
                            myHierarchyNode = New TreeNode(myHierarchy.Name, 46, 46)
                            myHierarchyNode.Tag = myHierarchy
                            DimensionNode.Nodes.Add(myHierarchyNode)
                    End Select
                End If
            Next 'Hierarchies Not in group
        Catch ex As Exception
        Finally

        End Try
    End Sub
#End Region

#Region " Hittest from mouse coordinates "
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        ' GetNodeAt matches anywhere on a node's row, including the indent and icon area.
        Dim myNode As TreeNode = TreeViewControl.GetNodeAt(x, y)
        If Not myNode Is Nothing Then
            ' point in client coordinates.
            Dim myPoint As Point = New Point
            myPoint.X = x
            myPoint.Y = y
            Dim myRectangle As Rectangle = myNode.Bounds
            ' Bounds covers only the label, so a click on the icon or on blank space to the right
            ' of a row returns Nothing.
            If (myRectangle.Contains(myPoint)) Then Return myNode
        End If
        Return Nothing
    End Function
#End Region

#Region " Treeview Messages "
    Private Sub TreeViewControl_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown

        ' Clears the old selection and disables OK before the hit test, so a click that misses
        ' every label leaves nothing picked and OK off.
        TreeViewControl.SelectedNode = Nothing
        If Not mvarSelectedNode Is Nothing Then
            ' Restores the tree's default colours on the node that was picked before.
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        ButtonOk.Enabled = False

        Dim myTreeNodeSelected As TreeNode = NodeHitTest(e.X, e.Y)

        If myTreeNodeSelected Is Nothing Then Exit Sub
        If myTreeNodeSelected.Tag Is Nothing Then Exit Sub

        TreeViewControl.SelectedNode = myTreeNodeSelected
        mvarSelectedNode = myTreeNodeSelected

        Const CUBE_EXCLUDED As Boolean = True
        Select Case CUBE_EXCLUDED
            ' Clicking the cube keeps it as the selected node, but OK stays disabled.
            Case myTreeNodeSelected.Tag.GetType Is GetType(Cube)
                'exclude cube object
            Case myTreeNodeSelected.Tag.GetType Is GetType(Dimension)
                Dim myDimension As Dimension = myTreeNodeSelected.Tag
                ' A dimension is pickable only when it has no true hierarchies. For example, a
                ' 2000 dimension with true hierarchies has child nodes, so OK stays off until one
                ' of those hierarchies is clicked.
                ButtonOk.Enabled = Not myDimension.HasTrueHierarchies
            Case myTreeNodeSelected.Tag.GetType Is GetType(Heirarchy)
                ButtonOk.Enabled = True
        End Select
    End Sub

    Private Sub TreeViewControl_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove

        Dim myTooltipString As String
        myTooltipString = String.Empty
        Dim myTreeNodeSelected As TreeNode = NodeHitTest(e.X, e.Y)

        If myTreeNodeSelected Is Nothing Then
            ' The tooltip is cleared when the pointer is off every label or over an untagged node.
            mvarMembersTooltip.ToolTipText = String.Empty
        ElseIf myTreeNodeSelected.Tag Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        Else
            'try to get members tooltip

            Const CUBE_EXCLUDED As Boolean = True
            Try
                Select Case CUBE_EXCLUDED
                    ' Cube, dimension and hierarchy tags supply their ShortTooltip; a
                    ' HierarchyGroup tag matches no case and leaves the text empty.
                    Case myTreeNodeSelected.Tag.GetType Is GetType(Cube)
                        myTooltipString = DirectCast(myTreeNodeSelected.Tag, Cube).ShortTooltip
                    Case myTreeNodeSelected.Tag.GetType Is GetType(Dimension)
                        myTooltipString = DirectCast(myTreeNodeSelected.Tag, Dimension).ShortTooltip
                    Case myTreeNodeSelected.Tag.GetType Is GetType(Heirarchy)
                        myTooltipString = DirectCast(myTreeNodeSelected.Tag, Heirarchy).ShortTooltip
                End Select
            Catch ex As Exception
                ' An exception while reading a tooltip shows no tooltip rather than failing the
                ' mouse-move.
                myTooltipString = String.Empty
            End Try
            ' The text is assigned only when it changes, so moving within one label does not reset
            ' the tooltip on every mouse event.
            If myTooltipString <> mvarMembersTooltip.ToolTipText Then mvarMembersTooltip.ToolTipText = myTooltipString
        End If
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        mvarDialogOk = True
        ' Hide, not Close, so the caller can still read DialogOk and Heirarchy from the form.
        Me.Hide()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' The selected node is kept, so Heirarchy may still return a value; DialogOk is what marks
        ' the choice as cancelled.
        mvarDialogOk = False
        Me.Hide()
    End Sub
#End Region

End Class
End Namespace
