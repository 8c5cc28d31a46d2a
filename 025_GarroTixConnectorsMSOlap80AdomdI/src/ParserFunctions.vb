''' <summary>
''' Stores parser functions as an ordered, typed list over CollectionBase that allows duplicates,
''' with every member forwarding to the inner list.
''' </summary>
Public Class ParserFunctions
    Inherits CollectionBase

    Public Function Add(ByVal MyCategory As ParserFunction) As Integer
        Insert(List.Count, MyCategory)
        ' After appending at the old Count, the new function's index is Count - 1.
        Return List.Count - 1
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserFunction)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserFunction
        Get
            Return CType(List.Item(Index), ParserFunction)
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserFunction)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserFunction) As Boolean
        ' Contains and IndexOf search by Equals on the stored objects, not by any name.
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserFunction) As Integer
        Return List.IndexOf(Category)
    End Function

End Class
