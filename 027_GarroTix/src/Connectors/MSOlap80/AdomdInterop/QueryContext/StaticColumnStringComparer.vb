' Orders grid rows by the formatted text of static report cells stored as user data in one column,
' as the IComparer of a grid sort. The text is compared with String.Compare, which uses the
' current culture, so the order is alphabetical rather than numeric.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Public Class StaticColumnStringComparer
    Implements System.Collections.IComparer

    Dim mvarGrid As C1FlexGrid
    Dim mvarSortMode As SortModeEnum
    Dim mvarColumn As Integer
    Dim mvarParent As QueryStaticResult
    Sub New(ByRef MyGrid As C1FlexGrid, ByRef MyParent As QueryStaticResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        mvarGrid = MyGrid
        mvarParent = MyParent
        mvarColumn = MyColumn
        mvarSortMode = MySortMode
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim Row1 As Integer = CType(x, Row).Index
        Dim Row2 As Integer = CType(y, Row).Index
        Dim strV1 As String = ""
        Dim strV2 As String = ""
        ' A row with no user data, user data that is not a static report cell, or a null cell
        ' counts as an empty string, so it sorts first when ascending.
        If TypeOf mvarGrid.GetUserData(Row1, mvarColumn) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell AndAlso Not CType(mvarGrid.GetUserData(Row1, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellIsNull Then
            strV1 = CType(mvarGrid.GetUserData(Row1, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellFormattedValue
        End If
        If TypeOf mvarGrid.GetUserData(Row2, mvarColumn) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell AndAlso Not CType(mvarGrid.GetUserData(Row2, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellIsNull Then
            strV2 = CType(mvarGrid.GetUserData(Row2, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellFormattedValue
        End If

        ' Descending swaps the arguments instead of negating the result. Formatted numbers sort as
        ' text, so "10" comes before "9" when ascending. Equal texts return 0 here, so unlike the
        ' numeric comparers, tied rows are not put in index order.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                Return String.Compare(strV1, strV2)
            Case SortModeEnum.Descending
                Return String.Compare(strV2, strV1)
        End Select
        ' Reached only for a sort mode other than Ascending or Descending.
        Return Row1 - Row2
    End Function
End Class
End Namespace
