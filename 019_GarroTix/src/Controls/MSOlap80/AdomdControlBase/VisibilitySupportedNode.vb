Namespace Controls.MSOlap80.AdomdControlBase

''' <summary>
''' A tree node whose children can be hidden and shown again in their original order. Nodes holds
''' the visible children, and AllNodes keeps every child added through AddNode.
''' </summary>
Public Class VisibilitySupportedNode
    Inherits System.Windows.Forms.TreeNode

    Dim mvarAllNodes As List(Of System.Windows.Forms.TreeNode)
    ''' <summary>
    ''' Set when this node hides itself, because its Parent is Nothing once it is removed. It is
    ''' needed to show the node again.
    ''' </summary>
    Dim mvarParentNode As VisibilitySupportedNode

    Public Sub New(ByVal Text As String)
        MyBase.new(Text)
        Me.mvarAllNodes = New List(Of System.Windows.Forms.TreeNode)
    End Sub

    Public Sub New(ByVal Text As String, ByVal ImageIndex As Integer, ByVal SelectedImageIndex As Integer)
        MyBase.new(Text, ImageIndex, SelectedImageIndex)
        Me.mvarAllNodes = New List(Of System.Windows.Forms.TreeNode)
    End Sub

    ''' <summary>Adds the specified Node as a child Node of this Node, adding it to both the <see cref="Nodes"/> collection and the related <see cref="AllNodes" /> collection</summary>
    ''' <param name="Node">The Node to be added to this Node</param>
    Public Sub AddNode(ByVal Node As System.Windows.Forms.TreeNode)
        Me.Nodes.Add(Node)
        Me.AllNodes.Add(Node)
    End Sub

    ''' <summary>The <see cref="List(Of TreeNode)"/> collection housing all Nodes added to this Node, whether added via the regular <see cref="System.Windows.Forms.TreeNodeCollection.Add"/> method or via the custom <see cref="AddNode"/> method</summary>    
    Public ReadOnly Property AllNodes() As List(Of System.Windows.Forms.TreeNode)
        Get
            Return Me.mvarAllNodes
        End Get
    End Property

    ''' <summary>Allows the visibility of a child Node to be set, which will add/remove it from the <see cref="System.Windows.Forms.TreeNodeCollection">ChildNodes</see> collection of this Node</summary>
    ''' <param name="Node">The Node whose visibility status will be set</param>
    ''' <param name="IsVisible">Indicates the visibility status of the Node</param>
    Public Sub SetNodeVisibility(ByVal Node As System.Windows.Forms.TreeNode, ByVal IsVisible As Boolean)
        If IsVisible = True Then
            If Not Me.Nodes.Contains(Node) Then
                ' Insert before the next later sibling that is visible. With AllNodes A, B, C and
                ' only C shown, showing A puts it at C's index, giving A, C. A node not in
                ' AllNodes gives -1 and lands before the first visible child.
                Dim intMaxIndex As Integer = Me.mvarAllNodes.IndexOf(Node)
                Dim blnIsAdded As Boolean = False
                For intIndex As Integer = intMaxIndex + 1 To Me.mvarAllNodes.Count - 1
                    If Me.Nodes.Contains(Me.mvarAllNodes(intIndex)) Then
                        Nodes.Insert(Me.Nodes.IndexOf(Me.mvarAllNodes(intIndex)), Node)
                        blnIsAdded = True
                        Exit For
                    End If
                Next
                If Not blnIsAdded Then
                    Me.Nodes.Add(Node)
                End If
                ' Showing the first child makes an emptied node visible again in its remembered
                ' parent. A node that was never hidden has no remembered parent, so the cascade
                ' stops here.
                If Nodes.Count = 1 Then
                    If TypeOf Me.mvarParentNode Is VisibilitySupportedNode Then
                        Me.mvarParentNode.SetNodeVisibility(Me, IsVisible)
                    End If
                End If
            End If
        Else
            If Me.Nodes.Contains(Node) Then
                Me.Nodes.Remove(Node)
                ' Hiding the last child hides this node too, cascading up while parents are
                ' VisibilitySupportedNode.
                If Me.Nodes.Count = 0 Then
                    If TypeOf Me.Parent Is VisibilitySupportedNode Then
                        Me.mvarParentNode = CType(Me.Parent, VisibilitySupportedNode)
                        CType(Me.Parent, VisibilitySupportedNode).SetNodeVisibility(Me, IsVisible)
                    End If
                End If
            End If
        End If
    End Sub

End Class

End Namespace
