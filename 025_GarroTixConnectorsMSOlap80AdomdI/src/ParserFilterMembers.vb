''' <summary>
''' Holds filter members with at most one entry per UniqueName, compared case-sensitively. Add
''' consults the private existence scan before appending and, on a repeat, hands back the position
''' of the stored member instead of adding the new one. The string indexer does the same linear
''' search and yields Nothing when no name matches.
''' </summary>
Public Class ParserFilterMembers
    Inherits CollectionBase

    Public Function Add(ByVal MyCategory As ParserFilterMember) As Integer
        ' The duplicate test runs before insertion, so Add never gives the list a second member
        ' with the same UniqueName.
        If Not CheckingExistingItem(MyCategory.UniqueName) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' The incoming object is dropped; its index is found by looking the stored member up
            ' by name and then locating that instance, which takes two further linear scans.
            Return IndexOf(Item(MyCategory.UniqueName))
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserFilterMember)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserFilterMember
        Get
            Return CType(List.Item(Index), ParserFilterMember)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As ParserFilterMember
        Get
            Dim i As Integer
            Dim Category As ParserFilterMember

            If Count <= 0 Then
                Return Nothing
            Else
                For i = 0 To Count - 1
                    Category = Item(i)
                    ' The first match wins; Equals is ordinal and case-sensitive, so "A" and "a"
                    ' count as different keys.
                    If Category.UniqueName.Equals(Mykey) Then
                        Return Category
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserFilterMember)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserFilterMember) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserFilterMember) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' This linear scan is used only by Add and returns False at once on an empty list.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        Dim mCategory As ParserFilterMember
        If Count <= 0 Then
            Return False
        Else
            For i = 0 To Count - 1
                mCategory = Item(i)
                If mCategory.UniqueName.Equals(Key) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

End Class
