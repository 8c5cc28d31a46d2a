''' <summary>
''' Keeps QueryString items in insertion order and finds them by position or by key, comparing keys
''' with String.Equals, so a match must be exact and case-sensitive. By default Add appends an item
''' only when its key is new. Passing MyChack as False, or calling Insert, skips that check, and the
''' string indexer then returns the first item holding a key. Key lookups scan the whole list and
''' give Nothing or False on an empty or unmatched list. TableAxisIndex and IsItemPresent are stored
''' values that none of the collection's own methods read.
''' </summary>
Public Class QueryStrings
    Inherits CollectionBase
    Private mvarTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined
    ''' <summary>
    ''' With MyChack set, an item whose key is already present is not added, and the index of the
    ''' item stored under that key is returned. With MyChack off, duplicate keys are allowed.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryString, Optional ByVal MyChack As Boolean = True) As Integer
        If MyChack Then
            If Not CheckingExistingItem(MyCategory.Key) Then
                List.Insert(List.Count, MyCategory)
                Return (List.Count - 1)
            Else
                Return IndexOf(Item(MyCategory.Key))
            End If
        Else
            List.Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryString)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryString
        Get
            Return CType(List(Index), QueryString)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryString
        Get
            If Count <= 0 Then
                Return Nothing
            End If
            Dim mvarQueryString As QueryString
            For i = 0 To Count - 1
                mvarQueryString = Item(i)
                If mvarQueryString.Key.Equals(Mykey) Then
                    Return (mvarQueryString)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryString)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryString) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryString) As Integer
        Return List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then
            Return False
        End If
        Dim mvarQueryString As QueryString
        For i = 0 To Count - 1
            mvarQueryString = Item(i)
            If mvarQueryString.Key.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Property TableAxisIndex() As TableAxisIndexEnum
        Get
            Return mvarTableAxisIndex
        End Get
        Set(ByVal value As TableAxisIndexEnum)
            mvarTableAxisIndex = value
        End Set
    End Property

    Dim mvarIsItemPresent As Boolean
    Public Property IsItemPresent() As Boolean
        Get
            Return mvarIsItemPresent
        End Get
        Set(ByVal value As Boolean)
            mvarIsItemPresent = value
        End Set
    End Property
End Class
