' Holds a typed list of SmartPanelViewer objects owned by one SmartPanelGrouper, built on
' CollectionBase. CollectionBase calls the overridden On... hooks around each insert, removal and
' clear, and each hook re-raises the change as a typed event. Listeners therefore see
' Inserting/Removing before the list changes and Inserted/Removed after.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Namespace Controls.SmartPanel
Public Class SmartPanelGroups
    Inherits CollectionBase

    Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As SmartPanelViewer)
    Public Delegate Sub CollectionClear()

    Public Event Cleared As CollectionClear
    Public Event Clearing As CollectionClear
    Public Event Inserting As CollectionChange
    Public Event Inserted As CollectionChange
    Public Event Removing As CollectionChange
    Public Event Removed As CollectionChange

    ''' <summary>
    ''' Set by the constructor and returned by SmartPanelGrouper; no shown member changes it.
    ''' </summary>
    Protected mvarSmartPanelGrouper As SmartPanelGrouper

    Public Sub New(ByVal MySmartPanelGroupe As SmartPanelGrouper)
        MyBase.New()

        mvarSmartPanelGrouper = MySmartPanelGroupe
    End Sub

    Public Function Add(ByVal MyNode As SmartPanelViewer) As Integer
        ' Adding is an insert at the end, so the returned Count - 1 is the new item's index; with
        ' two items present, Add returns 2.
        Me.Insert(MyBase.List.Count, MyNode)
        Return MyBase.List.Count - 1
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal MyNode As SmartPanelViewer)
        ' Going through List rather than InnerList is what makes CollectionBase run OnInsert and
        ' OnInsertComplete, which raise the events below.
        MyBase.List.Insert(Index, MyNode)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As SmartPanelViewer
        Get
            Return CType(MyBase.List(Index), SmartPanelViewer)
        End Get
    End Property

    Public Sub Remove(ByVal MyNode As SmartPanelViewer)
        MyBase.List.Remove(MyNode)
    End Sub

    Public Function Contains(ByVal MyNode As SmartPanelViewer) As Boolean
        Return MyBase.List.Contains(MyNode)
    End Function

    Public Function IndexOf(ByVal MyNode As SmartPanelViewer) As Integer
        Return MyBase.List.IndexOf(MyNode)
    End Function

    Protected Overrides Sub OnClear()
        ' Clear raises only Clearing and Cleared; no Removing or Removed event fires for the items
        ' it drops.
        RaiseEvent Clearing()
    End Sub

    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserting(index, DirectCast(value, SmartPanelViewer))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserted(index, DirectCast(value, SmartPanelViewer))
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removing(index, DirectCast(value, SmartPanelViewer))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removed(index, DirectCast(value, SmartPanelViewer))
    End Sub

    <Browsable(False)> _
    Public ReadOnly Property SmartPanelGrouper() As SmartPanelGrouper
        Get
            Return mvarSmartPanelGrouper
        End Get
    End Property

End Class
End Namespace
