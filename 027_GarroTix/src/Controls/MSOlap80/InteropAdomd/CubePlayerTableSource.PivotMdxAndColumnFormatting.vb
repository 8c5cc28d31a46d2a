' Handlers for the table-source context menu. They rebuild an MDX query for a pivot and execute
' it, and they toggle or edit grid display options: colour order, bars, mini-graph measure
' sorting, frozen columns, column widths, wrapping, column order and member colours. Most handlers
' follow the same order: flip or collect a value, write it into IQueryTableStyle under a string
' key, mirror it onto QueryTableResult, then redraw GridQueryControl. That keeps the stored style
' and the live result object in step. Failures in several handlers end in a message box instead of
' propagating to the caller.
Option Strict Off
Option Explicit On

Imports GarroTix.Common.Errors.ErrorManagement
Imports GarroTix.Common.Errors.ErrorManagement.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Data.OleDb
Imports C1.Win.C1Chart

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Properties"

    ' COLORZINA DATTI
#End Region


#Region "Private routines"


#Region "MDX"


#Region "Pivot"

    ''' <summary>
    ''' Assembles a pivoted MDX statement as pipe-delimited tokens, runs it through
    ''' CommonRoutines.OptimizeMdxCommand, and hands it to LetsExecute. For example, a WITH clause
    ''' W, axes A0 and A1 and cube C give "WITH|W|SELECT|A0|ON AXIS(0)|,|A1|ON AXIS(1)|FROM|C|"
    ''' before the optional WHERE and CELL PROPERTIES parts are appended.
    ''' </summary>
    Private Sub GeneatePivotTableMDX()
        Try
            Dim QueryMdxCommand As String = String.Empty
            Dim AxisZero As String = String.Empty
            Dim AxisOne As String = String.Empty
            Dim WithClause As String = String.Empty
            ' Copied only when non-empty, so the WITH keyword below is emitted only when the
            ' result actually carries one.
            If QueryTableResult.WithClause <> "" Then
                WithClause = QueryTableResult.WithClause
            End If

            ' Qui dobbiamo costruire l'MDX a mano :-( bad tho.
            If Me.IsMixedTable = True Then
                AxisZero = QueryTableResult.QueryAxisObjects(0).AxisClause
            Else
                AxisZero = GeneatePivotTableMDX_Pivot(Nothing, 0)
            End If

            ' The axis-1 clause is always regenerated, and an empty result drops the ROWS part
            ' entirely.
            AxisOne = GeneatePivotTableMDX_Pivot(Nothing, 1)

            ' WITH CLAUSE
            If WithClause <> "" Then
                QueryMdxCommand &= "WITH|" & WithClause & "|"
            End If
            QueryMdxCommand &= "SELECT|"

            ' AXIS(0) - if pivot
            If Me.IsMixedTable = True Then

            Else
                ' Case-insensitive prefix test on the trimmed clause: "  non empty {[X]}" trims to
                ' "non empty {[X]}", its first 9 characters upper-case to "NON EMPTY", and the
                ' test matches.
                If Microsoft.VisualBasic.Strings.Left(Microsoft.VisualBasic.Strings.Trim(QueryTableResult.QueryAxisObjects(0).AxisClause), Microsoft.VisualBasic.Strings.Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                    ' 03 - MDX OPTIMIZATION
                    QueryMdxCommand &= "NON EMPTY|"
                Else

                End If

            End If

            QueryMdxCommand &= AxisZero & "|" & "ON AXIS(0)|"

            ' The comma and the AXIS(1) part are written only when a row axis was produced, which
            ' yields a single-axis query otherwise.
            If AxisOne <> "" Then
                ' ROWS NEEDED
                QueryMdxCommand &= ",|"
                ' 03 - MDX OPTIMIZATION
                If QueryTableResult.QueryAxisObjects.Count > 1 Then
                    If Microsoft.VisualBasic.Strings.Left(Microsoft.VisualBasic.Strings.Trim(QueryTableResult.QueryAxisObjects(1).AxisClause), Microsoft.VisualBasic.Strings.Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") = True Then
                        ' 03 - MDX OPTIMIZATION
                        QueryMdxCommand &= "NON EMPTY|"
                    Else
                    End If
                End If
                QueryMdxCommand &= AxisOne & "|"
                QueryMdxCommand &= "ON AXIS(1)|"
            Else

            End If

            QueryMdxCommand &= "FROM|"
            QueryMdxCommand &= QueryTableResult.CubeName & "|"

            If QueryTableResult.WhereClause <> "" Then
                QueryMdxCommand &= "WHERE|" & QueryTableResult.WhereClause
            End If

            ' Cell properties are appended after WHERE, keeping MDX clause order.
            If QueryTableResult.CellPropertiesClause <> "" Then
                QueryMdxCommand &= "CELL PROPERTIES|" & QueryTableResult.CellPropertiesClause
            End If

            ' An empty command is neither optimised nor executed, but the history entry below is
            ' still created.
            If QueryMdxCommand <> "" Then
                QueryMdxCommand = CommonRoutines.OptimizeMdxCommand(QueryMdxCommand)
            End If

            ' A new history item typed as PIVOT_TABLE replaces mvarQueryInternalBase before
            ' LetsExecute runs, with fixed labels instead of member names.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.PIVOT_TABLE)
            mvarQueryInternalBase.ShortName = "Pivot operation"
            mvarQueryInternalBase.ItemUniqueName = "Pivot: "
            mvarQueryInternalBase.FriendlyName = "Pivot: "

            If QueryMdxCommand <> "" Then
                LetsExecute(QueryMdxCommand)
            End If

        Catch ex As Exception
            ' Any failure while building or executing is reported here and not rethrown.
            MessageBox.Show("GeneatePivotTableMDX - CPTS" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region


#End Region

#Region "Colorize"
    ''' <summary>
    ''' Both the stored style value and the result flag receive the negated old value, so they end
    ''' equal. The base DisplayCellSet(True) then redraws with painting suspended.
    ''' </summary>
    Private Sub OnColorizeRowsColsFirst_Order(ByVal sender As Object, ByVal e As System.EventArgs)
        IQueryTableStyle.SetValue("bColorizeRowsColsFirst", Not QueryTableResult.bColorizeRowsColsFirst)
        QueryTableResult.bColorizeRowsColsFirst = Not QueryTableResult.bColorizeRowsColsFirst

        GridQueryControl.Redraw = False
        MyBase.DisplayCellSet(True)
        GridQueryControl.Redraw = True
    End Sub

#End Region

#Region "Bars"
    ''' <summary>
    ''' Only repaints, without rebuilding the cell set, so the new bDoWeHaveBars value is picked up
    ''' by the next paint.
    ''' </summary>
    Private Sub OnDrawBars(ByVal sender As Object, ByVal e As System.EventArgs)
        ' DoWeHaveBars
        IQueryTableStyle.SetValue("DoWeHaveBars", Not QueryTableResult.bDoWeHaveBars)
        QueryTableResult.bDoWeHaveBars = Not QueryTableResult.bDoWeHaveBars

        GridQueryControl.Refresh()
    End Sub
#End Region

#Region "MiniGraph"
    ''' <summary>
    ''' Here the flag is flipped first and the new value is stored, unlike the colour and bar
    ''' toggles, which store the negation of the old value.
    ''' </summary>
    Private Sub OnDoNotSortMeasures(ByVal Sender As Object, ByVal e As System.EventArgs)
        QueryTableResult.DoNotSortMeasuresMiniGraph = Not QueryTableResult.DoNotSortMeasuresMiniGraph
        IQueryTableStyle.SetValue("bDoNotSortMeasuresMiniGraph", QueryTableResult.DoNotSortMeasuresMiniGraph)

        ' Modifichiamo
        Dim it1, it2 As Integer
        Dim bFound As Boolean
        ' INIT
        it1 = 0
        it2 = 0
        bFound = False

        ' Nothing is redrawn when the mini-graph is inactive, so the new setting only takes effect
        ' on a later display. Enabling "do not sort" rebuilds the cell set, while disabling it
        ' goes through IfMiniActive.
        If MiniGraph.Active = True AndAlso QueryTableResult.DoNotSortMeasuresMiniGraph = True Then

            Me.DisplayCellSet(False)
            GridQueryControl.Refresh()
        ElseIf MiniGraph.Active = True AndAlso QueryTableResult.DoNotSortMeasuresMiniGraph = False Then
            IfMiniActive()
            GridQueryControl.Refresh()
        End If


    End Sub

#End Region

#Region "Frozen columns"
    ''' <summary>
    ''' Lets the user pick how many columns stay frozen, using DialogFrozenColumns. The grid's
    ''' current Frozen count seeds the dialog.
    ''' </summary>
    Private Sub OnFrozenColumns(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim IsDialogOk As Boolean
        Dim frmFrozenColumns As DialogFrozenColumns
        Dim NewFrozenColumns As Integer

        '
        ' INIT - Frozen columns
        '
        Dim FrozenColumns As Integer
        FrozenColumns = 0
        NewFrozenColumns = 0
        FrozenColumns = GridQueryControl.Cols.Frozen

        frmFrozenColumns = New DialogFrozenColumns
        frmFrozenColumns.FrozenColumns = FrozenColumns
        If QueryTableResult.DoWeFrozenColumns = True Then
            frmFrozenColumns.DoWeHaveFrozenColumns = True
        Else
            frmFrozenColumns.DoWeHaveFrozenColumns = False
        End If

        frmFrozenColumns.ImageList16 = Me.ImageList16
        frmFrozenColumns.ImageList16Olap = Me.ImageList16Olap
        frmFrozenColumns.SetButtonIcons()

        frmFrozenColumns.ShowDialog()


        ' Values are read from the dialog before it is closed and disposed; after disposal they
        ' would no longer be reachable.
        IsDialogOk = False
        Dim bFormatAsTotal As Boolean = False

        With frmFrozenColumns
            If .DialogOk = True Then
                IsDialogOk = True
                NewFrozenColumns = .FrozenColumns
                bFormatAsTotal = .ResetToDefault
            Else
            End If
        End With
        frmFrozenColumns.Close()
        frmFrozenColumns.Dispose()
        frmFrozenColumns = Nothing

        If IsDialogOk = False Then
            Exit Sub
        End If

        ' Reset to default: everything before the data area is frozen except the grid's own fixed
        ' columns. For example, FixedColumnCount 3 and Cols.Fixed 1 give Frozen = 2. The style
        ' keys carry "Rows" in their names but hold the column setting.
        If bFormatAsTotal = True Then
            If mvarDisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.RelationalTable Then
                GridQueryControl.Cols.Frozen = FixedColumnCount - GridQueryControl.Cols.Fixed
            Else
                GridQueryControl.Cols.Frozen = FixedColumnCount - GridQueryControl.Cols.Fixed

            End If
            IQueryTableStyle.SetValue("bDoWeHaveFrozenRows", False)
            IQueryTableStyle.SetValue("iFrozenRowNumber", GridQueryControl.Cols.Frozen)

            QueryTableResult.DoWeFrozenColumns = False
            QueryTableResult.NumberOfFrozenColumns = GridQueryControl.Cols.Frozen
            GridQueryControl.Refresh()

        Else
            ' Choosing the same count as before saves nothing and skips the refresh.
            If FrozenColumns = NewFrozenColumns Then
                ' if new is identichal to prev exit.
                Exit Sub
            End If
            ' else
            IQueryTableStyle.SetValue("bDoWeHaveFrozenRows", True)
            IQueryTableStyle.SetValue("iFrozenRowNumber", NewFrozenColumns)

            QueryTableResult.DoWeFrozenColumns = True
            QueryTableResult.NumberOfFrozenColumns = NewFrozenColumns
            GridQueryControl.Cols.Frozen = NewFrozenColumns
            GridQueryControl.Refresh()

        End If


    End Sub
    ' INIT - COLUMN WIDTH PATCH
    Private Sub OnSetColumnsWidth(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim IsDialogOk As Boolean
        Dim frmFrozenColumns As DialogFrozenColumns
        Dim NewFrozenColumns As Integer

        '
        ' INIT - Frozen columns
        '
        Dim FrozenColumns As Integer = 0
        NewFrozenColumns = 0
        FrozenColumns = GridQueryControl.Cols.Frozen
        FrozenColumns = GridQueryControl.Cols(MouseCol).Width

        frmFrozenColumns = New DialogFrozenColumns("COLUMN_WIDTH")
        frmFrozenColumns.FrozenColumns = FrozenColumns
        frmFrozenColumns.DoWeHaveFrozenColumns = True
        frmFrozenColumns.ImageList16 = Me.ImageList16
        frmFrozenColumns.ImageList16Olap = Me.ImageList16Olap
        frmFrozenColumns.SetButtonIcons()

        frmFrozenColumns.ShowDialog()


        IsDialogOk = False
        Dim bFormatAsTotal As Boolean = False

        With frmFrozenColumns
            If .DialogOk = True Then
                IsDialogOk = True
                NewFrozenColumns = .FrozenColumns
                bFormatAsTotal = .ResetToDefault
            Else
            End If
        End With
        frmFrozenColumns.Close()
        frmFrozenColumns.Dispose()
        frmFrozenColumns = Nothing

        If IsDialogOk = False Then
            Exit Sub
        End If
        ' Columns before FixedColumnCount belong to the header area "FIX", and the rest to
        ' "NUMBER". For example, FixedColumnCount 2 and MouseCol 2 give "NUMBER".
        Dim whichArea As String = "FIX"
        If MouseCol >= FixedColumnCount Then
            whichArea = "NUMBER"
        End If


        ' Reset calls the width setter without a size argument. An unchanged width exits without
        ' saving anything.
        If bFormatAsTotal = True Then
            SetTableExtendedTableProperties_SetColumnWidth(whichArea, "", MouseCol)
            GridQueryControl.Refresh()
        Else
            If FrozenColumns = NewFrozenColumns Then
                ' if new is identichal to prev exit.
                Exit Sub
            End If
            ' else
            SetTableExtendedTableProperties_SetColumnWidth(whichArea, "", MouseCol, NewFrozenColumns)
            GridQueryControl.Redraw = True
            GridQueryControl.Refresh()

        End If

    End Sub
    ' OVERLOAD
    Private Sub OnSetColumnsWidth(ByVal ColIndex As Integer, ByVal ColSize As Integer)


        Dim whichArea As String = "FIX"

        If ColIndex >= FixedColumnCount Then
            whichArea = "NUMBER"
        End If


        Dim ColumnIsSelected As Boolean = False

        ' check if we have multi selections....


        If Me.GridQueryResults_MULTI.GetSelections().Length > 0 Then

            ' patch for column selection
            For i As Integer = 0 To Me.GridQueryResults_MULTI.GetSelections.Length - 1
                Dim ColSelectionFirst As Integer = Me.GridQueryResults_MULTI.GetSelections(i).c1
                Dim ColSelectionLast As Integer = Me.GridQueryResults_MULTI.GetSelections(i).c2

                ' Scans each selection's c1..c2 span for ColIndex and stops at the first hit; the
                ' outer loop breaks right after.
                For j As Integer = ColSelectionFirst To ColSelectionLast
                    ' ok
                    If j = ColIndex Then
                        ColumnIsSelected = True
                        Exit For
                    End If
                Next

                If ColumnIsSelected = True Then
                    Exit For
                End If
            Next

            ' For example, selections 3..5 and 8..8 with ColIndex 4 resize columns 3, 4, 5 and 8.
            ' Overlapping ranges resize a column more than once, which leaves the same result.
            If ColumnIsSelected = True Then
                For i As Integer = 0 To Me.GridQueryResults_MULTI.GetSelections.Length - 1
                    Dim ColSelectionFirst As Integer = Me.GridQueryResults_MULTI.GetSelections(i).c1
                    Dim ColSelectionLast As Integer = Me.GridQueryResults_MULTI.GetSelections(i).c2

                    For j As Integer = ColSelectionFirst To ColSelectionLast
                        ' ok
                        If j >= FixedColumnCount Then
                            whichArea = "NUMBER"
                        Else
                            whichArea = "FIX"
                        End If

                        ' The trailing False is passed for each column here, just as in the
                        ' single-column calls below.
                        SetTableExtendedTableProperties_SetColumnWidth(whichArea, "", j, ColSize, False)
                    Next
                Next
            Else
                SetTableExtendedTableProperties_SetColumnWidth(whichArea, "", ColIndex, ColSize, False)
            End If
            ' end patch for column selection         

        Else
            SetTableExtendedTableProperties_SetColumnWidth(whichArea, "", ColIndex, ColSize, False)
        End If

        ' Redraw is forced back on, whatever state the caller left it in.
        GridQueryControl.Redraw = True
        GridQueryControl.Refresh()

    End Sub
#End Region

#Region "Wrap"
    ''' <summary>
    ''' Toggles column wrapping, stored as the strings "TRUE"/"FALSE". Any value other than "TRUE",
    ''' including an empty one, becomes "TRUE".
    ''' </summary>
    Private Sub OnWrapColumnsText(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridQueryControl.Redraw = False

            If QueryTableResult.ColumnWrap = "TRUE" Then
                IQueryTableStyle.SetValue("colum_wrap_", "FALSE")
                QueryTableResult.ColumnWrap = "FALSE"
            Else
                IQueryTableStyle.SetValue("colum_wrap_", "TRUE")
                QueryTableResult.ColumnWrap = "TRUE"
            End If

            ' Applies the new setting to the grid while painting is suspended.
            Me.QueryTableResult.SetColumnWrap(Me.GridQueryControl, Me.QueryTableResult.ColumnWrap)

        Catch ex As Exception
            MessageBox.Show("OnWrapColumnsText - CPTS" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Redraw is restored after the Try block, so an exception does not leave the grid frozen.
        GridQueryControl.Redraw = True
        GridQueryControl.Refresh()

    End Sub

    ''' <summary>
    ''' Same toggle as for columns but for row headers, using the "row_wrap_" key and SetRowWrap.
    ''' </summary>
    Private Sub OnWrapRowsText(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridQueryControl.Redraw = False

            Dim LevelObject As Heirarchy
            Dim myUID As String = ""

            If QueryTableResult.RowWrap = "TRUE" Then
                IQueryTableStyle.SetValue("row_wrap_", "FALSE")
                QueryTableResult.RowWrap = "FALSE"
            Else
                IQueryTableStyle.SetValue("row_wrap_", "TRUE")
                QueryTableResult.RowWrap = "TRUE"
            End If

            Me.QueryTableResult.SetRowWrap(Me.GridQueryControl, Me.QueryTableResult.RowWrap)

        Catch ex As Exception
            MessageBox.Show("OnWrapRowsText - CPTS" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        GridQueryControl.Redraw = True
        GridQueryControl.Refresh()

    End Sub
#End Region

#Region "Reset columns and rows resize"
    ''' <summary>
    ''' Only header cells within FixedRowCount x FixedColumnCount that hold a Heirarchy object reset
    ''' their column. Width -1 returns the column to the grid's default width.
    ''' </summary>
    Private Sub OnResetColumnsWidth(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridQueryControl.Redraw = False

            Dim LevelObject As Heirarchy
            Dim myUID As String = ""

            For i As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                For j As Integer = 0 To QueryTableResult.FixedRowCount - 1

                    If (GridQueryControl.GetUserData(j, i) Is Nothing) OrElse (GridQueryControl.GetUserData(j, i).GetType() IsNot GetType(Heirarchy)) Then
                        Continue For
                    End If

                    LevelObject = GridQueryControl.GetUserData(j, i)

                    ' The key is written with the empty myUID suffix, so each reset header cell
                    ' writes to the same "colum_width_" entry.
                    IQueryTableStyle.SetValue("colum_width_" & myUID, 0)
                    GridQueryControl.Cols(i).Width = -1
                Next
            Next

            ' Data-column widths are reset only when custom widths were recorded; the collection
            ' is emptied first.
            If QueryTableResult.ColumnWidthCollection.Count > 0 Then
                QueryTableResult.ColumnWidthCollection.Clear()
                For i2 As Integer = QueryTableResult.FixedColumnCount To QueryTableResult.ColumnCount - 1
                    GridQueryControl.Cols(i2).Width = -1
                Next
            End If

            ' Auto-sizing runs after the reset, and only then is the collection saved back to the
            ' style store.
            QueryTableResult.AutoSizeRandC(Me.GridQueryControl)
            IQueryTableStyle.SetValue("ColumnWidthCollection", QueryTableResult.ColumnWidthCollection)
        Catch ex As Exception
            ' Unlike the other handlers, the exception text is not shown here.
            MessageBox.Show("ResetColumnWidths - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        GridQueryControl.Redraw = True
        GridQueryControl.Refresh()

    End Sub
#End Region

#Region "Reset columns order"
    ''' <summary>
    ''' Drops any user-defined column order, then rebuilds the cell set so the columns come back in
    ''' query order.
    ''' </summary>
    Private Sub OnResetColumnOrder(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim FrozenColumns As Integer
        Dim NumberCols As Integer
        FrozenColumns = 0
        NumberCols = 0
        FrozenColumns = GridQueryControl.Cols.Frozen

        QueryTableResult.DoIhaveNewColumnsOrder = False

        ' The collection is cleared if present or created empty. In both cases an empty dictionary
        ' is saved under "ColumnCollection".
        If Not QueryTableResult.ColumnCollection Is Nothing Then
            QueryTableResult.ColumnCollection.Clear()
        Else
            QueryTableResult.ColumnCollection = New Dictionary(Of String, String)
        End If

        QueryTableResult.ColumnCollection.Clear()

        IQueryTableStyle.SetValue("ColumnCollection", Me.QueryTableResult.ColumnCollection)
        IQueryTableStyle.SetValue("DoIhaveNewColumnsOrder", Me.QueryTableResult.DoIhaveNewColumnsOrder)

        Me.DisplayCellSet(False)
        GridQueryControl.Refresh()
    End Sub
#End Region

#Region "FormatColor"

    Private Sub OnFormatColorClearRows(ByVal sender As Object, ByVal e As System.EventArgs)
        OnFormatColorClear("ROWS")
    End Sub

    Private Sub OnFormatColorClearColumns(ByVal sender As Object, ByVal e As System.EventArgs)
        OnFormatColorClear("COLS")
    End Sub

    Private Sub OnFormatColorClearAll(ByVal sender As Object, ByVal e As System.EventArgs)
        OnFormatColorClear("ALL")
    End Sub

    ''' <summary>
    ''' Accepts "ROWS", "COLS" or "ALL". Any other value clears nothing but still redraws.
    ''' </summary>
    Private Sub OnFormatColorClear(ByVal WhatToClear As String)

        If WhatToClear = "ROWS" Then
            IQueryTableStyle.SetValue("DoIHaveRowColors", False)
            IQueryTableStyle.SetValue("RowColors", "")
            ' Row members live in RowColorsMembersSet and column members in ColumnColorsMembers.
            ' Both the property and the style key must be cleared to keep them in step.
            QueryTableResult.RowColorsMembersSet = ""

            QueryTableResult.DoIHaveRowColors = False
        ElseIf WhatToClear = "COLS" Then
            IQueryTableStyle.SetValue("DoIHaveColumnColors", False)
            IQueryTableStyle.SetValue("ColumnColors", "")
            QueryTableResult.ColumnColorsMembers = ""

            QueryTableResult.DoIHaveColumnColors = False
        ElseIf WhatToClear = "ALL" Then
            IQueryTableStyle.SetValue("DoIHaveRowColors", False)
            IQueryTableStyle.SetValue("RowColors", "")
            QueryTableResult.RowColorsMembersSet = ""
            QueryTableResult.DoIHaveRowColors = False

            IQueryTableStyle.SetValue("DoIHaveColumnColors", False)
            IQueryTableStyle.SetValue("ColumnColors", "")
            QueryTableResult.ColumnColorsMembers = ""
            QueryTableResult.DoIHaveColumnColors = False
        End If


        ' Rebuilds through the base DisplayCellSet(True) with painting suspended, as the
        ' colour-order toggle does.
        GridQueryControl.Redraw = False
        MyBase.DisplayCellSet(True)
        GridQueryControl.Redraw = True
    End Sub

    ''' <summary>
    ''' Colours one member chosen from a context menu. The member comes from the menu item's Tag,
    ''' the format comes from FrmSelectColor, and the entry is appended to the row or column colour
    ''' list depending on where the member's hierarchy sits.
    ''' </summary>
    Private Sub OnFormatColor(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim IsDialogOk As Boolean
        Dim frmSelectColorVariation As GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectColor
        Dim newFormatString As String = ""

        ' Only a ToolStripMenuItem with a non-null Tag can supply a member; anything else returns
        ' silently.
        If sender Is Nothing Then
            Exit Sub
        End If

        If sender.GetType() IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
            Exit Sub
        End If
        Dim DropMenu As System.Windows.Forms.ToolStripMenuItem = sender

        If DropMenu Is Nothing Then
            Exit Sub
        End If
        If DropMenu.Tag Is Nothing Then
            Exit Sub
        End If

        Dim caption As String = ""
        Dim IsRowHeader As Boolean = True
        Dim hierarchyUniqueName As String = ""
        Dim levelUniqueName As String = ""
        Dim uniqueName As String = ""
        Dim myUID As String = ""

        Try
            Select Case True
                ' A parser member already carries hierarchy, level and unique names, so no cube
                ' lookup is needed.
                Case DropMenu.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim Member As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember = DropMenu.Tag
                    If Member Is Nothing Then
                        Exit Sub
                    End If

                    hierarchyUniqueName = Member.HierarchyUniqueName
                    caption = Member.Caption
                    uniqueName = Member.UniqueName
                    levelUniqueName = Member.LevelUniqueName
                ' An ADOMD member's hierarchy is looked up in the current cube, first by member
                ' unique name and then by level name. Each lookup's exceptions are ignored so that
                ' the fallback can run.
                Case DropMenu.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim Member As Microsoft.AnalysisServices.AdomdClient.Member = DropMenu.Tag
                    If Member Is Nothing Then
                        Exit Sub
                    End If
                    Try
                        hierarchyUniqueName = Me.mvarCurrentCube.MemberFromUniqueName(Member.UniqueName).HierarchyUniqueName
                    Catch ex As Exception

                    End Try
                    If String.IsNullOrEmpty(hierarchyUniqueName) = True Then
                        Try
                            hierarchyUniqueName = Me.mvarCurrentCube.LevelFromUniqueName(Member.LevelName).HierarchyUniqueName
                        Catch ex As Exception

                        End Try
                    End If
                    ' If neither lookup yields a hierarchy, the member cannot be placed in a row
                    ' or column list, so the user is told and nothing changes.
                    If String.IsNullOrEmpty(hierarchyUniqueName) = True Then
                        MessageBox.Show("There was an error obtaining hierarchy name." & vbCrLf & "element will not be colorized.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    caption = Member.Caption
                    uniqueName = Member.UniqueName
                    levelUniqueName = Member.LevelName
            End Select
        Catch ex As Exception

        End Try


        ' Start setting format string

        frmSelectColorVariation = New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectColor("A", caption)
        frmSelectColorVariation.ImageList16 = Me.ImageList16
        frmSelectColorVariation.SetButtonIcons()
        frmSelectColorVariation.CellForeColor = CellForeColor
        frmSelectColorVariation.CellBackColor = CellBackColor
        frmSelectColorVariation.ShowDialog(Me)


        ' IsDialogOk ends up True only when the dialog returned something other than OK, and that
        ' triggers the exit below.
        IsDialogOk = False
        If frmSelectColorVariation.DialogResult = Windows.Forms.DialogResult.OK Then
            newFormatString = frmSelectColorVariation.MeasureFormat
        Else
            IsDialogOk = True
        End If
        frmSelectColorVariation.Close()
        frmSelectColorVariation.Dispose()
        frmSelectColorVariation = Nothing

        If IsDialogOk = True Then
            Exit Sub
        End If

        ' Each entry reads "hierarchy||uniqueName||caption||format". A format containing "5 -
        ' levelUN||" (matched case-insensitively) gets the level unique name appended.
        If String.IsNullOrEmpty(newFormatString) = False Then
            newFormatString = hierarchyUniqueName & "||" & uniqueName & "||" & caption & "||" & newFormatString
            If newFormatString.ToLower.Contains("5 - levelUN||".ToLower) Then
                newFormatString = newFormatString & levelUniqueName
            End If
        End If

        ' A member counts as a column member only when its hierarchy is found in
        ' CPColumnQueryHierarchies; otherwise it is treated as a row member.
        If (Not (QueryTableResult.CPColumnQueryHierarchies(hierarchyUniqueName) Is Nothing)) Then
            IsRowHeader = False
        End If


        Dim s As String = ""
        ' The stored list is read only when its flag is set, so a stale string is ignored. It is
        ' passed through CheckAndRemoveSameRow before the new entry is appended.
        If IsRowHeader = True Then
            ' ok is row
            If IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowColors") = True Then
                s = IQueryTableStyle.GetValue(Of String)("RowColors")
            End If
            s = CheckAndRemoveSameRow(newFormatString, s)

            ' Entries are joined with "||||". Starting from an empty list, one entry gives
            ' "||||H||U||C||F". The separator is added even when newFormatString is empty.
            s = s & "||||" & newFormatString
            QueryTableResult.DoIHaveRowColors = True
            IQueryTableStyle.SetValue("DoIHaveRowColors", True)
            IQueryTableStyle.SetValue("RowColors", s)
            QueryTableResult.RowColorsMembersSet = s
        Else
            If IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors") = True Then
                s = IQueryTableStyle.GetValue(Of String)("ColumnColors")
            End If
            s = CheckAndRemoveSameRow(newFormatString, s)

            s = s & "||||" & newFormatString
            QueryTableResult.DoIHaveColumnColors = True
            IQueryTableStyle.SetValue("DoIHaveColumnColors", True)
            IQueryTableStyle.SetValue("ColumnColors", s)
            QueryTableResult.ColumnColorsMembers = s
        End If

        ' Re-finalises the existing result inside a grid update instead of re-querying. The
        ' mini-graph state is then reapplied and the current column is restored to the one under
        ' the mouse.
        GridQueryControl.BeginUpdate()
        Me.QueryTableResult.ShowQueryTableResult_Finalize(Me.GridQueryControl)
        GridQueryControl.EndUpdate()
        IfMiniActive()
        Me.GridQueryResults.Col = Me.mvarMouseCol
    End Sub

#End Region

#End Region


End Class

End Namespace
