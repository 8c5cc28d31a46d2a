''' <summary>
''' Keeps QueryStaticReportLevel items in insertion order, keyed by the pair of hierarchy unique
''' name and level unique name, compared case-sensitively by scanning from the start. Add appends a
''' new pair and returns its index. For an existing pair it returns IndexOf of the argument, a
''' reference match, so a different object with the same names adds nothing and gets -1. The
''' two-string indexer returns the first match or Nothing, and Insert bypasses the key check.
''' GetLevelByDepth returns the first level whose LevelDepth equals the argument, or Nothing, so
''' among levels that share a depth only the earliest is ever found.
''' </summary>
Public Class QueryStaticReportLevels
    Inherits System.Collections.CollectionBase


    Public Function Add(ByVal MyCategory As QueryStaticReportLevel) As Integer
        If (CheckingExistingItem(MyCategory.HierarchyUniqueName, MyCategory.LevelUniqueName) = False) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReportLevel)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryStaticReportLevel
        Get
            Return CType(List(Index), QueryStaticReportLevel)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String) As QueryStaticReportLevel
        Get
            If (Me.Count <= 0) Then Return Nothing
            For i As Integer = 0 To Me.Count - 1
                Dim CurrentQueryStaticReportLevel As QueryStaticReportLevel
                CurrentQueryStaticReportLevel = Me.Item(i)
                If (CurrentQueryStaticReportLevel.HierarchyUniqueName.Equals(MyHierarchyUniqueName) = True AndAlso _
                    CurrentQueryStaticReportLevel.LevelUniqueName.Equals(MyUniqueName) = True) Then
                    Return CurrentQueryStaticReportLevel
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryStaticReportLevel)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryStaticReportLevel) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryStaticReportLevel) As Integer
        Return List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String) As Boolean
        If (Me.Count <= 0) Then Return False
        For i As Integer = 0 To Me.Count - 1
            Dim CurrentQueryStaticReportLevel As QueryStaticReportLevel
            CurrentQueryStaticReportLevel = Me.Item(i)
            If (CurrentQueryStaticReportLevel.HierarchyUniqueName.Equals(MyHierarchyUniqueName) = True AndAlso _
                CurrentQueryStaticReportLevel.LevelUniqueName.Equals(MyUniqueName) = True) Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Function GetLevelByDepth(ByVal MyLevelDepth As Integer) As QueryStaticReportLevel
        If (Me.Count <= 0) Then Return Nothing
        For i As Integer = 0 To Me.Count - 1
            Dim CurrentQueryStaticReportLevel As QueryStaticReportLevel
            Dim CurrentDepth As Integer
            CurrentQueryStaticReportLevel = Me.Item(i)
            CurrentDepth = CurrentQueryStaticReportLevel.LevelDepth
            If (CurrentDepth.Equals(MyLevelDepth) = True) Then
                Return CurrentQueryStaticReportLevel
            End If
        Next
        Return Nothing
    End Function
End Class
