' Handles mouse actions on the drill-through results grid and lets the user define value
' exceptions for its numeric measure columns. Hovering over a header cell shows a tooltip built
' from that cell's user data. Clicking a header cell sorts that column, and repeated clicks
' alternate the direction through the shared LastSortedColumn and LastSortDESC fields.
' ExecuteExceptions first feeds each numeric column's values to its matching query measure, once
' per drill-through, and then opens the exceptions dialog. On confirmation it calls
' SaveFastExceptions to rebuild mvarQueryExceptions and the per-measure minimum and maximum grid
' styles, then calls DisplayFastExceptions. The grid's last row is left out of both sorting and
' the value scan.
Option Strict Off
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports System.Data.OleDb
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Forms
Imports GarroTix.UserControls
Imports GarroTix.UserControls.MSOlap80.AdomdInterop
Imports GarroTix.UserControls.MSOlap80.AdomdInterop.InteropControls
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.QueryCreator
Imports System.Data.SqlClient
Imports GarroTix.Common
Imports GarroTix.Common.Definitions
Imports GarroTix.Common.PlayerErrors
Imports GarroTix.Common.MDI
Imports GarroTix.Utility.PrintReport
Imports C1.Win
Imports C1.Win.C1FlexGrid.Util
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Common.Licensing
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ControlDrillThrough
    Inherits SuperHeaderControl

#Region " Attributes "

    ' Only calculate Min Max once per drill through

    ' Instance of the object to interface with the exceptions dialog
    Private mvarQueryExceptions As QueryExceptions

    ''' <summary>
    ''' Created on the first mouse move over the grid and then reused; its text is cleared whenever
    ''' the pointer is not over a header cell that can show a tooltip.
    ''' </summary>
    Private mvarTooltip As Common.Tooltips

    ''' <summary>
    ''' Column index of the previous header-click sort. A click on a different column resets the
    ''' direction toggle; starts at 0.
    ''' </summary>
    Private LastSortedColumn As Integer
    ''' <summary>
    ''' Direction toggle that flips after every sort and is shared by both branches of Sort, so a
    ''' second click on the same column reverses the order.
    ''' </summary>
    Private LastSortDESC As Boolean

    ''' <summary>
    ''' Name of the grid style used as the template for exception styles; SaveFastExceptions creates
    ''' it with default formatting if the grid lacks it.
    ''' </summary>
    Private Const ATTRIBUTE_TABLE_DATA_STYLE As String = "DataStyle"

#End Region

    ''' <summary>
    ''' Keeps the tooltip in step with the header cell under the pointer. Every path that finds no
    ''' suitable cell clears the text, so a stale tooltip is not left showing.
    ''' </summary>
    Private Sub OnGridQueryResultsMouseMove( _
                            ByVal MySender As System.Object, _
                            ByVal e As System.Windows.Forms.MouseEventArgs)

        Try
            If mvarTooltip Is Nothing Then
                ' The tooltip is bound to the window handle of GridQueryResults, although the cell
                ' is read from the sender.
                mvarTooltip = New Common.Tooltips(GridQueryResults.Handle.ToInt32, "", True)
            End If

            If ShowToolTip = False Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If

            ' Exact type comparison: a control derived from C1FlexGrid does not match and gets no
            ' tooltip.
            If MySender.GetType Is GetType(C1FlexGrid) = False Then Exit Sub

            ' Starts from the current text so that the comparison at the end can skip an unchanged
            ' assignment.
            Dim ToolTip As String = mvarTooltip.ToolTipText

            With CType(MySender, C1FlexGrid)

                Dim row As Integer = .MouseRow
                Dim col As Integer = .MouseCol

                ' Save the mouse coordinates
                If row < 0 Then
                    mvarTooltip.ToolTipText = ""
                    Exit Sub
                End If
                If col < 0 Then
                    mvarTooltip.ToolTipText = ""
                    Exit Sub
                End If

                With CType(MySender, C1FlexGrid)
                    ' Only the header row, row 0, carries tooltips; any data row clears it.
                    If row > 0 Then
                        mvarTooltip.ToolTipText = ""
                        Exit Sub
                    End If

                    If .GetUserData(row, col) Is Nothing Then
                        mvarTooltip.ToolTipText = ""
                        Exit Sub
                    End If

                    ' Each branch is an exact type match, so user data of a derived type falls to
                    ' the else branch and clears the tooltip. Measures and hierarchies show their
                    ' unique name, and plain strings are shown as they are.
                    If .GetUserData(row, col).GetType Is GetType(Server.Measure) Then
                        ToolTip = CType(CType(.GetUserData(row, col), Server.Measure), Server.BaseObject).UniqueName
                    ElseIf .GetUserData(row, col).GetType Is GetType(Server.Heirarchy) Then
                        ToolTip = CType(CType(.GetUserData(row, col), Server.Heirarchy), Server.BaseObject).UniqueName
                    ElseIf .GetUserData(row, col).GetType Is GetType(System.String) Then
                        ToolTip = CStr(.GetUserData(row, col))
                    Else
                        mvarTooltip.ToolTipText = ""
                        Exit Sub
                    End If

                    ' Give the tooltip the background color of the style
                    If Not .GetCellStyle(row, col) Is Nothing Then
                        ' The tooltip takes the back and fore colours of the hovered cell's own
                        ' style, when the cell has one.
                        mvarTooltip.BackColor = .GetCellStyle(row, col).BackColor
                        mvarTooltip.TextColor = .GetCellStyle(row, col).ForeColor
                    End If
                End With

                ' Reassigns only on change, so repeated moves within the same cell do not reset
                ' the tooltip text.
                If ToolTip <> mvarTooltip.ToolTipText Then
                    mvarTooltip.ToolTipText = ToolTip
                End If
            End With
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A click in the header row sorts the column under the pointer, and clicks elsewhere do
    ''' nothing. MouseCol is negative when no column is under the pointer, so the col &gt;= 0 test
    ''' rules such clicks out.
    ''' </summary>
    Private Sub OnGridQueryResultsMouseDown( _
                            ByVal MySender As System.Object, _
                            ByVal e As System.Windows.Forms.MouseEventArgs)

        Try
            If MySender.GetType Is GetType(C1FlexGrid) = False Then Exit Sub

            With CType(MySender, C1FlexGrid)
                Dim row As Integer = .MouseRow
                Dim col As Integer = .MouseCol

                ' Save the mouse coordinates
                If .MouseRow = 0 AndAlso .MouseCol >= 0 Then
                    ' Sort always acts on GridQueryResults rather than the sender and is passed no
                    ' mouse arguments.
                    Sort(GridQueryResults, Nothing, .MouseCol, 0)
                End If
            End With

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub


    Private Sub OnGridQueryResultsMouseUp( _
                            ByVal MySender As System.Object, _
                            ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Sorts one column's rows in place and toggles the direction on each click on the same column.
    ''' Numeric columns, as judged by isTypeNumeric, start descending and text columns start
    ''' ascending; the two branches differ only in that swap. Errors are swallowed silently.
    ''' </summary>
    Private Sub Sort(ByVal MySender As Object, _
                                 ByVal e As System.Windows.Forms.MouseEventArgs, _
                                 ByVal MyColumn As Integer, ByVal MyRow As Integer)
        Dim aMyGrid As C1FlexGrid
        Dim aColRng As C1.Win.C1FlexGrid.CellRange

        aMyGrid = CType(MySender, C1FlexGrid)

        ' Check if column is of number type
        If isTypeNumeric(CType(aMyGrid.Cols(MyColumn), C1.Win.C1FlexGrid.RowCol).DataType) = False Then
            Try
                Cursor = Cursors.WaitCursor
                With aMyGrid
                    ' The range runs from the first non-fixed row to the second-to-last row, so
                    ' the last row keeps its place. With one fixed row and 10 rows, rows 1 to 8
                    ' are sorted and row 9 stays put.
                    aColRng = .GetCellRange(.Rows.Fixed, MyColumn, _
                        .Rows.Count - 1 - 1, MyColumn)
                    ' Redraw is suspended during the sort and restored afterwards, so the grid
                    ' repaints once instead of as rows move.
                    .Redraw = False

                    ' Switching to another column restarts the toggle, so a text column's first
                    ' sort is ascending.
                    If LastSortedColumn <> MyColumn Then
                        LastSortDESC = False
                    End If

                    If LastSortDESC Then
                        .Sort(SortFlags.Descending Or SortFlags.UseColSort, aColRng)
                    Else
                        .Sort(SortFlags.Ascending Or SortFlags.UseColSort, aColRng)
                    End If

                    ' Remember this Last Sorted Column
                    LastSortedColumn = MyColumn
                    ' Flag the opposite of it since this time we just sorted Ascending
                    LastSortDESC = Not LastSortDESC

                    .Redraw = True
                End With
                Cursor = Cursors.Default
            Catch ex As Exception

            End Try

        Else
            Try
                Cursor = Cursors.WaitCursor
                With aMyGrid
                    aColRng = .GetCellRange(.Rows.Fixed, MyColumn, _
                        .Rows.Count - 1 - 1, MyColumn)
                    .Redraw = False

                    ' Same reset, but here a numeric column sorts descending first and ascending
                    ' on the next click.
                    If LastSortedColumn <> MyColumn Then
                        LastSortDESC = False
                    End If

                    If LastSortDESC Then
                        .Sort(SortFlags.Ascending Or SortFlags.UseColSort, aColRng)
                    Else
                        .Sort(SortFlags.Descending Or SortFlags.UseColSort, aColRng)
                    End If

                    ' Remember this Last Sorted Column
                    LastSortedColumn = MyColumn
                    ' Flag the opposite of it since this time we just sorted Ascending
                    LastSortDESC = Not LastSortDESC

                    .Redraw = True
                End With
                Cursor = Cursors.Default
            Catch ex As Exception

            End Try
        End If

    End Sub

    Public Overridable Sub OnMenuTableDefineExceptions(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Define exceptions on a table of measures
        ExecuteExceptions()
    End Sub

    ''' <summary>
    ''' This internal function calls the dialogs and executes the Apply Exceptcions
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub ExecuteExceptions()
        Try
            ' Needs the caption column plus at least one measure column, and more than two rows.
            ' With exactly two rows the scan below, which reads rows 1 to Count - 2, has nothing
            ' to read.
            If GridQueryResults Is Nothing Then Exit Sub
            If GridQueryResults.Cols.Count < 2 Then Exit Sub
            If GridQueryResults.Rows.Count <= 2 Then Exit Sub

            Dim MyMeasureValue As Double = 0
            Dim HaveWeCounted As Boolean = False

            Try


                ' The per-measure value tally is gathered once per drill-through; later calls go
                ' straight to the dialog.
                If DidWeCalculateMeasureMinMax = False Then
                    ' Enumerate through the mvarQueryMeasures
                    For ColumnItv As Integer = 1 To GridQueryResults.Cols.Count - 1
                        ' Enumerate through the query measures
                        ' Default is no
                        HaveWeCounted = False

                        ' Header text is matched against measure captions, and the Exit For stops
                        ' at the first match, so if two measures share a caption only the first is
                        ' fed.
                        For CountItr As Integer = 0 To mvarQmeasures.Count - 1
                            If mvarQmeasures(CountItr).MeasureCaption = GridQueryResults(0, ColumnItv).ToString Then
                                If mvarQmeasures(CountItr).IsNumericDrillThrough Then

                                    ' This is the grouping column
                                    ' Loop through the rows we are aggregateing
                                    For MyRowItr As Integer = 1 To GridQueryResults.Rows.Count - 1 - 1
                                        Try
                                            ' Rows 1 to Count - 2 are read, skipping the header
                                            ' and the last row as Sort does. A cell that cannot be
                                            ' converted to Double, such as an empty or text cell,
                                            ' counts as 0.
                                            MyMeasureValue = CType(GridQueryResults(MyRowItr, ColumnItv), Double)
                                        Catch ex As Exception
                                            MyMeasureValue = 0
                                        End Try

                                        ' Every row's value, substituted zeros included, is passed
                                        ' to the measure's IncreaseCellCount.
                                        mvarQmeasures(CountItr).IncreaseCellCount(MyMeasureValue)
                                    Next
                                End If
                                Exit For
                            End If

                        Next
                    Next
                    ' Set only when the scan completes. If it throws, the flag stays unset and a
                    ' message is shown, but the dialog still opens.
                    DidWeCalculateMeasureMinMax = True
                End If
            Catch ex As Exception
                MessageBox.Show("Exceptions DT Enumerate", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' The dialog receives the measures collection, the result of StylecsData for the
            ' csData style, and the grid itself.
            Dim ExceptionDoctorDT As New DialogDefineExceptionsDT(mvarQmeasures, StylecsData(GridQueryResults, "csData"), Nothing, GridQueryResults)

            ExceptionDoctorDT.ImageList16 = FormMain.MainForm.ImageList16
            ExceptionDoctorDT.ImageList16Olap = FormMain.MainForm.ImageList16Olap

            ExceptionDoctorDT.SetButtonIcons()

            If Not TopLevelControl Is Nothing Then
                ' The dialog is modal and is owned by the top-level control when there is one,
                ' otherwise by the parent control.
                ExceptionDoctorDT.ShowDialog(TopLevelControl)
            Else
                ExceptionDoctorDT.ShowDialog(Me.Parent)
            End If

            Dim DialogResults As Boolean = False
            ' DialogOk is captured here because the dialog is disposed before the result is acted
            ' on.
            If ExceptionDoctorDT.DialogOk Then DialogResults = True

            ' Set the flag showing whether exceptions are defined
            IsExceptionsDefined = False
            ' Are any exceptions defined? (We will have to assign the design blobs if stuff is defined)
            For Each CurItem As QueryContext.QueryMeasure In mvarQmeasures
                ' The flag is recomputed from the measures even when the dialog was cancelled; it
                ' becomes true if any measure has an exception defined.
                If CurItem.IsExceptionDefined Then
                    IsExceptionsDefined = True
                    Exit For
                End If
            Next

            ExceptionDoctorDT.Close()
            ExceptionDoctorDT.Dispose()
            ExceptionDoctorDT = Nothing

            ' Do not continue if the user cancelled
            If DialogResults = False Then Exit Sub

            Cursor = Cursors.WaitCursor

            ' SaveFastExceptions rebuilds the exception list and the per-measure _MAXIMUM and
            ' _MINIMUM styles before DisplayFastExceptions runs on the same grid; both calls
            ' include data.
            SaveFastExceptions(GridQueryResults, True)
            DisplayFastExceptions(GridQueryResults, True)

            If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MIN") Then
                GridQueryResults.Styles.Remove("TMP_EXCEPTION_MIN")
            End If

            If GridQueryResults.Styles.Contains("TMP_EXCEPTION_MAX") Then
                GridQueryResults.Styles.Remove("TMP_EXCEPTION_MAX")
            End If

            Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show("Execute Exceptions", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' This function builds the exceptions and assigns it to ..mvarQEsceptions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveFastExceptions(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        ' Rebuilds mvarQueryExceptions from the measures that are numeric and have an exception
        ' defined. For each of these it adds a maximum and a minimum cell style named after the
        ' measure's caption.
        If QueryMeasures Is Nothing Then
            QueryMeasures = New QueryContext.QueryMeasures
        End If

        ' Assign the query Measures so other dialogs have access
        QueryMeasures = mvarQmeasures

        Dim DefaultCellStyle As CellStyle
        ' The exception list is rebuilt from scratch each time
        mvarQueryExceptions = New QueryExceptions

        ' With fewer than two columns the exception list stays empty, because it was already
        ' replaced above.
        If MyGridControl.Cols.Count < 2 Then Exit Sub
        ' The data style is the default style for data in the querydesshit module
        If Not MyGridControl.Styles(ATTRIBUTE_TABLE_DATA_STYLE) Is Nothing Then
            DefaultCellStyle = MyGridControl.Styles(ATTRIBUTE_TABLE_DATA_STYLE)
        Else
            ' When the grid lacks the data style, one is created with a regular font, white
            ' background, control-text foreground and right alignment, so the exception styles
            ' have a template.
            DefaultCellStyle = MyGridControl.Styles.Add(ATTRIBUTE_TABLE_DATA_STYLE)
            DefaultCellStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            DefaultCellStyle.BackColor = Color.White
            DefaultCellStyle.ForeColor = SystemColors.ControlText
            DefaultCellStyle.TextAlign = TextAlignEnum.RightCenter
            DefaultCellStyle.Border.Color = SystemColors.Control
        End If

        ' Remove the auxilliary style names from  any previously used dilaogs for drill through
        For MyCounter As Integer = 0 To mvarQmeasures.Count - 1
            ' This value was temporarily filled in to save rendering time
            ' Now the user has selected finish
            If Not MyGridControl.Styles(mvarQmeasures(MyCounter).MeasureCaption & "_MAXIMUM") Is Nothing Then
                ' Old _MAXIMUM and _MINIMUM styles are removed for every measure, including those
                ' without exceptions, so no style from a previous run remains under these names
                ' when they are added again below.
                MyGridControl.Styles.Remove(mvarQmeasures(MyCounter).MeasureCaption & "_MAXIMUM")
            End If
            If Not MyGridControl.Styles(mvarQmeasures(MyCounter).MeasureCaption & "_MINIMUM") Is Nothing Then
                MyGridControl.Styles.Remove(mvarQmeasures(MyCounter).MeasureCaption & "_MINIMUM")
            End If
        Next

        Dim CellStyleTempMax As CellStyle
        Dim CellStyleTempMin As CellStyle

        For MyCounter As Integer = 0 To mvarQmeasures.Count - 1
            ' Or evaluates both conditions; a measure is skipped unless it is numeric and has an
            ' exception defined.
            If QueryMeasures(MyCounter).IsNumericDrillThrough = False Or _
                QueryMeasures(MyCounter).IsExceptionDefined = False Then
                ' Nothing defined for this measure
                Continue For
            End If

            ' Each style starts from the data style and then takes the measure's own colours. For
            ' a caption Sales, the styles are Sales_MAXIMUM and Sales_MINIMUM.
            CellStyleTempMax = MyGridControl.Styles.Add(QueryMeasures(MyCounter).MeasureCaption & "_MAXIMUM", DefaultCellStyle)
            CellStyleTempMax.Font = DefaultCellStyle.Font
            CellStyleTempMax.BackColor = QueryMeasures(MyCounter).MaximumBackColor
            CellStyleTempMax.ForeColor = QueryMeasures(MyCounter).MaximumForeColor
            CellStyleTempMax.Border.Color = DefaultCellStyle.Border.Color

            CellStyleTempMin = MyGridControl.Styles.Add(QueryMeasures(MyCounter).MeasureCaption & "_MINIMUM", DefaultCellStyle)
            CellStyleTempMin.Font = DefaultCellStyle.Font
            CellStyleTempMin.BackColor = QueryMeasures(MyCounter).MinimumBackColor
            CellStyleTempMin.ForeColor = QueryMeasures(MyCounter).MinimumForeColor
            CellStyleTempMin.Border.Color = DefaultCellStyle.Border.Color

            ' Find CStyle if there and use these
            CellStyleTempMax.TextAlign = DefaultCellStyle.TextAlign
            CellStyleTempMin.TextAlign = DefaultCellStyle.TextAlign

            ' A Sales_MeasureStyle style, when present, overrides the alignment copied from the
            ' data style.
            If Not MyGridControl.Styles(QueryMeasures(MyCounter).MeasureCaption & "_MeasureStyle") Is Nothing Then
                CellStyleTempMax.TextAlign = MyGridControl.Styles(QueryMeasures(MyCounter).MeasureCaption & "_MeasureStyle").TextAlign
                CellStyleTempMin.TextAlign = MyGridControl.Styles(QueryMeasures(MyCounter).MeasureCaption & "_MeasureStyle").TextAlign
            End If

            Dim ExceptionItem As New QueryException
            ExceptionItem.ItemName = QueryMeasures(MyCounter).MeasureCaption
            ExceptionItem.ItemUniqueName = QueryMeasures(MyCounter).MeasureName

            ExceptionItem.ExcludeEmptyCells = QueryMeasures(MyCounter).ExcludeEmptyCells

            ExceptionItem.MinValue = QueryMeasures(MyCounter).MinimumValue
            ' The styles are stored as BuildString text next to the thresholds, so each exception
            ' carries its own formatting.
            ExceptionItem.MinStyle = CellStyleTempMin.BuildString
            ExceptionItem.MaxValue = QueryMeasures(MyCounter).MaximumValue
            ExceptionItem.MaxStyle = CellStyleTempMax.BuildString

            mvarQueryExceptions.Add(ExceptionItem)

        Next

    End Sub


End Class
End Namespace
