''' <summary>
''' Keeps filter conditions in insertion order as a typed list over CollectionBase. Add appends
''' without checking for duplicates, and every other member passes straight through to the inner
''' list, casting back to ParserFilterCondition on read.
''' </summary>
Public Class ParserFilterConditions
    Inherits CollectionBase

    Public Function Add(ByVal MyCategory As ParserFilterCondition) As Integer
        Insert(List.Count, MyCategory)
        ' Insertion was at the old Count, so the new item sits at Count - 1; with two items
        ' already stored, Add returns 2.
        Return List.Count - 1
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserFilterCondition)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserFilterCondition
        Get
            ' An index outside 0 to Count - 1 makes the inner list throw.
            Return CType(List.Item(Index), ParserFilterCondition)
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserFilterCondition)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserFilterCondition) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserFilterCondition) As Integer
        Return List.IndexOf(Category)
    End Function


End Class
