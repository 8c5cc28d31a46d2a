' Shows a docked tree of query functions taken from a QueryClient, with one root listing groups by
' type and one listing the A-Z groups, each group holding its functions as leaves. Every node
' keeps its source object in Tag, and the mouse handlers read it back from there. A hit test finds
' the node under the cursor, which the handlers use to select it and to show the group or function
' tooltip. Dragging a function leaf starts a copy drag that carries the QueryFunction.
Option Strict On

Imports GarroTix.Common

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction

Namespace GarroTix.CubePlayer.Viewer

Public Class DockContentFunctionExplorer
    Inherits GarroTix.DockingManager.DockContent

#Region " Control Variables "
    Private mvarQueryClient As QueryClient
    Private mvarTooltip As Common.Tooltips
#End Region

#Region " Constructors "
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The tooltip is bound to the tree view's window handle, so it can only be created after
        ' InitializeComponent has built tvFunctions.
        mvarTooltip = New Common.Tooltips(Me.tvFunctions.Handle.ToInt32, "", False)
        ' The client must exist before InitialiseControlState runs, because that method returns
        ' without adding any nodes while mvarQueryClient is Nothing.
        mvarQueryClient = New QueryClient
        ' Add any initialization after the InitializeComponent() call.
        InitialiseControlState()
        ToolStripGeneral.Visible = False
        ' The page index is zero-based, so this selects the second tab page.
        Me.tabMain.SelectedPageIndex = 1
    End Sub
#End Region

#Region " Initialisaiton/Setup "
    Friend Sub InitialiseControlState()

        ' The tree is cleared before the early returns, so calling this again with no groups
        ' leaves an empty tree rather than stale nodes.
        Me.tvFunctions.SelectedNode = Nothing
        Me.tvFunctions.Nodes.Clear()
        Dim QueryFunctionGroup As QueryFunctionGroup
        Dim QueryFunctionGroupNode As TreeNode

        If mvarQueryClient Is Nothing Then Return
        If mvarQueryClient.QueryFunctionGroups Is Nothing Then Return
        If mvarQueryClient.QueryFunctionGroups.Count <= 0 Then Return

        ' Image index 0 is used for roots and groups and 53 for functions, both taken from this
        ' shared list.
        Me.tvFunctions.ImageList = FormMain.MainForm.ImageList16

        Me.tvFunctions.BeginUpdate()

        ' Both roots are tagged with the client, which matches neither tooltip case, so hovering a
        ' root shows no tip.
        Dim ListNode As TreeNode = New TreeNode("Type", 0, 0)
        ListNode.Tag = mvarQueryClient

        Dim AZFunctionsNode As TreeNode = New TreeNode("A-Z", 0, 0)
        AZFunctionsNode.Tag = mvarQueryClient

        For Each QueryFunctionGroup In mvarQueryClient.QueryFunctionGroups
            QueryFunctionGroupNode = New TreeNode(QueryFunctionGroup.DisplayName, 0, 0)
            QueryFunctionGroupNode.Tag = QueryFunctionGroup

            ListNode.Nodes.Add(QueryFunctionGroupNode)
            Call AddQueryFunction(QueryFunctionGroup, QueryFunctionGroupNode)
        Next
        For Each QueryFunctionGroup In mvarQueryClient.AZFunctionGroups
            QueryFunctionGroupNode = New TreeNode(QueryFunctionGroup.DisplayName, 0, 0)
            QueryFunctionGroupNode.Tag = QueryFunctionGroup

            AZFunctionsNode.Nodes.Add(QueryFunctionGroupNode)
            Call AddQueryFunction(QueryFunctionGroup, QueryFunctionGroupNode)
        Next


        ' The roots are attached only after they are filled, and all of it happens between
        ' BeginUpdate and EndUpdate, so the tree redraws once.
        Me.tvFunctions.Nodes.Add(ListNode)
        Me.tvFunctions.Nodes.Add(AZFunctionsNode)


        Me.tvFunctions.EndUpdate()


    End Sub

    Private Sub AddQueryFunction(ByVal MyQueryFunctionGroup As QueryFunctionGroup, ByVal MyQueryFunctionGroupNode As TreeNode)

        ' A group with no functions still keeps its node; it simply gets no children.
        If MyQueryFunctionGroup Is Nothing Then Return
        If MyQueryFunctionGroup.QueryFunctions Is Nothing Then Return
        If MyQueryFunctionGroup.QueryFunctions.Count <= 0 Then Return

        Dim MyNode As TreeNode
        Dim QueryFunction As QueryFunction
        For Each QueryFunction In MyQueryFunctionGroup.QueryFunctions
            MyNode = New TreeNode(QueryFunction.DisplayName, 53, 53)
            MyNode.Tag = QueryFunction
            MyQueryFunctionGroupNode.Nodes.Add(MyNode)
        Next

    End Sub
#End Region

#Region " Node Hit tests"
    ''' <summary>
    ''' Finds the node at the point and then also requires the point to lie inside that node's
    ''' Bounds. For example, a point at x=5 beside a label whose bounds start at x=20 returns
    ''' Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Int32, ByVal y As Int32, ByRef MyTreeView As TreeView) As TreeNode
        Dim MyNode As TreeNode = MyTreeView.GetNodeAt(x, y)
        If Not MyNode Is Nothing Then
            Dim MyPoint As Point = Nothing
            MyPoint.X = x
            MyPoint.Y = y
            Dim MyRectangle As Rectangle = MyNode.Bounds
            If MyRectangle.Contains(MyPoint) Then
                Return MyNode
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region " Public Properties "
    Public ReadOnly Property QueryClient() As QueryClient
        Get
            Return mvarQueryClient
        End Get
    End Property
#End Region

#Region " Control Event Handlers "
    Private Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvFunctions.MouseDown

        'Selects the node before the drag/drop
        Me.tvFunctions.SelectedNode = Nothing
        Dim MyNode As TreeNode = Me.NodeHitTest(e.X, e.Y, Me.tvFunctions)
        If MyNode Is Nothing Then Return
        If MyNode.Tag Is Nothing Then Return
        Me.tvFunctions.SelectedNode = MyNode

    End Sub

    Private Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvFunctions.MouseMove

        Dim MyTooltip As String = ""

        ' Blanking the text when tips are switched off hides any tip that was shown earlier.
        If FormMain.MainForm.ShowToolTip = False Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim MyNode As TreeNode = Me.NodeHitTest(e.X, e.Y, Me.tvFunctions)
        If MyNode Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        If MyNode.Tag Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        ' Each case compares Switch (True) with an exact type test, so subclasses never match and
        ' any other tag leaves the tip empty.
        Dim Switch As Boolean = True
        Select Case True
            Case Switch = (MyNode.Tag.GetType Is GetType(QueryFunctionGroup))
                MyTooltip = CType(MyNode.Tag, QueryFunctionGroup).ShortTooltip
            Case Switch = (MyNode.Tag.GetType Is GetType(QueryFunction))
                MyTooltip = CType(MyNode.Tag, QueryFunction).ShortTooltip
        End Select

        ' Mouse moves within the same node produce the same text, so the tooltip is only
        ' reassigned when it changes.
        If MyTooltip = mvarTooltip.ToolTipText Then Return

        mvarTooltip.ToolTipText = MyTooltip

        Exit Sub
    End Sub

    Private Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvFunctions.ItemDrag
        ' Only left-button drags of function leaves start a drag; group and root nodes are
        ' ignored.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        If e.Item.GetType IsNot GetType(TreeNode) Then Return

        Dim MyNode As TreeNode = CType(e.Item, TreeNode)
        If MyNode Is Nothing Then Return
        If MyNode.Tag Is Nothing Then Return
        If MyNode.Tag.GetType IsNot GetType(QueryFunction) Then Return

        Dim MyDataObject As DataObject = New DataObject
        Dim MyDragDropEffects As DragDropEffects = DragDropEffects.Copy
        ' The data is keyed by the tag's runtime type, so a drop target has to request the
        ' QueryFunction type to read it.
        MyDataObject.SetData(MyNode.Tag.GetType, MyNode.Tag)
        Me.tvFunctions.DoDragDrop(MyDataObject, MyDragDropEffects)

    End Sub
#End Region

End Class
End Namespace
