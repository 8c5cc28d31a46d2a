''' <summary>
''' Keeps QueryStaticReportHierarchy items in insertion order and treats HierarchyUniqueName as the
''' key, compared case-sensitively, with each lookup scanning the list from the start. Add appends
''' only when no stored item has the same unique name and then returns the new index. Otherwise it
''' returns IndexOf of the argument, which matches by reference, so passing a different object with
''' an existing name adds nothing and returns -1. The string indexer returns the first item with
''' that name, or Nothing. Insert skips the key check, so calling it directly can place duplicates,
''' and lookups then find only the earlier one.
''' </summary>
Public Class QueryStaticReportHeirarchies
    Inherits System.Collections.CollectionBase

    Public Function Add(ByVal MyCategory As QueryStaticReportHierarchy) As Integer
        If (CheckingExistingItem(MyCategory.HierarchyUniqueName) = False) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReportHierarchy)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryStaticReportHierarchy
        Get
            Return CType(List(Index), QueryStaticReportHierarchy)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryStaticReportHierarchy
        Get
            If (Me.Count <= 0) Then Return Nothing
            For i As Integer = 0 To Me.Count - 1
                Dim CurrentQueryStaticReportHierarchy As QueryStaticReportHierarchy
                CurrentQueryStaticReportHierarchy = Me.Item(i)
                If (CurrentQueryStaticReportHierarchy.HierarchyUniqueName.Equals(Mykey) = True) Then
                    Return CurrentQueryStaticReportHierarchy
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryStaticReportHierarchy)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryStaticReportHierarchy) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryStaticReportHierarchy) As Integer
        Return List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If (Me.Count <= 0) Then Return False
        For i As Integer = 0 To Me.Count - 1
            Dim CurrentQueryStaticReportHierarchy As QueryStaticReportHierarchy
            CurrentQueryStaticReportHierarchy = Me.Item(i)
            If (CurrentQueryStaticReportHierarchy.HierarchyUniqueName.Equals(Key) = True) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
