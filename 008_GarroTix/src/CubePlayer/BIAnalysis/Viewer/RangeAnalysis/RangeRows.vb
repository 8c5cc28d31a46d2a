Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

''' <summary>
''' The ranked rows of a range analysis, found by unique name; LastSortedCol keeps the column
''' they were last sorted by. The twin of RangeRowsStatic for results of a query.
''' </summary>
Public Class RangeRows
    Inherits List(Of RangeRow)

    Public Property LastSortedCol As Integer = -1

    ''' <summary>
    ''' Appends MyCategory, or with MyCheckUniqueName returns the row already held under its
    ''' unique name.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As RangeRow, ByVal MyCheckUniqueName As Boolean) As RangeRow
        If MyCheckUniqueName Then
            Dim existing As RangeRow = Me(MyCategory.UniqueName)
            If existing IsNot Nothing Then Return existing
        End If
        MyBase.Add(MyCategory)
        Return MyCategory
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As RangeRow
        Get
            For Each row As RangeRow In Me
                If row.UniqueName.Equals(Mykey) Then Return row
            Next
            Return Nothing
        End Get
    End Property

End Class

End Namespace
