' Orders grid rows by plain numeric user data in one column, as the IComparer of a grid sort, and
' keeps tied rows in row index order.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Public Class StaticExtraColumnComparer
    Implements System.Collections.IComparer
    Dim mvarGrid As C1FlexGrid
    Dim mvarSortMode As SortModeEnum
    Dim mvarColumn As Integer
    Dim mvarParent As QueryStaticResult
    Sub New(ByRef MyGrid As C1FlexGrid, ByRef MyParent As QueryStaticResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        mvarGrid = MyGrid
        mvarColumn = MyColumn
        mvarSortMode = MySortMode
        mvarParent = MyParent
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim Row1 As Integer = CType(x, Row).Index
        Dim Row2 As Integer = CType(y, Row).Index
        Dim dblV1 As Double = 0.0#
        Dim dblV2 As Double = 0.0#
        ' A row with no user data counts as 0. The user data must convert to Double. A
        ' non-numeric value throws InvalidCastException.
        If Not mvarGrid.GetUserData(Row1, mvarColumn) Is Nothing Then dblV1 = CType(mvarGrid.GetUserData(Row1, mvarColumn), Double)
        If Not mvarGrid.GetUserData(Row2, mvarColumn) Is Nothing Then dblV2 = CType(mvarGrid.GetUserData(Row2, mvarColumn), Double)

        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If dblV1 > dblV2 Then Return 1
                If dblV1 < dblV2 Then Return -1

            Case SortModeEnum.Descending
                If dblV1 < dblV2 Then Return 1
                If dblV1 > dblV2 Then Return -1
        End Select
        ' Example: ascending with both rows empty, both values are 0, so rows 3 and 8 give -5 and
        ' row 3 stays above row 8.
        Return Row1 - Row2

    End Function

End Class
End Namespace
