' Colours one data column of a C1FlexGrid that shows this table result. For each data row it takes
' the cell's current style, finds or creates a shared named style keyed by the given name and the
' cell's number format, sets the back and fore colours on it, and puts it back on the cell.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomSolution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utils

#End Region
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult


#Region "Variables and Objects"

#End Region

#Region "Subroutines and Functions"

    Private Sub SetColumnColor(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal UName As String, ByVal jj As Integer, ByVal Bcolor As Drawing.Color, ByVal Fcolor As Drawing.Color)
        Dim style As C1.Win.C1FlexGrid.CellStyle
        Dim n_style As C1.Win.C1FlexGrid.CellStyle
        Try
            ' Data rows start below the fixed header rows. With 1 fixed row and RowCount 3, rows 1
            ' to 3 are painted.
            Dim r1 As Integer = mygridcontrol.Rows.Fixed
            Dim rN As Integer = mygridcontrol.Rows.Fixed + Me.RowCount - 1
            Dim idx As Integer
            For idx = r1 To rN

                ' Falls back to the display style when the cell has no style of its own.
                n_style = mygridcontrol.GetCellStyle(idx, jj)
                If n_style Is Nothing Then
                    n_style = mygridcontrol.GetCellStyleDisplay(idx, jj)
                End If
                'merge the 2 styles  

                'the new style - put default format
                If n_style.Format Is Nothing Then
                    ' An empty format keeps the style name below well formed.
                    n_style.Format = ""
                End If

                ' Cells with the same name and format share one named style, so the colours set
                ' here apply to every cell that uses it.
                If mygridcontrol.Styles("NRMS_xdata" & UName & "_C_" & n_style.Format & "_R_") IsNot Nothing Then
                    style = mygridcontrol.Styles("NRMS_xdata" & UName & "_C_" & n_style.Format & "_R_")
                    style = CellStyleClone(style, n_style)
                Else
                    style = mygridcontrol.Styles.Add("NRMS_xdata" & UName & "_C_" & n_style.Format & "_R_", n_style)
                End If
                style.BackColor = Bcolor
                style.ForeColor = Fcolor
                mygridcontrol.SetCellStyle(idx, jj, style)
            Next
        Catch ex As System.Exception
            ' Any failure ends the loop and shows an error box, so rows already done stay
            ' coloured.
            MessageBox.Show("SetExtendedTableProperties_ColumnColor colorize one column - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
End Namespace
