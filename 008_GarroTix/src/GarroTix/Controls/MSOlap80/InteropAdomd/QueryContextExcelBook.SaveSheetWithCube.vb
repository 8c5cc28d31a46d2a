' Copies a C1FlexGrid built from an OLAP cube query into a new sheet of this C1Excel workbook.
' First, number separators are taken from the cube's locale, falling back to decSeparator or
' DiscoverNumberFormat. Next, a sheet name is chosen that is unique within the book. Rows and
' columns are then sized, and the grid is written in four regions: fixed columns, fixed rows, data
' cells, then the top-left corner. Runs of equal header cells are merged in the fixed regions.
' When bMapPoint is set, the sheet is finally passed to PrepareForMapPoint.
Imports System.Globalization
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace GarroTix.Controls.MSOlap80.InteropAdomd
Partial Public Class QueryContextExcelBook
    Inherits C1XLBook

    ''' <summary>
    ''' Holds the culture built from the cube's locale identifier, or Nothing when that culture
    ''' could not be created.
    ''' </summary>
    Private mvarCubeCulture As CultureInfo

    Public Sub SaveSheet1(ByVal c As Cube, ByRef grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MySheetName As String, Optional ByVal decSeparator As String = Nothing, Optional ByVal bMapPoint As Boolean = False, Optional ByVal columnsToKeep As Dictionary(Of String, List(Of String)) = Nothing)
        Try
            Try
                ' If the cube's locale identifier cannot be turned into a CultureInfo, the catch
                ' clears the culture. The decimal separator then comes from decSeparator when
                ' given, and otherwise from DiscoverNumberFormat.
                mvarCubeCulture = New CultureInfo(c.GetLocaleIdentifier)
                mvarNumberGroupSeparator = mvarCubeCulture.NumberFormat.NumberGroupSeparator
                mvarNumberDecimalSeparator = mvarCubeCulture.NumberFormat.NumberDecimalSeparator
            Catch ex As Exception
                mvarCubeCulture = Nothing
                If decSeparator Is Nothing Then
                    DiscoverNumberFormat(c)
                Else
                    mvarNumberDecimalSeparator = decSeparator
                End If
            End Try

            'Limit sheet name to 30 char
            If MySheetName.Length > 30 Then MySheetName = MySheetName.Substring(0, System.Math.Min(30, MySheetName.Length))

            'Create non existant sheet name
            If Me.Sheets.Count > 0 Then
                ' Sheet names are compared case-insensitively, so "Sales" and "SALES" count as a
                ' clash.
                Dim sNameFound As Boolean = False
                Dim mySheet As XLSheet
                For Each mySheet In Me.Sheets
                    If mySheet.Name.ToUpper.Equals(MySheetName.ToUpper) Then
                        sNameFound = True
                        Exit For
                    End If
                Next
                If sNameFound Then
                    ' On a clash the name is cut to 25 characters and counters are appended. The
                    ' counter is appended to the already extended name, so the tries run "Sales1",
                    ' "Sales12", "Sales123" until one is free.
                    MySheetName = MySheetName.Substring(0, System.Math.Min(25, MySheetName.Length))
                    For k As Integer = 1 To 100000
                        MySheetName &= k.ToString
                        sNameFound = False
                        For l As Integer = 0 To Me.Sheets.Count - 1
                            If Me.Sheets(l).Name.ToUpper.Equals(MySheetName.ToUpper) Then
                                sNameFound = True
                                Exit For
                            End If
                        Next
                        If Not sNameFound Then
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The sheet is added before the cube is checked, so an early exit on a missing cube
            ' still leaves an empty sheet in the book.
            Dim s As XLSheet = Me.Sheets.Add(MySheetName)
            If s Is Nothing Then Exit Sub
            If c Is Nothing Then Exit Sub

            With s
                'Explicitly define the book default font or all column widths and
                'row heights will be wrong. This is because the book default font
                'is used in these calculations but it has an internal default value
                'that is not the WinForms one.
                .Book.DefaultFont = grid.Font

                'Set the default sizes:
                .DefaultRowHeight = C1XLBook.PixelsToTwips(grid.Rows.DefaultSize)
                .DefaultColumnWidth = C1XLBook.PixelsToTwips(grid.Cols.DefaultSize)
            End With
            Dim i, j As Integer
            Dim cr As C1.Win.C1FlexGrid.CellRange
            Dim cell As C1.C1Excel.XLCell
            Dim sameCount As Integer
            Dim rgn As C1.C1Excel.XLCellRange
            Dim cols As C1.C1Excel.XLColumn
            Dim rows As C1.C1Excel.XLRow

            Dim style As C1.C1Excel.XLStyle = Nothing

            ' mvarStyles is replaced by an empty Hashtable on each call, before any
            ' GetStyleFromFlexCell call in this method.
            mvarStyles = New Hashtable
            For i = 0 To grid.Rows.Count - 1
                'Set row height
                rows = New C1.C1Excel.XLRow
                ' Row height is copied only when the grid row has a display style; otherwise the
                ' sheet's default row height applies. Visibility is always copied.
                If Not grid.Rows(i) Is Nothing Then
                    If Not grid.Rows(i).StyleDisplay Is Nothing Then
                        rows.Height = PixelsToTwips(grid.Rows(i).Height)
                    End If
                End If
                rows.Visible = grid.Rows(i).Visible
                s.Rows.Add(rows)
            Next i

            For j = 0 To grid.Cols.Count - 1
                'Set columns width
                cols = New C1.C1Excel.XLColumn
                cols.Visible = grid.Cols(j).Visible
                s.Columns.Add(cols)
                ' The width is set through s.Columns(j) after the add, so grid column j maps to
                ' sheet column j. Each column gets its own new XLStyle.
                s.Columns(j).Width = PixelsToTwips(grid.Cols(j).Width)
                style = New C1.C1Excel.XLStyle(Me)
                cols.Style = style
            Next j

            ' Fixed (header) columns are written below the fixed rows, and each cell gets a style
            ' under key "C".
            If grid.Cols.Fixed > 0 Then
                For j = 0 To grid.Cols.Fixed - 1
                    For i = grid.Rows.Fixed To grid.Rows.Count - 1
                        cr = grid.GetCellRange(i, j)
                        If Not cr.IsValid Then Continue For
                        System.Diagnostics.Debug.Print(i.ToString)
                        cell = s(i, j)
                        SetCellValue(cr, cell, True, False)
                        style = GetStyleFromFlexCell(cr.StyleDisplay, "C", cr.StyleDisplay.Format)
                        If Not style Is Nothing Then
                            cell.Style = style
                        End If
                        sameCount = CountSameRows(grid, i, j)
                        ' A vertical merge is added only at the start of a run of equal rows. For
                        ' example, if rows 3–5 match, then at i=3 sameCount is 3 and rows 3..5 are
                        ' merged. At i=4 sameCount is 2 and CountSameRows at row 3 gives 3, which
                        ' equals 2+1, so no second region is added.
                        If sameCount > 1 AndAlso (i = grid.Rows.Fixed OrElse CountSameRows(grid, i - 1, j) <> sameCount + 1) Then
                            rgn = New C1.C1Excel.XLCellRange(i, i + sameCount - 1, j, j)
                            If Not s.MergedCells.Contains(rgn) Then
                                s.MergedCells.Add(rgn)
                            End If
                        End If
                    Next i
                Next j
            End If

            ' Fixed (header) rows are written to the right of the fixed columns with style key
            ' "R", and equal adjacent cells are merged horizontally.
            If grid.Rows.Fixed > 0 Then
                For i = 0 To grid.Rows.Fixed - 1
                    For j = grid.Cols.Fixed To grid.Cols.Count - 1
                        cr = grid.GetCellRange(i, j)
                        cell = s(i, j)
                        SetCellValue(cr, cell, True, False)
                        style = GetStyleFromFlexCell(cr.StyleDisplay, "R", cr.StyleDisplay.Format)
                        If Not style Is Nothing Then
                            cell.Style = style
                        End If
                        sameCount = CountSameCols(grid, i, j)
                        ' Same run-start test as for columns: merge only when j is the first data
                        ' column or the cell to the left does not extend this run by one.
                        If sameCount > 1 AndAlso (j = grid.Cols.Fixed OrElse CountSameCols(grid, i, j - 1) <> sameCount + 1) Then
                            rgn = New C1.C1Excel.XLCellRange(i, i, j, j + sameCount - 1)
                            If Not s.MergedCells.Contains(rgn) Then
                                s.MergedCells.Add(rgn)
                            End If
                        End If
                    Next j
                Next i
            End If

            Dim isValue As Boolean = True
            Dim o As Object = Nothing
            If grid.Rows.Count > 0 AndAlso grid.Cols.Count > 0 Then
                For i = grid.Rows.Fixed To grid.Rows.Count - 1
                    For j = grid.Cols.Fixed To grid.Cols.Count - 1
                        ' User data attached to a cell takes precedence over its displayed data.
                        ' isValue records which source was used and later selects the formatting
                        ' path.
                        If Not grid.GetUserData(i, j) Is Nothing Then
                            isValue = True
                            o = grid.GetUserData(i, j)
                        Else
                            isValue = False
                            o = grid.GetData(i, j)
                        End If
                        Try
                            ' Conversion happens only when isValue differs from whether the text
                            ' parses as a date. User data that does not parse as a date, or
                            ' display data that does, goes on to the numeric check.
                            If Not o Is Nothing AndAlso isValue <> Date.TryParse(o.ToString, Nothing) Then
                                'Numero
                                If IsNumeric(o) Then
                                    If Application.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
                                        ' Under a culture whose decimal separator is ",", the text
                                        ' is rewritten before conversion. For example, "1.5"
                                        ' becomes "1,5" and converts to 1.5.
                                        o = Convert.ToDouble(o.ToString.Replace(".", ","))
                                    Else
                                        o = Convert.ToDouble(o)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Errors here are shown per cell, labelled CP1 to CP4, and the loop
                            ' goes on with the next cell.
                            MessageBox.Show(ex.Message, "CP1", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                        cr = grid.GetCellRange(i, j)
                        cell = s(i, j)
                        Try
                            ' User-data cells get a format from GetFormat with the displayed text
                            ' and the value. Display-data cells get the current culture's short
                            ' date pattern when the value is a date, and no format otherwise.
                            If isValue Then
                                If cr.DataDisplay = "" Then
                                    style = Nothing
                                    style = GetStyleFromFlexCell(cr.StyleDisplay, "D", GetFormat(cr.DataDisplay, o, False, ""))
                                Else
                                    style = GetStyleFromFlexCell(cr.StyleDisplay, "D", GetFormat(cr.DataDisplay, o, False, ""))
                                End If
                            Else
                                Try
                                    If Not o Is Nothing AndAlso IsDate(o) Then
                                        style = GetStyleFromFlexCell(cr.StyleDisplay, "D", CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                                    Else
                                        style = GetStyleFromFlexCell(cr.StyleDisplay, "D", "")
                                    End If
                                Catch ex As Exception
                                    MessageBox.Show(ex.Message, "CP2", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If

                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "CP3", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        Try
                            ' The value is written before the style, and a Nothing style leaves
                            ' the cell's existing style in place.
                            cell.Value = o
                            If Not style Is Nothing Then
                                cell.Style = style
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "CP4", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    Next j
                Next i
            End If

            If grid.Rows.Count > 0 AndAlso grid.Cols.Count > 0 Then
                'Data Values (20060717)
                For i = grid.Rows.Fixed To grid.Rows.Count - 1
                    ' This loop starts at Cols.Fixed + Cols.Count, which is past the last grid
                    ' column, so its bounds give no iterations.
                    For j = grid.Cols.Fixed + grid.Cols.Count To grid.Cols.Fixed + grid.Cols.Count - 1
                        cr = grid.GetCellRange(i, j)
                        cell = s(i, j)
                        SetCellValue(cr, cell, True, False)
                        style = GetStyleFromFlexCell(cr.StyleDisplay, "DR", GetFormat(cr.DataDisplay, Nothing, False, ""))
                        If Not style Is Nothing Then
                            cell.Style = style
                        End If
                    Next j
                Next i
            End If

            ' The top-left corner (fixed rows × fixed columns) is written last with style key
            ' "RC".
            If grid.Rows.Fixed > 0 Then
                For i = 0 To grid.Rows.Fixed - 1
                    For j = 0 To grid.Cols.Fixed - 1
                        cr = grid.GetCellRange(i, j)
                        cell = s(i, j)
                        SetCellValue(cr, cell, True, False)
                        style = GetStyleFromFlexCell(cr.StyleDisplay, "RC", cr.StyleDisplay.Format)
                        If Not style Is Nothing Then
                            cell.Style = style
                        End If
                        ' Corner cells with empty display text take the back color of the grid's
                        ' "TableRowHeaderStyle" style, if that style exists.
                        If Not cr.DataDisplay Is Nothing AndAlso cr.DataDisplay = "" Then
                            If Not grid.Styles("TableRowHeaderStyle") Is Nothing Then
                                cell.Style.BackColor = grid.Styles("TableRowHeaderStyle").BackColor
                            End If
                        End If

                        sameCount = CountSameCols(grid, i, j)
                        ' Horizontal merges in the corner use column 0 as the run start, because
                        ' this region begins at the sheet's first column.
                        If sameCount > 1 AndAlso (j = 0 OrElse CountSameCols(grid, i, j - 1) <> sameCount + 1) Then
                            rgn = New C1.C1Excel.XLCellRange(i, i, j, j + sameCount - 1)
                            If Not s.MergedCells.Contains(rgn) Then
                                s.MergedCells.Add(rgn)
                            End If
                        End If
                    Next j
                Next i
            End If

            ' columnsToKeep is passed through unchanged and is used only on the MapPoint path.
            If bMapPoint Then PrepareForMapPoint(grid, s, columnsToKeep)

        Catch ex As Exception
            ' Any exception not caught per cell ends the export here. The sheet keeps whatever was
            ' written up to that point.
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

End Class
End Namespace
