Option Explicit On

Imports System.Collections.Generic

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Static ABC analysis cell list class
''' </summary>
Public Class StaticABCAnalysisCells

    Inherits List(Of StaticABCAnalysisCell)


    ''' <summary>
    ''' Returns the static ABC analysis cell for the specified row and column index
    ''' </summary>
    ''' <param name="MyRow">The row index</param>
    ''' <param name="MyCol">The column index</param>
    Default Public Overloads ReadOnly Property Item(ByVal MyRow As Integer, ByVal MyCol As Integer) As StaticABCAnalysisCell
        Get
            If Me.Count <= 0 Then
                Return Nothing

            End If

            ' Linear scan returning the first cell at the given position; Nothing when the list is
            ' empty or nothing matches.
            For i As Integer = 0 To Me.Count - 1
                Dim MyStaticABCAnalysisCell As StaticABCAnalysisCell = Me(i)
                If MyStaticABCAnalysisCell.Row = MyRow AndAlso _
                    MyStaticABCAnalysisCell.Column = MyCol Then

                    Return MyStaticABCAnalysisCell

                End If

            Next

            Return Nothing

        End Get
    End Property


End Class
End Namespace
