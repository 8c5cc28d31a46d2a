' Assigns a data type and a display format to each data column of a C1FlexGrid that holds a query
' result. Each choice comes from the query measure found for that column and a one-letter mode.
' The two variants differ only in how they find the measure: the full-view one asks
' GetMeasureForColumnFullView for the column, and the partial-view one asks GetFastQueryMeasure
' for that column's cell in the first data row. Both walk mvarColumnCount columns starting after
' the mvarFixedColumnCount fixed columns, so those fields must match the grid before a call. After
' the data columns, the fixed header columns except column 0 are reset to plain text.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports ADODB
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdDimensionSource
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult


    ''' <summary>
    ''' Formats the full view. Mode "" keeps each measure's own format. "%" shows numeric measures
    ''' as two-decimal percentages, and "I" shows them as whole numbers. "D" keeps the measure's own
    ''' format at its first column and uses percentages for its later columns. Any other
    ''' FormatString leaves the data columns untouched, and only the fixed-column pass at the end
    ''' runs.
    ''' </summary>
    Private Sub SetFullViewFilterFormatedView(ByRef ThisControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal FormatString As String = "")
        Dim CurrentMeasure As QueryMeasure = Nothing
        Dim CurrentColumn As Integer = 0
        Dim ColumnPosition As Integer = 0

        ' Data columns begin right after the fixed ones; with 2 fixed and 3 data columns, columns
        ' 2, 3 and 4 are set.
        ColumnPosition = mvarFixedColumnCount
        If FormatString = "" Then
            For CurrentColumn = 0 To mvarColumnCount - 1
                CurrentMeasure = GetMeasureForColumnFullView(ThisControl, ColumnPosition)

                ' A column with no measure found falls back to Decimal with two decimals, so its
                ' values still display as numbers.
                If Not CurrentMeasure Is Nothing Then

                    ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                    ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                Else
                    ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                    ThisControl.Cols(ColumnPosition).Format = "#0.00"
                End If

                ColumnPosition = ColumnPosition + 1
            Next

        ElseIf FormatString = "%" Then
            For CurrentColumn = 0 To mvarColumnCount - 1
                CurrentMeasure = GetMeasureForColumnFullView(ThisControl, ColumnPosition)

                If Not CurrentMeasure Is Nothing Then
                    ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                    ' Only numeric measures take the percentage format; any other measure keeps
                    ' the format string it came with.
                    If CurrentMeasure.IsNumeric Then
                        ThisControl.Cols(ColumnPosition).Format = "0.00%"
                    Else
                        ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                    End If
                Else
                    ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                    ThisControl.Cols(ColumnPosition).Format = "#0.00"
                End If

                ColumnPosition = ColumnPosition + 1
            Next

        ElseIf FormatString = "I" Then
            For CurrentColumn = 0 To mvarColumnCount - 1
                CurrentMeasure = GetMeasureForColumnFullView(ThisControl, ColumnPosition)

                If Not CurrentMeasure Is Nothing Then
                    ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                    If CurrentMeasure.IsNumeric Then
                        ThisControl.Cols(ColumnPosition).Format = "#0"
                    Else
                        ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                    End If
                Else
                    ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                    ' Unlike the other modes, the fallback here also drops the decimals, matching
                    ' the whole-number format.
                    ThisControl.Cols(ColumnPosition).Format = "#0"
                End If

                ColumnPosition = ColumnPosition + 1
            Next

        ElseIf FormatString = "D" Then
            ' MeasureString lists every query measure name joined by "||", such as "Sales||Cost"
            ' for two measures, and tracks which measures have not yet had a column.
            Dim MeasureString As String = ""

            ' Any exception inside this Try ends the mode quietly; columns not yet reached keep
            ' their earlier type and format, and the fixed-column pass below still runs.
            Try
                For X = 0 To QueryMeasures.Count - 1
                    If X > 0 Then
                        MeasureString = MeasureString + "||" + QueryMeasures(X).MeasureName
                    Else
                        MeasureString = MeasureString + QueryMeasures(X).MeasureName
                    End If
                Next

                ' When one measure fills several columns, the columns are taken left to right, so
                ' the leftmost one keeps the measure's own format.
                For CurrentColumn = 0 To mvarColumnCount - 1
                    CurrentMeasure = GetMeasureForColumnFullView(ThisControl, ColumnPosition)

                    If Not CurrentMeasure Is Nothing Then
                        ' Matching is by whole name between "||" delimiters and ignores case.
                        If ("||" & MeasureString & "||").ToUpper.Contains("||" & CurrentMeasure.MeasureName.ToUpper & "||") = True Then
                            ' Removes the matched name so the next column of the same measure no
                            ' longer matches. "Sales||Cost" becomes "||||Cost||", and a second Sales
                            ' column then gets "0.00%".
                            MeasureString = Replace("||" & MeasureString & "||", "||" & CurrentMeasure.MeasureName & "||", "||||")
                            ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                            ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                        Else
                            ' This branch covers later columns of a measure already seen and any
                            ' measure whose name is not in the list; numeric ones get the
                            ' percentage format.
                            ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                            If CurrentMeasure.IsNumeric Then
                                ThisControl.Cols(ColumnPosition).Format = "0.00%"
                            Else
                                ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                            End If
                        End If
                    Else
                        ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                        ThisControl.Cols(ColumnPosition).Format = "#0.00"
                    End If

                    ColumnPosition = ColumnPosition + 1
                Next

            Catch ex As Exception

            End Try
        End If

        ' The loop starts at 1, so column 0 keeps whatever type and format it had; with fewer than
        ' two fixed columns nothing changes here.
        For CurrentColumn = 1 To mvarFixedColumnCount - 1
            ThisControl.Cols(CurrentColumn).DataType = GetType(String)
            ThisControl.Cols(CurrentColumn).Format = ""
        Next

    End Sub

    ''' <summary>
    ''' Uses the same modes and fallbacks as the full-view method. Each column's measure instead
    ''' comes from GetFastQueryMeasure for that column's cell in the first data row, so the result
    ''' follows what that cell resolves to.
    ''' </summary>
    Private Sub SetPartialViewFilterFormatedView(ByRef ThisControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal FormatString As String = "")
        Dim CurrentMeasure As QueryMeasure = Nothing
        Dim CurrentColumn As Integer = 0
        Dim ColumnPosition As Integer = 0
        Dim RowPosition As Integer = 0

        ColumnPosition = mvarFixedColumnCount
        ' RowPosition stays on the first row after the fixed rows for every column; only the
        ' column position moves.
        RowPosition = mvarFixedRowCount
        If FormatString = "" Then
            For CurrentColumn = 0 To mvarColumnCount - 1
                CurrentMeasure = GetFastQueryMeasure(ThisControl, RowPosition, ColumnPosition)

                If Not CurrentMeasure Is Nothing Then

                    ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                    ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                Else
                    ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                    ThisControl.Cols(ColumnPosition).Format = "#0.00"
                End If

                ColumnPosition = ColumnPosition + 1
            Next

        ElseIf FormatString = "%" Then
            For CurrentColumn = 0 To mvarColumnCount - 1
                CurrentMeasure = GetFastQueryMeasure(ThisControl, RowPosition, ColumnPosition)

                If Not CurrentMeasure Is Nothing Then
                    ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                    If CurrentMeasure.IsNumeric Then
                        ThisControl.Cols(ColumnPosition).Format = "0.00%"
                    Else
                        ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                    End If
                Else
                    ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                    ThisControl.Cols(ColumnPosition).Format = "#0.00"
                End If

                ColumnPosition = ColumnPosition + 1
            Next

        ElseIf FormatString = "I" Then
            For CurrentColumn = 0 To mvarColumnCount - 1
                CurrentMeasure = GetFastQueryMeasure(ThisControl, RowPosition, ColumnPosition)

                If Not CurrentMeasure Is Nothing Then
                    ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                    If CurrentMeasure.IsNumeric Then
                        ThisControl.Cols(ColumnPosition).Format = "#0"
                    Else
                        ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                    End If
                Else
                    ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                    ThisControl.Cols(ColumnPosition).Format = "#0"
                End If

                ColumnPosition = ColumnPosition + 1
            Next

        ElseIf FormatString = "D" Then
            Dim MeasureString As String = ""

            ' Each name is appended inside its own Try, so one failing entry does not stop the
            ' rest of the list being built, whereas the full-view method abandons the whole mode
            ' on any exception.
            For X = 0 To QueryMeasures.Count - 1
                Try
                    If X > 0 Then
                        MeasureString = MeasureString + "||" + QueryMeasures(X).MeasureName
                    Else
                        MeasureString = MeasureString + QueryMeasures(X).MeasureName
                    End If
                Catch ex As Exception

                End Try
            Next

            ' As in the full view, an exception here ends the column loop quietly, leaves the
            ' remaining columns as they were, and the fixed-column pass still runs.
            Try
                For CurrentColumn = 0 To mvarColumnCount - 1
                    CurrentMeasure = GetFastQueryMeasure(ThisControl, RowPosition, ColumnPosition)

                    If Not CurrentMeasure Is Nothing Then
                        ' Uses the same whole-name, case-ignoring match and removal as the full
                        ' view, so only the first column of each measure keeps its own format.
                        If ("||" & MeasureString & "||").ToUpper.Contains("||" & CurrentMeasure.MeasureName.ToUpper & "||") = True Then
                            MeasureString = Replace("||" & MeasureString & "||", "||" & CurrentMeasure.MeasureName & "||", "||||")
                            ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                            ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                        Else
                            ThisControl.Cols(ColumnPosition).DataType = CurrentMeasure.MeasureSystemType
                            If CurrentMeasure.IsNumeric Then
                                ThisControl.Cols(ColumnPosition).Format = "0.00%"
                            Else
                                ThisControl.Cols(ColumnPosition).Format = CurrentMeasure.FormatStringOriginal
                            End If
                        End If
                    Else
                        ThisControl.Cols(ColumnPosition).DataType = GetType(System.Decimal)
                        ThisControl.Cols(ColumnPosition).Format = "#0.00"
                    End If

                    ColumnPosition = ColumnPosition + 1
                Next
            Catch ex As Exception

            End Try
        End If

        ' Resets the fixed columns from 1 onward to plain text, the same pass as in the full-view
        ' method.
        For CurrentColumn = 1 To mvarFixedColumnCount - 1
            ThisControl.Cols(CurrentColumn).DataType = GetType(String)
            ThisControl.Cols(CurrentColumn).Format = ""
        Next

    End Sub

End Class
End Namespace
