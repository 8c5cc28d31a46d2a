' Two grid helpers. One gathers the mini-graph display settings of the current query's measures
' and passes them to SetMiniGraph. The other reads the grid's fixed header rows into a dictionary
' keyed by column index.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Linq
Imports System.Runtime.InteropServices

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryContext

Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource

Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports C1.Win.C1FlexGrid


Imports GarroTix.Utility
Imports GarroTix.WinForms
Imports GarroTix.Common

Imports GarroTix.CP3.Expressions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


    Public Sub MiniGraph_DataReLoad()

        Dim mgc As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)

        For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
            ' Measures without a Display are skipped, so the list may be empty. SetMiniGraph is
            ' still called in that case.
            If Not qm.Display Is Nothing Then
                mgc.Add(qm.Display)
            End If
        Next
        Me.SetMiniGraph(mgc, False)

    End Sub

    Public Function GetColumnTuples() As Dictionary(Of Integer, String) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.GetColumnTuples
        Dim ht As New Dictionary(Of Integer, String)
        Dim gFlex As C1.Win.C1FlexGrid.C1FlexGrid = GridQueryControl
        Dim q As String
        ' Each fixed row overwrites the same column key, so the last fixed row wins. For example,
        ' with "Q1" in row 0 and "Sales" in row 1 of column 3, the result is ht(3) = "Sales". With
        ' no fixed rows, the dictionary is returned empty.
        For row As Integer = 0 To gFlex.Rows.Fixed - 1
            For col As Integer = 0 To gFlex.Cols.Count - 1
                ' Empty cells are stored as an empty string rather than Nothing.
                If gFlex(row, col) Is Nothing Then
                    q = String.Empty
                Else
                    q = gFlex(row, col).ToString()
                End If
                ht(col) = q
            Next
        Next
        Return ht
    End Function

End Class
End Namespace
