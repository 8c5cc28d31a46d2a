''' <summary>
''' Collects levels identified by the pair of hierarchy unique name and level unique name, so the
''' same level name may occur under different hierarchies. Add stores a level only when that pair is
''' new, and the two-string indexer finds a level by the same pair. GetLevelByDepth, visible only
''' inside the assembly, picks a level by its depth number. Every lookup is a linear scan returning
''' the first match or Nothing.
''' </summary>
Public Class ParserLevels
    Inherits CollectionBase

    Public Function Add(ByVal MyCategory As ParserLevel) As Integer
        ' Both names must match exactly for a level to count as already present.
        If Not CheckingExistingItem(MyCategory.HierarchyUniqueName, MyCategory.UniqueName) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' A matching pair leaves the list unchanged; the result is the position of the passed
            ' object itself in the list.
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserLevel)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserLevel
        Get
            Return CType(List.Item(Index), ParserLevel)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String) As ParserLevel
        Get
            Dim i As Integer
            Dim Category As ParserLevel

            If Count <= 0 Then
                Return Nothing
            Else
                For i = 0 To Count - 1
                    Category = Item(i)
                    ' Both parts are compared case-sensitively; AndAlso skips the second test once
                    ' the hierarchy name differs.
                    If Category.HierarchyUniqueName.Equals(MyHierarchyUniqueName) AndAlso _
                    Category.UniqueName.Equals(MyUniqueName) Then
                        Return Category
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserLevel)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserLevel) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserLevel) As Integer
        Return List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String) As Boolean
        Dim i As Integer
        Dim mCategory As ParserLevel
        If Count <= 0 Then
            Return False
        Else
            For i = 0 To Count - 1
                mCategory = Item(i)
                If mCategory.HierarchyUniqueName.Equals(MyHierarchyUniqueName) AndAlso _
                mCategory.UniqueName.Equals(MyUniqueName) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Friend Function GetLevelByDepth(ByVal MyLevelDepth As Integer) As ParserLevel
        Dim i As Integer
        Dim Category As ParserLevel
        If Count <= 0 Then
            Return Nothing
        Else
            For i = 0 To Count - 1
                Category = Item(i)
                ' If several levels share a depth, the earliest added is returned.
                If Category.LevelDepth.Equals(MyLevelDepth) Then
                    Return Category
                End If
            Next
        End If
        Return Nothing
    End Function

End Class
