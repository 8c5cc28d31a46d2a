''' <summary>
''' Holds the ordered child expressions of one ExpressionWithArguments and keeps each added child
''' pointed back at that owner. Add and Insert set the item's ParentExpression to the owner given at
''' construction, so code can walk from a child up to its parent. Other members pass straight
''' through to the inner list: lookups, removal, indexing and enumeration in insertion order. The
''' owner is fixed for the collection's lifetime.
''' </summary>
Public Class Arguments
    Implements IEnumerable(Of Expression)
    Private mvarList As New List(Of Expression)
    ''' <summary>
    ''' The owner assigned as ParentExpression to every item that goes through Add or Insert.
    ''' </summary>
    Private mvarParent As ExpressionWithArguments
    Public Sub New(ByVal Parent As ExpressionWithArguments)
        mvarParent = Parent
    End Sub
    Public Overridable Sub Add(ByVal Item As Expression)
        mvarList.Add(Item)
        ' The parent link is set after the list insert, so the item is already findable when its
        ' parent changes.
        Item.ParentExpression = mvarParent
    End Sub
    Public Sub Insert(ByVal Index As Integer, ByVal Item As Expression)
        mvarList.Insert(Index, Item)
        Item.ParentExpression = mvarParent
    End Sub
    Public Function IndexOf(ByVal Item As Expression) As Integer
        Return mvarList.IndexOf(Item)
    End Function
    Public Function Contains(ByVal Item As Expression) As Boolean
        Return mvarList.Contains(Item)
    End Function
    Public ReadOnly Property Count() As Integer
        Get
            Return mvarList.Count
        End Get
    End Property

    Default Public Property Item(ByVal Index As Integer) As Expression
        Get
            Return mvarList(Index)
        End Get
        Set(ByVal Value As Expression)
            mvarList(Index) = Value
        End Set
    End Property
    Public Sub Remove(ByVal Item As Expression)
        mvarList.Remove(Item)
    End Sub
    Public Sub RemoveAt(ByVal Index As Integer)
        mvarList.RemoveAt(Index)
    End Sub
    Public Function GetEnumerator() As IEnumerator(Of Expression) Implements IEnumerable(Of Expression).GetEnumerator
        Return mvarList.GetEnumerator
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mvarList.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns the inner list itself, not a copy, so any change made through it shows up in this
    ''' collection at once.
    ''' </summary>
    Friend ReadOnly Property List() As List(Of Expression)
        Get
            Return mvarList
        End Get
    End Property
    Public Sub Clear()
        mvarList.Clear()
    End Sub
End Class
