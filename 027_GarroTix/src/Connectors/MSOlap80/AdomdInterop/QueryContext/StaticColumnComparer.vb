' Orders grid rows by the numeric values of static report cells stored as user data in one column,
' as the IComparer of a grid sort. Each comparison reads CellValue from both rows and compares
' them in the direction given at construction. Ties fall back to row index order.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Public Class StaticColumnComparer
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

    ''' <summary>
    ''' x and y must be grid Row objects. Example: descending, 7 against 2 returns -1, so the row
    ''' holding 7 comes first.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare


        Dim Row1 As Integer = CType(x, Row).Index
        Dim Row2 As Integer = CType(y, Row).Index
        Dim dblV1 As Double = 0.0#
        Dim dblV2 As Double = 0.0#
        ' A row with no user data, user data that is not a static report cell, or a null cell
        ' counts as 0.
        If TypeOf mvarGrid.GetUserData(Row1, mvarColumn) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell AndAlso Not CType(mvarGrid.GetUserData(Row1, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellIsNull Then
            dblV1 = CType(mvarGrid.GetUserData(Row1, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellValue
        End If
        If TypeOf mvarGrid.GetUserData(Row2, mvarColumn) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell AndAlso Not CType(mvarGrid.GetUserData(Row2, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellIsNull Then
            dblV2 = CType(mvarGrid.GetUserData(Row2, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell).CellValue
        End If

        ' Equal values, including two null or missing cells, reach Row1 - Row2, so such rows keep
        ' their present relative order. A mode other than Ascending or Descending also goes
        ' straight there.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If dblV1 > dblV2 Then Return 1
                If dblV1 < dblV2 Then Return -1

            Case SortModeEnum.Descending
                If dblV1 < dblV2 Then Return 1
                If dblV1 > dblV2 Then Return -1
        End Select
        Return Row1 - Row2

    End Function
End Class
End Namespace
