' Keeps an ordered list of ToolButton items on top of CollectionBase and turns each of the base
' class's change hooks into a public event. CollectionBase calls an OnX hook before a change and
' the matching OnXComplete hook after it, so an Add, Insert, Remove or Clear raises a before event
' and an after event. The insert and remove events carry the index and the button. Handlers of the
' before events run while the list still holds its old contents.
Imports System.ComponentModel
Namespace Controls.SuperToolbar
    ''' <summary>
    ''' The buttons of a ToolBand, left to right. The band listens to the events to hook each
    ''' button and to lay itself out again.
    ''' </summary>
    Public Class ToolBarButtonCollection
        Inherits CollectionBase

        Public Event Clearing As CollectionClear
        Public Event Cleared As CollectionClear
        Public Event Inserting As CollectionChange
        Public Event Inserted As CollectionChange
        Public Event Removing As CollectionChange
        Public Event Removed As CollectionChange

        ''' <summary>
        ''' List.Add appends, so the returned index is always the last slot. The add goes through
        ''' the base insert hooks, so Inserting and Inserted fire for it.
        ''' </summary>
        Public Function Add(ByVal MyButton As ToolButton) As Integer
            List.Add(MyButton)
            Return List.Count - 1
        End Function

        ''' <summary>
        ''' Buttons are added one at a time, so each raises its own Inserting and Inserted pair. A
        ''' Nothing array throws at the For Each.
        ''' </summary>
        Public Sub AddRange(ByVal MyButtons() As ToolButton)
            For Each button As ToolButton In MyButtons
                Add(button)
            Next
        End Sub

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyButton As ToolButton)
            List.Insert(MyIndex, MyButton)
        End Sub

        ''' <summary>
        ''' A button that is not in the list is ignored, so no Removing or Removed event is raised
        ''' for it.
        ''' </summary>
        Public Sub Remove(ByVal MyButton As ToolButton)
            If List.Contains(MyButton) Then List.Remove(MyButton)
        End Sub

        Public Function Contains(ByVal MyButton As ToolButton) As Boolean
            Return List.Contains(MyButton)
        End Function

        Public Function IndexOf(ByVal MyButton As ToolButton) As Integer
            Return List.IndexOf(MyButton)
        End Function

        Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ToolButton
            Get
                Return CType(List(MyIndex), ToolButton)
            End Get
        End Property

        ''' <summary>
        ''' Clear raises only this pair, with no arguments, and no Removing or Removed per button,
        ''' so a listener must treat the whole list as gone at once.
        ''' </summary>
        Protected Overrides Sub OnClear()
            RaiseEvent Clearing()
        End Sub
        Protected Overrides Sub OnClearComplete()
            RaiseEvent Cleared()
        End Sub
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
            RaiseEvent Inserting(index, CType(value, ToolButton))
        End Sub
        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            RaiseEvent Inserted(index, CType(value, ToolButton))
        End Sub
        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
            RaiseEvent Removing(index, CType(value, ToolButton))
        End Sub
        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            RaiseEvent Removed(index, CType(value, ToolButton))
        End Sub
    End Class
End Namespace
