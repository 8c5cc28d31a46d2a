' Holds a typed list of SmartPanel objects belonging to one SmartPanelViewer, built on
' CollectionBase with the same before- and after-change events as SmartPanelGroups. Unlike that
' list, inserting a panel also points the panel back at the owning viewer. The grouper's designer
' reads that back-reference when a panel is deleted.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Namespace Controls.SmartPanel
Public Class SmartPanels
    Inherits CollectionBase
    Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As SmartPanel)
    Public Delegate Sub CollectionClear()

    Public Event Cleared As CollectionClear
    Public Event Clearing As CollectionClear
    Public Event Inserting As CollectionChange
    Public Event Inserted As CollectionChange
    Public Event Removing As CollectionChange
    Public Event Removed As CollectionChange

    Protected mvarSmartPanelViewer As SmartPanelViewer

    Public Sub New(ByVal MySmartPanelViewer As SmartPanelViewer)
        MyBase.New()

        mvarSmartPanelViewer = MySmartPanelViewer
    End Sub

    Public Function Add(ByVal MyNode As SmartPanel) As Integer
        Me.Insert(MyBase.List.Count, MyNode)
        ' Add goes through Insert, so panels added this way get the back-reference too; the result
        ' is the new last index.
        Return MyBase.List.Count - 1
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal MyNode As SmartPanel)
        ' The back-reference is set before the item is added, so Inserting and Inserted handlers
        ' already see the panel's viewer. With no owning viewer, the panel's existing viewer is
        ' left as it is.
        If Not mvarSmartPanelViewer Is Nothing Then
            MyNode.SmartPanelViewer = mvarSmartPanelViewer
        End If
        MyBase.List.Insert(Index, MyNode)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As SmartPanel
        Get
            Return CType(MyBase.List(Index), SmartPanel)
        End Get
    End Property

    Public Sub Remove(ByVal MyNode As SmartPanel)
        ' Removing does not clear the SmartPanelViewer reference that Insert set on the panel.
        MyBase.List.Remove(MyNode)
    End Sub

    Public Function Contains(ByVal MyNode As SmartPanel) As Boolean
        Return MyBase.List.Contains(MyNode)
    End Function

    Public Function IndexOf(ByVal MyNode As SmartPanel) As Integer
        Return MyBase.List.IndexOf(MyNode)
    End Function

    Protected Overrides Sub OnClear()
        RaiseEvent Clearing()
    End Sub

    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserting(index, DirectCast(value, SmartPanel))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserted(index, DirectCast(value, SmartPanel))
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removing(index, DirectCast(value, SmartPanel))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removed(index, DirectCast(value, SmartPanel))
    End Sub

    <Browsable(False)> _
    Public ReadOnly Property SmartPanelViewer() As SmartPanelViewer
        Get
            Return mvarSmartPanelViewer
        End Get
    End Property

End Class
End Namespace
