''' <summary>
''' Keeps an ordered list of CPLevel objects, read by position or by ObjectID. Add appends at the
''' end and, by default, first checks the stored ObjectIDs so the same key is not stored twice; the
''' string indexer scans the list the same way and returns the first match.
''' </summary>
Public Class CPLevels
    Inherits System.Collections.CollectionBase

    Public Function Add(ByVal MyCategory As CPLevel, Optional ByVal MyCheck As Boolean = True) As Integer
        ' With MyCheck False, duplicate keys are appended, and the string indexer then only ever
        ' finds the earliest one.
        If MyCheck Then
            If Not Me.CheckingExistingItem(MyCategory.ObjectID) Then
                Me.Insert(List.Count, MyCategory)
                ' The item was appended at Count, so Count - 1 is its index; with 3 items, it
                ' lands at 2.
                Add = List.Count - 1
            Else
                ' Nothing is inserted; the index comes from IndexOf on the passed object, not on
                ' the stored level that matched the key.
                Add = Me.IndexOf(MyCategory)
            End If
        Else
            Me.Insert(List.Count, MyCategory)
            Add = List.Count - 1
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPLevel)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As CPLevel
        Get
            Item = CType(List.Item(Index), CPLevel)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As CPLevel
        Get
            ' An empty list gives Nothing rather than an error.
            If Me.Count <= 0 Then Return Nothing
            Dim i As Integer
            Dim MyLevel As CPLevel

            For i = 0 To Me.Count - 1
                MyLevel = Me.Item(i)
                If MyLevel.ObjectID.Equals(Mykey) Then Return MyLevel
            Next

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As CPLevel)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As CPLevel) As Boolean
        Contains = List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As CPLevel) As Integer
        IndexOf = List.IndexOf(Category)
    End Function

    Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Me.Count <= 0 Then Return False
        Dim i As Integer
        Dim MyLevel As CPLevel

        For i = 0 To Me.Count - 1
            MyLevel = Me.Item(i)
            If MyLevel.ObjectID.Equals(Key) Then Return True
        Next

        Return False
    End Function
End Class
