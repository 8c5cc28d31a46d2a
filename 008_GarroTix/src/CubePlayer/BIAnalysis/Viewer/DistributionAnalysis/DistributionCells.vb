' Holds the cells recorded for one distribution band and adds lookup by grid row and column.
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Public Class DistributionCells
        Inherits List(Of DistributionCell)
        ''' <summary>
        ''' Scans the list in order and returns the first cell at that row and column, or Nothing
        ''' when none matches or the list is empty.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal MyRow As Integer, ByVal MyCol As Integer) As Viewer.DistributionAnalysis.DistributionCell
            Get
                If Me.Count <= 0 Then Return Nothing
                For MyIndex As Integer = 0 To Me.Count - 1
                    Dim MyCell As DistributionCell = Me.Item(MyIndex)
                    If MyCell.Row = MyRow AndAlso MyCell.Column = MyCol Then
                        Return MyCell
                    End If
                Next
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
