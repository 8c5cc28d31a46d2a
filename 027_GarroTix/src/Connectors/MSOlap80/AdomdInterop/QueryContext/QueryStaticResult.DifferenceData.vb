' Gives the grid's difference cells measure-specific number formats, and routes the difference
' display to a separate routine. Each styled cell is switched to a per-measure copy of its current
' style, created on first use and then reused.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Data.OleDb

Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid

Imports GarroTix.Utility
Imports GarroTix.UI
Imports GarroTix.Orion
Imports GarroTix.Orion.Connectors
Imports GarroTix.Common.Tooltips
Imports GarroTix.MiniGraph


Imports GarroTix.CP3.Expressions
Imports GarroTixAdomdConstants

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

    Private Sub GetAndSetFirstCSDifference(ByRef ThisGrid As C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, Optional ByVal StyleStrig As String = "My_Style_")

        Dim ThisCellSty As CellStyle
        Dim StyleStringFromCell As String = ""
        Try
            ThisCellSty = ThisGrid.GetCellStyle(Row, Column)
            ' Cells with no style of their own are left as they are.
            If Not ThisCellSty Is Nothing Then
                StyleStringFromCell = ThisCellSty.Name
                ' The key joins a prefix, the cell's style name and the measure name, so cell
                ' style "Total" with measure "Sales" gives "First_TotalSales".
                If Not ThisGrid.Styles("First_" & StyleStringFromCell & ThisQM.MeasureName) Is Nothing Then
                    ThisCellSty = ThisGrid.Styles("First_" & StyleStringFromCell & ThisQM.MeasureName)
                Else
                    ThisCellSty = ThisGrid.Styles.Add("First_" & StyleStringFromCell & ThisQM.MeasureName, ThisCellSty)
                End If
                ' An empty measure format falls back to the standard "n" numeric format.
                If Not ThisQM.FormatStringToUse = "" Then
                    ThisCellSty.Format = ThisQM.FormatStringToUse
                Else
                    ThisCellSty.Format = "n"
                End If
                ' Every cell given this key shares one style object, so this Format also applies
                ' to them.
                ThisGrid.SetCellStyle(Row, Column, ThisCellSty)
            End If
        Catch ex As Exception
            ' Failures are reported instead of being rethrown, so the caller carries on with the
            ' next cell.
            ErrorMessage("GetAndSet First CS Difference", ex.Message, " ")
        End Try
    End Sub
    Private Sub ShowDifferenceData(ByRef MyGridControl As C1FlexGrid)

        ShowDifferenceDataFast_1(MyGridControl)

    End Sub


End Class
End Namespace
