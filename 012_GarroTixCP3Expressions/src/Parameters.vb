''' <summary>
''' Stores parameter declarations in a dictionary keyed by the lowercased name, so lookup, Contains
''' and Remove ignore case, while enumeration yields the declarations themselves.
''' </summary>
Public Class Parameters : Implements System.Collections.Generic.IEnumerable(Of ParameterDeclaration)
    Private mvarDictionary As New System.Collections.Generic.Dictionary(Of String, ParameterDeclaration)
    Public Sub Add(ByVal Item As ParameterDeclaration)
        ' Dictionary.Add throws when a second declaration's name differs from an existing one only
        ' in case.
        mvarDictionary.Add(Item.Name.Expression.ToLower(), Item)
    End Sub

    Default Public ReadOnly Property item(ByVal Name As String) As ParameterDeclaration
        Get
            ' An unknown name throws KeyNotFoundException instead of returning Nothing.
            Return mvarDictionary.Item(Name.ToLower())
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return mvarDictionary.Count
        End Get
    End Property
    Public Function Contains(ByVal Name As String) As Boolean
        Return mvarDictionary.ContainsKey(Name.ToLower())
    End Function
    Public ReadOnly Property Keys As System.Collections.Generic.ICollection(Of String)
        Get
            ' The keys come back lowercased, not in the case the names were declared with.
            Return mvarDictionary.Keys
        End Get
    End Property
    Public Sub Remove(ByVal Name As String)
        ' Removing a name that is not present does nothing and raises no error.
        mvarDictionary.Remove(Name.ToLower())
    End Sub

    Public Sub Clear()
        mvarDictionary.Clear()
    End Sub
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ParameterDeclaration) Implements System.Collections.Generic.IEnumerable(Of ParameterDeclaration).GetEnumerator
        Return mvarDictionary.Values.GetEnumerator
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mvarDictionary.Values.GetEnumerator
    End Function
End Class
