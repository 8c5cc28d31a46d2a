''' <summary>
''' Holds member properties in insertion order over CollectionBase, with no duplicate check on Add.
''' Besides positional access, a two-string indexer finds a property whose Name and
''' PropertyUniqueName both match exactly, returning the first such entry or Nothing.
''' </summary>
Public Class ParserMemberProperties
    Inherits CollectionBase

    Public Function Add(ByVal MyCategory As ParserMemberProperty) As Integer
        Insert(List.Count, MyCategory)
        ' The appended item's index is Count - 1.
        Return List.Count - 1
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserMemberProperty)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserMemberProperty
        Get
            Return CType(List.Item(Index), ParserMemberProperty)
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserMemberProperty)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserMemberProperty) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserMemberProperty) As Integer
        Return List.IndexOf(Category)
    End Function

    Default Public ReadOnly Property Item(ByVal MyItemName As String, ByVal MyUniqueName As String) As ParserMemberProperty
        Get
            Dim Category As ParserMemberProperty
            ' For Each casts each stored object to ParserMemberProperty; an empty list skips the
            ' loop and falls through to Nothing.
            For Each Category In List
                If Category.Name.Equals(MyItemName) AndAlso Category.PropertyUniqueName.Equals(MyUniqueName) Then
                    Return Category
                End If
            Next
            Return Nothing
        End Get
    End Property

End Class
