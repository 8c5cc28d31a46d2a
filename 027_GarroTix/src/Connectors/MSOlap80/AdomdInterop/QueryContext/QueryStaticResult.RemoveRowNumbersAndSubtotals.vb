' Removes a marked row-number column from a grid and forwards a subtotal display request. The
' removal looks through the fixed columns of the last fixed header row for a cell whose user data
' is the string "RWNH". If none is found there, it tries the first row below the header. After
' deleting the column, it keeps the grid's frozen count and this object's FixedColumnCount in
' step.
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms.MenuItem
Imports GarroTix.Controls.ControlBase
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Controls.ControlBase.AdomdClientServer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SortElements
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource



Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryStaticResult
    Implements ITableResult


#Region "Public Functions"

    ''' <summary>
    ''' Removes at most one column, because the first match ends the search.
    ''' </summary>
    Private Sub OnMenu_RowNumbersRemove(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

        Dim col As Integer = 0
        Dim columnFound As Boolean = False
        Dim flagdone As Boolean = False

        ' The upper bound is inclusive, so the column just past the fixed ones is checked too;
        ' FixedRowCount - 1 is the last fixed header row.
        For col = 0 To Me.FixedColumnCount
            If MyGridControl.GetUserData(FixedRowCount - 1, col) IsNot Nothing Then
                ' Only String user data is compared; values of other types are skipped, not
                ' converted.
                If MyGridControl.GetUserData(FixedRowCount - 1, col).GetType Is GetType(String) Then
                    If CStr(MyGridControl.GetUserData(FixedRowCount - 1, col)) = "RWNH" Then
                        MyGridControl.Cols.Remove(col)
                        ' Frozen is reduced only when positive, so it never drops below zero.
                        If MyGridControl.Cols.Frozen > 0 Then
                            MyGridControl.Cols.Frozen -= 1
                        End If
                        Me.FixedColumnCount -= 1
                        flagdone = True
                        Exit For
                    End If
                End If
            End If
        Next
        ' This second pass looks in row FixedRowCount, the first row after the fixed header rows.
        If Not flagdone Then
            For col = 0 To Me.FixedColumnCount
                If MyGridControl.GetUserData(Me.FixedRowCount, col) IsNot Nothing Then
                    If MyGridControl.GetUserData(Me.FixedRowCount, col).GetType Is GetType(String) Then
                        If CStr(MyGridControl.GetUserData(Me.FixedRowCount, col)) = "RWNH" Then
                            MyGridControl.Cols.Remove(col)
                            If MyGridControl.Cols.Frozen > 0 Then
                                MyGridControl.Cols.Frozen -= 1
                            End If
                            Me.FixedColumnCount -= 1
                            flagdone = True
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Public Sub ShowQueryResultsSubTotals_test(ByRef MySourceGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyFixedColumnCount As Integer = 0, Optional ByRef MyFixedRowCount As Integer = 0)

        ' All four arguments are passed on, the counts by reference, so any change made to them
        ' there reaches the caller.
        ShowQueryResultsSubTotals_test_2(MySourceGridControl, MyTargetGridControl, MyFixedColumnCount, MyFixedRowCount)

    End Sub

#End Region

#Region "Protected Methods"

#End Region


End Class

End Namespace
