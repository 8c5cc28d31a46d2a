Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap.AdomdInterop.QueryContext.ContextUtility
Imports GarroTix.Connectors.MSOlap.AdomdInterop.QueryContext.ContextFactory

Imports GarroTix.Common
Imports GarroTix.MiniGraph
Imports GarroTix.CP3.Expressions

Imports garrotix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports GarroTix.Utility

Imports SP.Orion.Core
Imports GarroTix.Connectors.MSOlap.AdomdInterop.QueryContext.Calculations


Imports GarroTix.Connectors.MSOlap.AdomdInterop.QueryContext

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
	Partial Public Class QueryStaticResult
		Implements QueryContext.ITableResult


        ''' <summary>
        ''' Sizes, styles and merges the grid for the query result. Any exception is swallowed, so
        ''' the grid may be left cleared or only partly prepared.
        ''' </summary>
        Protected Overridable Sub PrepareFullGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

            'PURPOSE: PREPARES A GRID CONTROL FOR SETTING AT LEAST 2 ROWS/COLUMNS

            'INPUT/OUTPUT: MyGridControl

            'ORIGIN: CELLSTERTIARYRESULTCONROL

            '{Prepare Full Grid}

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++FULL GRID PREPARATION++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            Try

                Dim intRowIndex As Integer
                Dim intColumnIndex As Integer

                'Start by initializing the dimensions of the grid.
                'initialize rows and columns
                GridHelperClass.ClearGrid(MyGridControl)

                With MyGridControl
                    ' Totals include the header rows and columns. For example, 3 data columns and
                    ' 2 header columns give 5.
                    .Cols.Count = Me.mvarColumnCount + Me.mvarFixedColumnCount
                    .Rows.Count = Me.mvarRowCount + Me.mvarFixedRowCount

                    ' With no data rows, one zero-height row is added so the grid still has a row
                    ' below the headers. For example, 2 fixed rows and 0 data rows give 3 rows,
                    ' and row 2 is invisible.
                    If Me.mvarFixedRowCount >= .Rows.Count Then
                        .Rows.Count = Me.mvarFixedRowCount + 1
                        .Rows(Me.mvarFixedRowCount).Height = 0
                    End If

                    .Rows.Fixed = Me.mvarFixedRowCount

                    ' The same padding applies to columns: with no data columns, a zero-width
                    ' column follows the header columns.
                    If Me.mvarFixedColumnCount >= .Cols.Count Then
                        .Cols.Count = Me.mvarFixedColumnCount + 1
                        .Cols(Me.mvarFixedColumnCount).Width = 0
                    End If

                    ' Only the first column is frozen, whatever mvarFixedColumnCount is; any
                    ' further header columns still get the header style and merging below, but
                    ' they scroll with the data.
                    .Cols.Fixed = 1
                End With

                'regardless of any circumstance, must set the column header and
                'row header styles - plus the header colors should always be the
                'same.

                Dim styleRowHeader As C1.Win.C1FlexGrid.CellStyle
                Dim styleColumnHeader As C1.Win.C1FlexGrid.CellStyle
                Dim styleData As C1.Win.C1FlexGrid.CellStyle

                ' Styles are looked up by name, so these defaults are set only when a style is
                ' first created; changes already made to an existing style are kept.
                If Not MyGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
                    'alreay here so just define the variable
                    styleRowHeader = MyGridControl.Styles("TableRowHeaderStyle")
                Else
                    'need to set some default properties
                    styleRowHeader = MyGridControl.Styles.Add("TableRowHeaderStyle")

                    styleRowHeader.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Regular)
                    styleRowHeader.BackColor = System.Drawing.SystemColors.ControlLight

                    styleRowHeader.ForeColor = System.Drawing.SystemColors.ControlText

                    styleRowHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                End If

                If Not MyGridControl.Styles("TableColumnHeaderStyle") Is Nothing Then
                    'alreay here so just define the variable
                    styleColumnHeader = MyGridControl.Styles("TableColumnHeaderStyle")
                Else
                    'need to set some default properties
                    styleColumnHeader = MyGridControl.Styles.Add("TableColumnHeaderStyle")

                    styleColumnHeader.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Regular)
                    styleColumnHeader.BackColor = System.Drawing.SystemColors.ControlLight

                    styleColumnHeader.ForeColor = System.Drawing.SystemColors.ControlText

                    styleColumnHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                End If


                If Not MyGridControl.Styles("DataStyle") Is Nothing Then
                    'alreay here so just define the variable
                    styleData = MyGridControl.Styles("DataStyle")
                Else
                    'need to set some default properties
                    styleData = MyGridControl.Styles.Add("DataStyle")
                    styleData.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Regular)
                    styleData.BackColor = System.Drawing.Color.White
                    styleData.ForeColor = System.Drawing.SystemColors.ControlText

                    styleData.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

                End If

                With MyGridControl

                    'set the  fixed columns to the column headers
                    If Me.mvarFixedColumnCount > 0 Then
                        For intColumnIndex = 0 To Me.mvarFixedColumnCount - 1
                            .Cols(intColumnIndex).Style = styleColumnHeader
                        Next intColumnIndex
                    End If

                    'set the  fixed rows to the row headers
                    For intRowIndex = 0 To MyGridControl.Rows.Fixed - 1
                        .Rows(intRowIndex).Style = styleRowHeader
                    Next intRowIndex

                    'set non-fixed columns to the datastyle
                    For intColumnIndex = Me.mvarFixedColumnCount To .Cols.Count - 1
                        .Cols(intColumnIndex).Style = styleData
                    Next intColumnIndex

                End With

                'one should be aware that there can be more than one fixed row / fixed column
                With MyGridControl
                    'hide the first column - this allows the style column to be filled with blank spaces
                    .Cols(0).Visible = False

                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    ' Free merging only takes effect on rows and columns whose own AllowMerging is
                    ' set, so only the header rows and columns flagged below merge.
                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free

                    Dim intIndex As Integer

                    For intIndex = 0 To Me.mvarFixedColumnCount - 1
                        .Cols(intIndex).AllowMerging = True
                    Next intIndex

                    For intIndex = 0 To .Rows.Fixed - 1
                        .Rows(intIndex).AllowMerging = True
                    Next intIndex

                    ' Runs after the styles are assigned so the widths follow the header and data
                    ' fonts.
                    For intIndex = 0 To .Cols.Count - 1
                        .AutoSizeCol(intIndex)
                    Next intIndex

                    .Refresh()
                    .Redraw = True
                End With

            Catch ex As Exception

                'do nothing

            End Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '+++++++++++++END FULL GRID PREPARATION+++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        End Sub

    End Class

End Namespace
