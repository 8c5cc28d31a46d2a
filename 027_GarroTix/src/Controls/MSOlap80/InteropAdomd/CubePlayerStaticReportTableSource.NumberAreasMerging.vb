' Disables cell merging in the query grid's number areas: the first column and first row when the
' result has column numbers, and the row-number column when it has row numbers.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CellsetIterator
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.Enumerations
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Panels
Imports GarroTix.Controls.MSOlap80.InteropAdomd.MDS
Imports GarroTix.Controls.MSOlap80.InteropAdomd.ColumnsParameters
Imports GarroTix.Common.Tooltips

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource

#Region "Merging on Row Numbers and Column Numbers"

        Private Sub SetMergingForROwAndColNumbers()

            If QueryStaticResult.DoIHaveColNumbers Then
                ' Both index 0 of Cols and Rows are switched off together whenever column numbers
                ' exist.
                GridQueryControl.Cols(0).AllowMerging = False
                GridQueryControl.Rows(0).AllowMerging = False
            End If

            If QueryStaticResult.DoIHaveRowNumbers Then
                ' The returned index goes straight into Cols, so it must name an existing column.
                Dim col_index As Integer = Find_RowNumbersColumns()
                GridQueryControl.Cols(col_index).AllowMerging = False
            End If
        End Sub

#End Region

    End Class
End Namespace
