''' <summary>
''' Keeps function parameters as a typed, ordered list over CollectionBase. Add appends without any
''' duplicate check, so the stored order follows the order of Add calls, and reads cast back to
''' ParserFunctionParameter.
''' </summary>
Public Class ParserFunctionParameters
    Inherits CollectionBase

    Public Function Add(ByVal MyCategory As ParserFunctionParameter) As Integer
        ' Inserting at Count appends, and the returned Count - 1 is the new item's index, for
        ' example 0 for the first parameter.
        Insert(List.Count, MyCategory)
        Return List.Count - 1
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserFunctionParameter)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserFunctionParameter
        Get
            Return CType(List.Item(Index), ParserFunctionParameter)
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserFunctionParameter)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserFunctionParameter) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserFunctionParameter) As Integer
        Return List.IndexOf(Category)
    End Function

End Class
