' A Windows Forms tree keeps its own list of selected nodes beside the base control's single
' selection, and paints each listed node in the system highlight colours. OnMouseDown edits that
' list when a node is left-clicked and multi-selection is on. Ctrl toggles a node, Shift selects
' an inclusive sibling range from an anchor node, and a plain click replaces the list.
' MarkSelected and ClearSelectedNodes keep the list and the colours in step. OnAfterSelect always
' records SelNode, and with NoMultiSelection it mirrors the base selection as a one-node list.
Imports System.ComponentModel
Namespace Controls.MSOlap80.AdomdControlBase

    ''' <summary>
    ''' How a TreeView selects more than one node: not at all, with Ctrl-click, or with Ctrl-click
    ''' and Shift-click (a run of sibling nodes).
    ''' </summary>
    Public Enum TreeViewMultiSelectEnum
        NoMultiSelection
        Ctrl_MultiSelection
        Ctrl_Shift_MultiSelection
    End Enum

Partial Public Class BaseHeaderTree

    ''' <summary>
    ''' The tree of BaseHeaderTree (nested, so that the designer's "New TreeView" finds it and the
    ''' namespace keeps no second TreeView beside the Windows Forms one): a Windows Forms tree that can keep several selected nodes
    ''' (SelectedNodes, drawn highlighted), remembers the last node clicked (SelNode) and shows
    ''' TooltipText as its tool tip.
    ''' </summary>
    Public Class TreeView
        Inherits System.Windows.Forms.TreeView

        Private mvarAllowMultiCheck As Boolean
        Private mvarAllowRubberbandSelect As Boolean
        Private mvarMultiSelect As TreeViewMultiSelectEnum = TreeViewMultiSelectEnum.NoMultiSelection
        Private mvarSelNode As TreeNode
        ''' <summary>
        ''' Anchor of a Shift range. Ctrl and plain clicks move it, Shift-clicks do not, so
        ''' successive Shift-clicks all measure from the same node.
        ''' </summary>
        Private mvarSelNodeInt As TreeNode
        Private mvarTooltipText As String = ""
        ''' <summary>
        ''' SelectedNodes hands out this list itself, so a caller that edits it directly changes the
        ''' selection without any colour change.
        ''' </summary>
        Private ReadOnly mvarSelectedNodes As New List(Of TreeNode)
        Private ReadOnly mvarToolTip As New ToolTip()

        <Category("Behavior"), DefaultValue(False)> _
        Public Property AllowMultiCheck() As Boolean
            Get
                Return mvarAllowMultiCheck
            End Get
            Set(ByVal Value As Boolean)
                mvarAllowMultiCheck = Value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(False)> _
        Public Property AllowRubberbandSelect() As Boolean
            Get
                Return mvarAllowRubberbandSelect
            End Get
            Set(ByVal Value As Boolean)
                mvarAllowRubberbandSelect = Value
            End Set
        End Property

        <Category("Behavior")> _
        Public Property MultiSelect() As TreeViewMultiSelectEnum
            Get
                Return mvarMultiSelect
            End Get
            Set(ByVal Value As TreeViewMultiSelectEnum)
                mvarMultiSelect = Value
                ' Only a switch to NoMultiSelection clears the list and colours; switching between
                ' the two multi modes keeps the current selection.
                If Value = TreeViewMultiSelectEnum.NoMultiSelection Then ClearSelectedNodes()
            End Set
        End Property

        ''' <summary>
        ''' The node last clicked or selected.
        ''' </summary>
        <Browsable(False)> _
        Public Property SelNode() As TreeNode
            Get
                Return mvarSelNode
            End Get
            Set(ByVal Value As TreeNode)
                mvarSelNode = Value
            End Set
        End Property

        ''' <summary>
        ''' The first node of a Shift-click run.
        ''' </summary>
        <Browsable(False)> _
        Public Property SelNodeInt() As TreeNode
            Get
                Return mvarSelNodeInt
            End Get
            Set(ByVal Value As TreeNode)
                mvarSelNodeInt = Value
            End Set
        End Property

        <Category("Appearance"), DefaultValue("")> _
        Public Property TooltipText() As String
            Get
                Return mvarTooltipText
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as "", so the getter never returns Nothing, and the tool tip
                ' text is replaced on every set.
                mvarTooltipText = If(Value, "")
                mvarToolTip.SetToolTip(Me, mvarTooltipText)
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SelectedNodes() As List(Of TreeNode)
            Get
                Return mvarSelectedNodes
            End Get
        End Property

        Public Sub ClearSelectedNodes()
            ' Colours go back to the control's current BackColor and ForeColor, not to any colour
            ' a node had before it was selected.
            For Each node As TreeNode In mvarSelectedNodes
                node.BackColor = BackColor
                node.ForeColor = ForeColor
            Next
            mvarSelectedNodes.Clear()
        End Sub

        Private Sub MarkSelected(ByVal MyNode As TreeNode)
            ' Nothing and already-listed nodes are ignored, so a node is never added twice.
            If MyNode Is Nothing OrElse mvarSelectedNodes.Contains(MyNode) Then Exit Sub
            mvarSelectedNodes.Add(MyNode)
            MyNode.BackColor = SystemColors.Highlight
            MyNode.ForeColor = SystemColors.HighlightText
        End Sub

        ''' <summary>
        ''' Ctrl-click adds or removes a node, Shift-click selects the sibling run from SelNodeInt,
        ''' a plain click selects one node.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Dim node As TreeNode = GetNodeAt(e.X, e.Y)
            ' Right clicks, clicks on empty space and NoMultiSelection mode skip the list logic;
            ' SelNode is still updated whenever a node was hit.
            If Not node Is Nothing AndAlso e.Button = MouseButtons.Left AndAlso mvarMultiSelect <> TreeViewMultiSelectEnum.NoMultiSelection Then
                Dim keys As Keys = Control.ModifierKeys
                ' Ctrl is tested first, so Ctrl+Shift toggles like Ctrl. In Ctrl_MultiSelection
                ' mode a Shift-click fails the next test and acts as a plain click.
                If (keys And Keys.Control) = Keys.Control Then
                    If mvarSelectedNodes.Contains(node) Then
                        mvarSelectedNodes.Remove(node)
                        node.BackColor = BackColor
                        node.ForeColor = ForeColor
                    Else
                        MarkSelected(node)
                    End If
                    mvarSelNodeInt = node
                ElseIf (keys And Keys.Shift) = Keys.Shift AndAlso mvarMultiSelect = TreeViewMultiSelectEnum.Ctrl_Shift_MultiSelection _
                        AndAlso Not mvarSelNodeInt Is Nothing AndAlso mvarSelNodeInt.Parent Is node.Parent Then
                    ' The range applies only when the anchor and the clicked node share a parent
                    ' (both root nodes when Parent is Nothing). Example: anchor Index 5 and a
                    ' click on Index 2 give first 2 and last 5, so nodes 2, 3, 4 and 5 are marked.
                    ClearSelectedNodes()
                    Dim first As Integer = System.Math.Min(mvarSelNodeInt.Index, node.Index)
                    Dim last As Integer = System.Math.Max(mvarSelNodeInt.Index, node.Index)
                    Dim siblings As TreeNodeCollection = If(node.Parent Is Nothing, Nodes, node.Parent.Nodes)
                    For index As Integer = first To last
                        MarkSelected(siblings(index))
                    Next
                Else
                    ClearSelectedNodes()
                    MarkSelected(node)
                    mvarSelNodeInt = node
                End If
            End If
            If Not node Is Nothing Then mvarSelNode = node
            ' The base call comes last, so MouseDown handlers already see the updated list and
            ' SelNode.
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            mvarSelNode = e.Node
            If mvarMultiSelect = TreeViewMultiSelectEnum.NoMultiSelection Then
                ' In the multi modes selection by keyboard or code leaves the list unchanged; only
                ' mouse clicks edit it there.
                mvarSelectedNodes.Clear()
                If Not e.Node Is Nothing Then mvarSelectedNodes.Add(e.Node)
            End If
            MyBase.OnAfterSelect(e)
        End Sub

    End Class

End Class
End Namespace
