' Copies a C1FlexGrid into a new worksheet of this C1XLBook and probes an OLAP cube for its number
' separators. Each save method first picks a sheet name not already used in the book and copies
' row heights, column widths and visibility. It then writes cells in four passes: row headers,
' column headers, data, and the top-left corner. Every cell gets its value from SetCellValue and a
' cached style from GetStyleFromFlexCell. Runs of equal header values are merged using
' CountSameRows and CountSameCols. The style cache mvarStyles is rebuilt at the start of each
' save, while DiscoverNumberFormat only fills the two separator fields.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports Microsoft.Win32

Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports C1.C1Preview
Imports C1.Win.C1Input


Imports GarroTix.Controls.MSOlap80.InteropAdomd.UI
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Utility
Imports GarroTix.Controls.MSOlap80.ErrorInfo
Imports GarroTix.InteropAdomdDesigner
Imports GarroTix.Controls.MSOlap80.AdomdInterop.Server
Imports GarroTix.Orion.Core
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.MSOlap80.AdomdInterop.Parser

Namespace GarroTix.Controls.MSOlap80.InteropAdomd


    Partial Public Class QueryContextExcelBook
        Inherits C1XLBook

        ''' <summary>
        ''' Cache of sheet styles keyed by "kind|ARGB back color|format". GetStyleFromFlexCell fills
        ''' it, and each save method replaces it with an empty table before writing cells.
        ''' </summary>
        Private mvarStyles As Hashtable
        ''' <summary>
        ''' DiscoverNumberFormat sets this field and the decimal separator as a pair: either ","
        ''' with "." or "." with ",".
        ''' </summary>
        Private mvarNumberGroupSeparator As String  '1.000,00 vs  1,000.00
        Private mvarNumberDecimalSeparator As String   '1.000,00 vs  1,000.00

        ''' <summary>
        ''' These public fields are the storage behind the DaLiDa… properties below, so writing a
        ''' field or its property changes the same value.
        ''' </summary>
        Public DaLiBorder As Boolean
        Public DaLiSpanamRow As Boolean
        Public DaLiSpanamColumn As Boolean


        ''' <summary>
        ''' Exports the grid like SaveSheet, but first makes every grid row visible, so hidden rows
        ''' come out visible in the sheet. It has no MapPoint step. Errors are shown in a message
        ''' box instead of being thrown.
        ''' </summary>
        Public Sub SaveSheetForDistibutionAnalysis(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                ByVal MySheetName As String)
            Dim iCol, iRow, iSpan As Integer
            Dim cr As CellRange
            Dim cell As XLCell
            Dim cellRange As XLCellRange
            Dim xlColumn As XLColumn
            Dim xlRow As XLRow
            Dim xlSheet As XLSheet
            Dim xlStyle As XLStyle

            Dim number As Integer
            Dim SheetExists As Boolean
            Try
                ' Names longer than 30 characters are cut to 30 before the duplicate check, so the
                ' check compares the name that will actually be used.
                If MySheetName.Length > 30 Then MySheetName = MySheetName.Substring(0, System.Math.Min(30, MySheetName.Length))

                If Me.Sheets.Count > 0 Then
                    SheetExists = False

                    For Each xlSheet In Me.Sheets
                        ' This check ignores case, and so does the suffix search below.
                        If xlSheet.Name.ToUpper().Equals(MySheetName.ToUpper()) Then
                            SheetExists = True
                            Exit For
                        End If
                    Next

                    If SheetExists Then
                        ' On a clash the base name is cut to 25 characters, so a suffix of up to
                        ' five digits keeps the name within 30. For example, with "Sales" taken,
                        ' the loop tries "Sales1", then "Sales2", and so on, taking the first name
                        ' no sheet has in any letter case.
                        MySheetName = MySheetName.Substring(0, System.Math.Min(25, MySheetName.Length))

                        For number = 1 To 100000
                            Dim NewSheetNAme As String = MySheetName & number.ToString()

                            SheetExists = False

                            For j As Integer = 0 To Me.Sheets.Count - 1
                                If Me.Sheets(j).Name.ToUpper().Equals(NewSheetNAme.ToUpper()) Then
                                    SheetExists = True
                                    Exit For
                                End If
                            Next

                            If SheetExists = False Then
                                MySheetName = NewSheetNAme
                                Exit For
                            End If
                        Next

                    End If
                End If

                xlSheet = Me.Sheets.Add(MySheetName)
                ' If the sheet cannot be added, the method returns without writing anything.
                If xlSheet Is Nothing Then Exit Sub

                With xlSheet
                    ' DefaultFont belongs to the book rather than the sheet, so each save resets
                    ' the font for the whole book to the font of the grid being saved.
                    .Book.DefaultFont = MyGridControl.Font
                    .DefaultRowHeight = C1XLBook.PixelsToTwips(MyGridControl.Rows.DefaultSize)
                    .DefaultColumnWidth = C1XLBook.PixelsToTwips(MyGridControl.Cols.DefaultSize)
                End With
                ' A fresh cache for each save means styles are shared only among cells of the
                ' sheet being written now.
                Me.mvarStyles = New Hashtable

                With MyGridControl
                    ' All rows are forced visible inside BeginUpdate/EndUpdate so the grid
                    ' repaints once. As a result, the Visible value copied into each XLRow below
                    ' is always True here.
                    .BeginUpdate()
                    For iRow = 0 To .Rows.Count - 1
                        .Rows(iRow).Visible = True
                    Next
                    .EndUpdate()
                End With

                For iRow = 0 To MyGridControl.Rows.Count - 1
                    xlRow = New XLRow
                    If Not (MyGridControl.Rows(iRow) Is Nothing) Then
                        If Not MyGridControl.Rows(iRow).StyleDisplay Is Nothing Then
                            ' The height is copied only when the row has a display style.
                            ' Otherwise the row keeps the sheet default set above.
                            xlRow.Height = C1XLBook.PixelsToTwips(MyGridControl.Rows(iRow).Height)
                        End If
                    End If
                    xlRow.Visible = MyGridControl.Rows(iRow).Visible
                    xlSheet.Rows.Add(xlRow)
                Next

                For iCol = 0 To MyGridControl.Cols.Count - 1
                    xlColumn = New XLColumn
                    xlColumn.Visible = MyGridControl.Cols(iCol).Visible
                    xlSheet.Columns.Add(xlColumn)
                    ' The width is set through the index, which matches iCol because the sheet
                    ' started empty and columns are appended in grid order.
                    xlSheet.Columns(iCol).Width = C1XLBook.PixelsToTwips(MyGridControl.Cols(iCol).Width)

                    ' Each column gets its own new, empty style instead of a shared one.
                    xlStyle = New XLStyle(Me)
                    xlColumn.Style = xlStyle
                Next



                'header
                If MyGridControl.Cols.Fixed > 0 Then
                    For iCol = 0 To MyGridControl.Cols.Fixed - 1
                        For iRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)
                            xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "C", cr.StyleDisplay.Format)
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle

                            ' Only the first row of a run of equal values starts a merge. If the
                            ' row above belongs to the same run, its count is exactly one more.
                            ' For example, if rows 2–4 hold "A" and row 2 is the first scrolling
                            ' row, row 2 merges 2–4, and row 3 (count 2) is skipped because row
                            ' 2's count is 3.
                            iSpan = CountSameRows(MyGridControl, iRow, iCol)
                            If iSpan > 1 AndAlso (iRow = MyGridControl.Rows.Fixed OrElse CountSameRows(MyGridControl, iRow - 1, iCol) <> iSpan + 1) Then
                                cellRange = New XLCellRange(iRow, iRow + iSpan - 1, iCol, iCol)
                                If Not xlSheet.MergedCells.Contains(cellRange) Then
                                    xlSheet.MergedCells.Add(cellRange)
                                End If
                            End If
                        Next
                    Next
                End If

                ' This pass covers fixed rows against the scrolling columns, merging equal values
                ' horizontally.
                If MyGridControl.Rows.Fixed > 0 Then
                    For iRow = 0 To MyGridControl.Rows.Fixed - 1
                        For iCol = MyGridControl.Cols.Fixed To MyGridControl.Cols.Count - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)
                            xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "R", cr.StyleDisplay.Format)
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle

                            ' The same first-of-run test as for rows, applied across columns. A
                            ' cell whose left neighbour has a count one higher is inside a run
                            ' that was already merged.
                            iSpan = CountSameCols(MyGridControl, iRow, iCol)
                            If iSpan > 1 AndAlso (iCol = MyGridControl.Cols.Fixed OrElse CountSameCols(MyGridControl, iRow, iCol - 1) <> iSpan + 1) Then
                                cellRange = New XLCellRange(iRow, iRow, iCol, iCol + iSpan - 1)
                                If Not xlSheet.MergedCells.Contains(cellRange) Then
                                    xlSheet.MergedCells.Add(cellRange)
                                End If
                            End If
                        Next
                    Next
                End If

                If MyGridControl.Rows.Count > 0 AndAlso MyGridControl.Cols.Count > 0 Then
                    For iRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                        For iCol = MyGridControl.Cols.Fixed To MyGridControl.Cols.Count - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)

                            ' A format set on the grid cell's own style wins. Otherwise GetFormat
                            ' works out a format from the text the grid shows.
                            If Not cr.Style Is Nothing AndAlso Not String.IsNullOrEmpty(cr.Style.Format) Then
                                xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "D", cr.Style.Format)
                            Else
                                xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "D", GetFormat(cr.DataDisplay, Nothing, False, ""))
                            End If
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle
                        Next
                    Next
                End If

                ' This pass covers the corner where fixed rows meet fixed columns. The run can
                ' extend past the last fixed column, because CountSameCols stops only at the
                ' grid's last column.
                If MyGridControl.Rows.Fixed > 0 Then
                    For iRow = 0 To MyGridControl.Rows.Fixed - 1
                        For iCol = 0 To MyGridControl.Cols.Fixed - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)
                            xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "RC", GetFormat(cr.DataDisplay, Nothing, False, ""))
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle
                            iSpan = CountSameCols(MyGridControl, iRow, iCol)
                            ' Here the run start is checked against column 0, because this pass
                            ' begins at the first column rather than the first scrolling one.
                            If iSpan > 1 AndAlso (iCol = 0 OrElse CountSameCols(MyGridControl, iRow, iCol - 1) <> iSpan + 1) Then
                                cellRange = New XLCellRange(iRow, iRow, iCol, iCol + iSpan - 1)
                                If Not xlSheet.MergedCells.Contains(cellRange) Then
                                    xlSheet.MergedCells.Add(cellRange)
                                End If
                            End If
                        Next
                    Next
                End If

            Catch exc As Exception
                ' The error message is shown and not rethrown. A sheet added before the failure
                ' stays in the book, partly filled.
                MessageBox.Show(exc.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Reads and writes the public field DaLiBorder directly, with no other effect.
        ''' </summary>
        Public Property DaLiDaPrenesemBordere() As Boolean
            Get
                Return Me.DaLiBorder
            End Get
            Set(ByVal Value As Boolean)
                Me.DaLiBorder = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the public field DaLiSpanamRow directly.
        ''' </summary>
        Public Property DaLiDaSpanamRow() As Boolean
            Get
                Return Me.DaLiSpanamRow
            End Get
            Set(ByVal Value As Boolean)
                Me.DaLiSpanamRow = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the public field DaLiSpanamColumn directly.
        ''' </summary>
        Public Property DaLiDaSpanamColumn() As Boolean
            Get
                Return Me.DaLiSpanamColumn
            End Get
            Set(ByVal Value As Boolean)
                Me.DaLiSpanamColumn = Value
            End Set
        End Property

        ''' <summary>
        ''' Finds the server's number separators by asking the cube to format a known value. The
        ''' query defines a measure equal to 1 with format '#.0', so the server returns either "1.0"
        ''' or "1,0".
        ''' </summary>
        Public Sub DiscoverNumberFormat(ByVal c As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
            Try
                ' The cube name is placed between square brackets in the FROM clause, and cell
                ' properties are requested so FormattedValue is filled.
                Dim cs As Microsoft.AnalysisServices.AdomdClient.CellSet = c.GetCellSet("with member [Measures].[A_A] as '1', FORMAT_STRING = '#.0' SELECT { [Measures].[A_A]} ON COLUMNS FROM [" & c.Name & "] CELL PROPERTIES VALUE, FORMATTED_VALUE, FORMAT_STRING", Nothing)

                ' The dot-decimal defaults stand whenever the cell set or its first cell is
                ' missing, or the formatted text is anything other than "1,0".
                mvarNumberDecimalSeparator = "."
                mvarNumberGroupSeparator = ","
                If Not cs Is Nothing Then
                    If Not cs.Item(0) Is Nothing Then
                        ' "1,0" means the server uses a comma for decimals, so the grouping
                        ' separator is taken to be the dot.
                        If cs.Item(0).FormattedValue = "1,0" Then
                            mvarNumberDecimalSeparator = ","
                            mvarNumberGroupSeparator = "."
                        End If
                    End If
                End If
            Catch ex As Exception
                ' If GetCellSet throws, both separator fields keep whatever they held before,
                ' because they are assigned only after the query returns.
                Ostalo.E(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the grid into a new sheet, keeping each grid row's visibility. When bMapPoint is
        ''' set, it then calls PrepareForMapPoint with columnsToKeep. Errors are shown in a message
        ''' box instead of being thrown.
        ''' </summary>
        Public Sub SaveSheet(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                ByVal MySheetName As String, Optional ByVal bMapPoint As Boolean = False, Optional columnsToKeep As Dictionary(Of String, List(Of String)) = Nothing)
            Dim iCol, iRow, iSpan As Integer
            Dim cr As CellRange
            Dim cell As XLCell
            Dim cellRange As XLCellRange
            Dim xlColumn As XLColumn
            Dim xlRow As XLRow
            Dim xlSheet As XLSheet
            Dim xlStyle As XLStyle

            Dim number As Integer
            Dim SheetExists As Boolean
            Dim myFormat As String
            Try
                ' Naming follows the same rule as the distribution-analysis export: cut to 30
                ' characters, then to 25 plus the first free numeric suffix on a case-insensitive
                ' clash.
                If MySheetName.Length > 30 Then MySheetName = MySheetName.Substring(0, System.Math.Min(30, MySheetName.Length))

                If Me.Sheets.Count > 0 Then
                    SheetExists = False

                    For Each xlSheet In Me.Sheets
                        ' This check ignores case, and so does the suffix search below.
                        If xlSheet.Name.ToUpper().Equals(MySheetName.ToUpper()) Then
                            SheetExists = True
                            Exit For
                        End If
                    Next

                    If SheetExists Then
                        MySheetName = MySheetName.Substring(0, System.Math.Min(25, MySheetName.Length))

                        For number = 1 To 100000
                            Dim NewSheetNAme As String = MySheetName & number.ToString()

                            SheetExists = False

                            For j As Integer = 0 To Me.Sheets.Count - 1
                                If Me.Sheets(j).Name.ToUpper().Equals(NewSheetNAme.ToUpper()) Then
                                    SheetExists = True
                                    Exit For
                                End If
                            Next

                            If SheetExists = False Then
                                MySheetName = NewSheetNAme
                                Exit For
                            End If
                        Next

                    End If
                End If

                xlSheet = Me.Sheets.Add(MySheetName)
                If xlSheet Is Nothing Then Exit Sub

                With xlSheet
                    .Book.DefaultFont = MyGridControl.Font
                    .DefaultRowHeight = C1XLBook.PixelsToTwips(MyGridControl.Rows.DefaultSize)
                    .DefaultColumnWidth = C1XLBook.PixelsToTwips(MyGridControl.Cols.DefaultSize)
                End With
                Me.mvarStyles = New Hashtable

                ' Unlike SaveSheetForDistibutionAnalysis, rows are not made visible first, so rows
                ' hidden in the grid are written hidden.
                For iRow = 0 To MyGridControl.Rows.Count - 1
                    xlRow = New XLRow
                    If Not (MyGridControl.Rows(iRow) Is Nothing) Then
                        If Not MyGridControl.Rows(iRow).StyleDisplay Is Nothing Then
                            xlRow.Height = C1XLBook.PixelsToTwips(MyGridControl.Rows(iRow).Height)
                        End If
                    End If
                    xlRow.Visible = MyGridControl.Rows(iRow).Visible
                    xlSheet.Rows.Add(xlRow)
                Next

                For iCol = 0 To MyGridControl.Cols.Count - 1
                    xlColumn = New XLColumn
                    xlColumn.Visible = MyGridControl.Cols(iCol).Visible
                    xlSheet.Columns.Add(xlColumn)
                    xlSheet.Columns(iCol).Width = C1XLBook.PixelsToTwips(MyGridControl.Cols(iCol).Width)

                    xlStyle = New XLStyle(Me)
                    xlColumn.Style = xlStyle
                Next



                'header
                If MyGridControl.Cols.Fixed > 0 Then
                    ' Row headers: each cell's value and "C" style come from the grid, and equal
                    ' values are merged down the column from the first row of each run.
                    For iCol = 0 To MyGridControl.Cols.Fixed - 1
                        For iRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)
                            xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "C", cr.StyleDisplay.Format)
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle

                            iSpan = CountSameRows(MyGridControl, iRow, iCol)
                            If iSpan > 1 AndAlso (iRow = MyGridControl.Rows.Fixed OrElse CountSameRows(MyGridControl, iRow - 1, iCol) <> iSpan + 1) Then
                                cellRange = New XLCellRange(iRow, iRow + iSpan - 1, iCol, iCol)
                                If Not xlSheet.MergedCells.Contains(cellRange) Then
                                    xlSheet.MergedCells.Add(cellRange)
                                End If
                            End If
                        Next
                    Next
                End If

                If MyGridControl.Rows.Fixed > 0 Then
                    For iRow = 0 To MyGridControl.Rows.Fixed - 1
                        ' Column headers: the "R" kind keeps their cached styles apart from data
                        ' styles that have the same color and format.
                        For iCol = MyGridControl.Cols.Fixed To MyGridControl.Cols.Count - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)
                            xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "R", cr.StyleDisplay.Format)
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle

                            iSpan = CountSameCols(MyGridControl, iRow, iCol)
                            If iSpan > 1 AndAlso (iCol = MyGridControl.Cols.Fixed OrElse CountSameCols(MyGridControl, iRow, iCol - 1) <> iSpan + 1) Then
                                cellRange = New XLCellRange(iRow, iRow, iCol, iCol + iSpan - 1)
                                If Not xlSheet.MergedCells.Contains(cellRange) Then
                                    xlSheet.MergedCells.Add(cellRange)
                                End If
                            End If
                        Next
                    Next
                End If

                If MyGridControl.Rows.Count > 0 AndAlso MyGridControl.Cols.Count > 0 Then
                    For iRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                        For iCol = MyGridControl.Cols.Fixed To MyGridControl.Cols.Count - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)

                            ' The grid's own format is used when present, and otherwise one
                            ' inferred from the shown text.
                            If Not cr.Style Is Nothing AndAlso Not String.IsNullOrEmpty(cr.Style.Format) Then
                                xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "D", cr.Style.Format)
                            Else

                                myFormat = ""
                                myFormat = GetFormat(cr.DataDisplay, Nothing, False, "")
                                ' A derived format named "percentage" in any letter case is
                                ' swapped for "p" before the style is built.
                                If myFormat.ToLower() = "percentage" Then
                                    myFormat = "p"
                                End If
                                xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "D", myFormat)
                            End If
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle
                        Next
                    Next
                End If

                If MyGridControl.Rows.Fixed > 0 Then
                    For iRow = 0 To MyGridControl.Rows.Fixed - 1
                        ' Corner cells get the "RC" kind and merge to the right the same way as in
                        ' the distribution-analysis export.
                        For iCol = 0 To MyGridControl.Cols.Fixed - 1
                            cr = MyGridControl.GetCellRange(iRow, iCol)
                            cell = xlSheet(iRow, iCol)
                            SetCellValue(cr, cell, True, False)
                            xlStyle = GetStyleFromFlexCell(cr.StyleDisplay, "RC", GetFormat(cr.DataDisplay, Nothing, False, ""))
                            If Not xlStyle Is Nothing Then cell.Style = xlStyle
                            iSpan = CountSameCols(MyGridControl, iRow, iCol)
                            If iSpan > 1 AndAlso (iCol = 0 OrElse CountSameCols(MyGridControl, iRow, iCol - 1) <> iSpan + 1) Then
                                cellRange = New XLCellRange(iRow, iRow, iCol, iCol + iSpan - 1)
                                If Not xlSheet.MergedCells.Contains(cellRange) Then
                                    xlSheet.MergedCells.Add(cellRange)
                                End If
                            End If
                        Next
                    Next
                End If

                ' This call runs last, so PrepareForMapPoint receives the sheet with all values,
                ' styles and merges already written.
                If bMapPoint Then
                    PrepareForMapPoint(MyGridControl, xlSheet, columnsToKeep)
                End If

            Catch exc As Exception
                MessageBox.Show(exc.Message)
            End Try
        End Sub

#Region " Cell helpers "

        ''' <summary>
        ''' Writes the grid cell into the sheet cell: its number when MyKeepNumbers is set and the cell
        ''' holds one (unless MyAsText), otherwise the text the grid shows.
        ''' </summary>
        Private Sub SetCellValue(ByVal MyCellRange As CellRange, ByVal MyXLCell As XLCell, ByVal MyKeepNumbers As Boolean, ByVal MyAsText As Boolean)
            Dim MyData As Object = MyCellRange.Data
            ' A number is stored only when the data is a non-string numeric value. Numeric text
            ' stays text. For example, data 1234.5 shown as "1,234.50" stores 1234.5, while a
            ' string "12" stores the shown "12". Every caller here passes True, False.
            If MyKeepNumbers AndAlso Not MyAsText AndAlso Not MyData Is Nothing AndAlso Not TypeOf MyData Is String AndAlso IsNumeric(MyData) Then
                MyXLCell.Value = MyData
            Else
                MyXLCell.Value = MyCellRange.DataDisplay
            End If
        End Sub

        ''' <summary>
        ''' The sheet style for a grid style of one kind ("C" row header, "R" column header, "RC"
        ''' corner, "D"/"DR" data) and number format. Equal styles are shared through mvarStyles.
        ''' </summary>
        Private Function GetStyleFromFlexCell(ByVal MyStyle As CellStyle, ByVal MyKind As String, ByVal MyFormat As String) As XLStyle
            ' With no grid style it returns Nothing, and callers leave the cell's style as it was.
            If MyStyle Is Nothing Then Return Nothing
            If mvarStyles Is Nothing Then mvarStyles = New Hashtable
            ' The key joins the kind, the ARGB value and the format. For example, a white data
            ' cell with format "#,##0.00" gives "D|-1|#,##0.00", so every such cell in the sheet
            ' shares one XLStyle.
            Dim MyKey As String = MyKind & "|" & MyStyle.BackColor.ToArgb().ToString() & "|" & MyFormat
            If mvarStyles.ContainsKey(MyKey) Then Return CType(mvarStyles(MyKey), XLStyle)
            Dim MyXLStyle As New XLStyle(Me)
            ' Only the back color and a non-empty number format are copied into the sheet style.
            ' Font, alignment and borders are not set here.
            MyXLStyle.BackColor = MyStyle.BackColor
            If Not String.IsNullOrEmpty(MyFormat) Then MyXLStyle.Format = MyFormat
            mvarStyles.Add(MyKey, MyXLStyle)
            Return MyXLStyle
        End Function

        ''' <summary>
        ''' The number format for a cell: the grid's own format when it has one, otherwise one read
        ''' from the shown text (group separator, decimals, percent). "" for text that is no number.
        ''' </summary>
        Private Function GetFormat(ByVal MyDisplay As String, ByVal MyValue As Object, ByVal MyIsFormatted As Boolean, ByVal MyGridFormat As String) As String
            ' A non-empty grid format is returned unchanged. Every caller here passes "", so the
            ' format is inferred from the display text.
            If Not String.IsNullOrEmpty(MyGridFormat) Then Return MyGridFormat
            If String.IsNullOrEmpty(MyDisplay) Then Return ""
            Dim MyText As String = MyDisplay.Trim
            Dim IsPercent As Boolean = MyText.EndsWith("%")
            ' A trailing "%" is removed before the numeric check and added back to the format at
            ' the end. For example, "12.5%" becomes "0.0%".
            If IsPercent Then MyText = MyText.TrimEnd("%"c).Trim
            If Not IsNumeric(MyText) Then Return ""
            Dim MyNumberFormat As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat
            Dim MyDecimals As Integer = 0
            ' Separators come from the current culture, not from the fields set by
            ' DiscoverNumberFormat. For example, in en-US "1,234.50" has its last "." at index 5,
            ' giving 8 − 5 − 1 = 2 decimals. The "," then selects "#,##0", so the result is
            ' "#,##0.00".
            Dim MyPoint As Integer = MyText.LastIndexOf(MyNumberFormat.NumberDecimalSeparator)
            If MyPoint >= 0 Then MyDecimals = MyText.Length - MyPoint - MyNumberFormat.NumberDecimalSeparator.Length
            Dim MyFormat As String = If(MyText.Contains(MyNumberFormat.NumberGroupSeparator), "#,##0", "0")
            If MyDecimals > 0 Then MyFormat &= "." & New String("0"c, MyDecimals)
            If IsPercent Then MyFormat &= "%"
            Return MyFormat
        End Function

        ''' <summary>
        ''' How many cells from (nRow, nCol) down hold the same value, that one included.
        ''' </summary>
        Private Function CountSameRows(ByVal MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal nRow As Integer, ByVal nCol As Integer) As Integer
            Dim iCount As Integer = 1
            ' The count starts at 1 and grows while the next cell down has equal data, stopping at
            ' the last grid row. For example, values A, A, A, B at rows 2–5 give 3 from row 2 and
            ' 2 from row 3. Two empty cells count as equal, so blank runs merge too.
            Do While nRow + iCount <= MyGridControl.Rows.Count - 1 AndAlso Object.Equals(MyGridControl.GetData(nRow, nCol), MyGridControl.GetData(nRow + iCount, nCol))
                iCount += 1
            Loop
            Return iCount
        End Function

        ''' <summary>
        ''' How many cells from (nRow, nCol) to the right hold the same value, that one included.
        ''' </summary>
        Private Function CountSameCols(ByVal MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal nRow As Integer, ByVal nCol As Integer) As Integer
            Dim iCount As Integer = 1
            ' The same count across columns: it stops at the first differing cell or the grid's
            ' last column, even if that is past the fixed columns.
            Do While nCol + iCount <= MyGridControl.Cols.Count - 1 AndAlso Object.Equals(MyGridControl.GetData(nRow, nCol), MyGridControl.GetData(nRow, nCol + iCount))
                iCount += 1
            Loop
            Return iCount
        End Function

#End Region

    End Class

End Namespace
