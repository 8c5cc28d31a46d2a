' Orders the rows of a C1FlexGrid by the ADOMD Cell values stored as user data in one column, for
' use as the IComparer of a grid sort. Compare reads the value from both rows and passes the pair
' to CompareDateTime when either value is a date. Otherwise it compares the two values as Doubles.
' The grid, column and direction are set at construction and read on every comparison, so one
' instance serves one sort of one column. Equal values fall back to the rows' current indexes, so
' tied rows keep their existing order.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Public Class ColumnComparerByMenu
    Implements System.Collections.IComparer
    Dim mvarGrid As C1FlexGrid
    Dim mvarSortMode As SortModeEnum
    Dim mvarColumn As Integer
    Dim mvarParent As QueryTableResult
    Sub New(ByRef MyGrid As C1FlexGrid, ByRef MyParent As QueryTableResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        mvarGrid = MyGrid
        mvarParent = MyParent
        mvarColumn = MyColumn
        mvarSortMode = MySortMode
    End Sub

    ''' <summary>
    ''' x and y must be grid Row objects, because the cast fails for anything else. As IComparer
    ''' requires, a positive result places x after y.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim Row1 As Integer = CType(x, Row).Index
        Dim Row2 As Integer = CType(y, Row).Index
        Dim dblV1 As Double = 0.0#
        Dim dblV2 As Double = 0.0#
        ' If a row has no user data, or holds something other than an ADOMD Cell, its value
        ' counts as empty.
        Dim blnCell1 As Boolean = mvarGrid.GetUserData(Row1, mvarColumn) IsNot Nothing AndAlso mvarGrid.GetUserData(Row1, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
        Dim blnCell2 As Boolean = mvarGrid.GetUserData(Row2, mvarColumn) IsNot Nothing AndAlso mvarGrid.GetUserData(Row2, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)

        ' A date in either row's value decides that the date comparison is used.
        If (blnCell1 AndAlso CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object) IsNot Nothing AndAlso IsDate(CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object))) OrElse (blnCell2 AndAlso CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object) IsNot Nothing AndAlso IsDate(CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object))) Then Return CompareDateTime(x, y)
        ' Only a non-null value that IsNumeric accepts is converted. Text that is not numeric
        ' leaves the value at 0, so that row ties with real zeros and is ordered by index among
        ' them.
        If blnCell1 AndAlso CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object) IsNot Nothing AndAlso IsNumeric(CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object)) Then dblV1 = CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Double)
        If blnCell2 AndAlso CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object) IsNot Nothing AndAlso IsNumeric(CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object)) Then dblV2 = CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Double)

        ' Example: ascending, 3.0 against 5.0 returns -1, and descending returns 1 for the same
        ' pair. A mode other than these two goes straight to the index fallback.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If dblV1 > dblV2 Then Return 1
                If dblV1 < dblV2 Then Return -1

            Case SortModeEnum.Descending
                If dblV1 < dblV2 Then Return 1
                If dblV1 > dblV2 Then Return -1
        End Select
        ' Tie break: rows 4 and 2 with equal values give 2, which places row 2 first. Two empty or
        ' non-numeric rows also end here.
        Return Row1 - Row2

    End Function
    ''' <summary>
    ''' Called only when Compare found a date in at least one of the two rows, so the other row may
    ''' hold a number, text or nothing. A side that is not a date keeps the Date default, the
    ''' earliest DateTime value, so it sorts before every real date when ascending.
    ''' </summary>
    Private Function CompareDateTime(ByVal x As Object, ByVal y As Object) As Integer
        Dim Row1 As Integer = CType(x, Row).Index
        Dim Row2 As Integer = CType(y, Row).Index
        Dim dtV1 As Date = Nothing
        Dim dtV2 As Date = Nothing

        Dim blnCell1 As Boolean = mvarGrid.GetUserData(Row1, mvarColumn) IsNot Nothing AndAlso mvarGrid.GetUserData(Row1, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
        Dim blnCell2 As Boolean = mvarGrid.GetUserData(Row2, mvarColumn) IsNot Nothing AndAlso mvarGrid.GetUserData(Row2, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)

        If blnCell1 AndAlso CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object) IsNot Nothing AndAlso IsDate(CType(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object)) Then dtV1 = CDate(CType(mvarGrid.GetUserData(Row1, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value)
        If blnCell2 AndAlso CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object) IsNot Nothing AndAlso IsDate(CType(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Object)) Then dtV2 = CDate(CType(mvarGrid.GetUserData(Row2, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value)
        ' The direction handling and the row-index fallback mirror Compare, with Date.Compare in
        ' place of numeric operators.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If Date.Compare(dtV1, dtV2) > 0 Then Return 1
                If Date.Compare(dtV1, dtV2) < 0 Then Return -1

            Case SortModeEnum.Descending
                If Date.Compare(dtV1, dtV2) < 0 Then Return 1
                If Date.Compare(dtV1, dtV2) > 0 Then Return -1
        End Select
        Return Row1 - Row2

    End Function
End Class
End Namespace
