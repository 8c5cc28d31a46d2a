' Handles the events of the table settings dialog's row-color and column-color grids, its password
' protection, its restriction check boxes and its value-format options. Each color grid is backed
' by a DataTable, dtRowColors or dtColumnColors, and every edit, reorder, sort or delete changes
' that table. The grid is then rebuilt with InitColors_Grid or InitColColors_Grid, followed by the
' matching Localize call. Custom colors from the color dialog are kept in ColorArray and
' ColorArrayCol, so each grid reopens the dialog with its own palette. Protection state lives in
' sPswd, and UpdateProtectionControls runs after every protect or unprotect attempt.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.C1Excel
Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Preview
Imports System.Drawing
Imports GarroTix.Orion

Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm


    ''' <summary>
    ''' Edits one color cell of the row-color grid, but only on rows whose column 1 has text and
    ''' only in columns typed as Color. The user is first offered a reset to the color from column
    ''' 2's cell style; only if that is declined does the color dialog open.
    ''' </summary>
    Private Sub gridColors_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridColors.CellButtonClick
        Dim cd As New ColorDialog()
        Try
            If String.IsNullOrEmpty(gridColors(e.Row, 1).ToString) Then Exit Sub
            If gridColors.Cols(e.Col).DataType Is GetType(Drawing.Color) Then
                ' If the cell does not cast to Color, it is set to White and the dialog opens with
                ' its own default color.
                Try
                    cd.Color = CType(gridColors(e.Row, e.Col), Drawing.Color)
                    cd.FullOpen = True
                    If Not ColorArray Is Nothing Then
                        ' Restores the custom colors saved by the previous successful pick, which
                        ' is written back below.
                        cd.CustomColors = ColorArray
                    End If
                Catch ex As Exception
                    gridColors(e.Row, e.Col) = Color.White
                End Try
                ' Column 5 is handled as the back color and takes BackColor from column 2's style;
                ' every other Color column is handled as a fore color and takes ForeColor.
                If e.Col = 5 Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_BACK_COLOR & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Answering Yes copies the style color of column 2 in the same row and
                        ' returns without showing the dialog.
                        gridColors(e.Row, e.Col) = gridColors.GetCellStyle(e.Row, 2).BackColor
                        InitColors_Grid()
                        LocalizeGridRow()
                        Exit Sub
                    End If
                Else
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_FORE_COLOR & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        gridColors(e.Row, e.Col) = gridColors.GetCellStyle(e.Row, 2).ForeColor
                        InitColors_Grid()
                        LocalizeGridRow()
                        Exit Sub
                    End If
                End If
                ' Reached only when the reset question was answered No.
                If cd.ShowDialog(Me) = DialogResult.OK Then
                    ' A picked color whose four ARGB bytes are all zero is stored as opaque
                    ' Color.Black (A = 255) rather than as a fully transparent value.
                    If ((cd.Color.A = 0 AndAlso cd.Color.B = 0 AndAlso cd.Color.G = 0 AndAlso cd.Color.R = 0)) Then
                        gridColors(e.Row, e.Col) = Color.Black
                    Else
                        gridColors(e.Row, e.Col) = cd.Color
                    End If
                    ' Keeps the dialog's custom colors so that the next cell edit in this grid
                    ' starts with the same palette.
                    ColorArray = cd.CustomColors
                    InitColors_Grid()
                    LocalizeGridRow()
                End If
            End If
        Catch ex As Exception
            Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' After the user sorts the row-color grid, writes the displayed order back into dtRowColors.
    ''' The first pass reads every data row of the grid into a scratch table. The second pass
    ''' overwrites the rows of dtRowColors at the same indexes, field by field.
    ''' </summary>
    Private Sub gridColors_CellButtonClick1(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridColors.AfterSort
        Dim cd As New ColorDialog()
        Dim row As DataRow
        Dim newRow As DataRow
        Dim CAPTION$ = ""
        ' Clone copies only the columns, so dt starts empty with the same schema as dtRowColors.
        Dim dt As DataTable = dtRowColors.Clone()
        Try
            InitColors_Grid()
            ' Row 0 is the header and the last row is the entry row, so only rows 1 to Count - 2
            ' are read; with Count = 5, rows 1, 2 and 3 go into dt.
            For I% = 1 To gridColors.Rows.Count - 2
                Dim r As Row = gridColors.Rows(I)
                row = dt.NewRow
                row.Item("hierarchy") = gridColors.GetData(r.Index(), "hierarchy")
                row.Item("member") = gridColors.GetData(r.Index(), "member")
                row.Item("mcaption") = gridColors.GetData(r.Index(), "mcaption")
                ' Rebuilding each color from its ARGB integer stores a plain ARGB color; a named
                ' color becomes an unnamed one with the same value.
                row.Item("fore") = Color.FromArgb(CType(gridColors.GetData(r.Index(), "fore"), Color).ToArgb())
                row.Item("back") = Color.FromArgb(CType(gridColors.GetData(r.Index(), "back"), Color).ToArgb())
                row.Item("font") = gridColors.GetData(r.Index(), "font")
                row.Item("conditions") = gridColors.GetData(r.Index(), "conditions")
                row.Item("conditions_string") = gridColors.GetData(r.Index(), "conditions_string")
                dt.Rows.Add(row)
            Next
            ' Existing DataRow objects are kept and only their fields change, which needs
            ' dtRowColors to have at least as many rows as dt.
            For I% = 0 To dt.Rows.Count - 1
                newRow = dt.Rows(I)
                row = dtRowColors.Rows(I)
                row.Item("hierarchy") = newRow("hierarchy")
                row.Item("member") = newRow("member")
                row.Item("mcaption") = newRow("mcaption")
                row.Item("fore") = newRow("fore")
                row.Item("back") = newRow("back")
                row.Item("font") = newRow("font")
                row.Item("conditions") = newRow("conditions")
                row.Item("conditions_string") = newRow("conditions_string")
            Next
            InitColors_Grid()
            LocalizeGridRow()
        Catch ex As Exception
            Utility.E(ex)
        End Try
    End Sub

    Private Sub gridColors_CellButtonChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridColors.CellChanged

    End Sub

    ''' <summary>
    ''' Moves the selected row of the column-color grid one place up. For example, selecting grid
    ''' row 3 gives data index n = 2, which is removed and reinserted at m = 1. The grid row is then
    ''' set to 2, the moved row's new position.
    ''' </summary>
    Private Sub MoveUpColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        ButtonMoveUpColumns.Click
        Try
            ' Needs exactly one selected row, and that row must be neither the first data row nor
            ' the trailing entry row. Grid row r maps to data row r - 1.
            If GridColorsColumns.Selection.r1 = GridColorsColumns.Selection.r2 AndAlso GridColorsColumns.Selection.r1 > 1 AndAlso GridColorsColumns.Selection.r1 < GridColorsColumns.Rows.Count - 1 AndAlso GridColorsColumns.Rows.Count > 2 Then
                Dim n As Integer = GridColorsColumns.Selection.r1 - 1
                Dim m As Integer = n - 1
                ' Repainting stays off while the row is removed and reinserted; both the normal
                ' path and the Catch turn it back on.
                GridColorsColumns.Redraw = False
                ' The table is taken from the grid's DataSource so that edits already made in the
                ' grid are the ones that get moved.
                dtColumnColors = GridColorsColumns.DataSource
                ' The row is copied into a new DataRow because the original is detached by
                ' RemoveAt.
                Dim drr As DataRow = dtColumnColors.Rows(n)
                Dim drrx As DataRow = dtColumnColors.NewRow
                drrx.ItemArray = drr.ItemArray
                dtColumnColors.Rows.RemoveAt(n)
                dtColumnColors.Rows.InsertAt(drrx, m)
                ' Grid row n shows data row n - 1, which equals m, so the moved row stays current.
                GridColorsColumns.Row = n
                InitColColors_Grid()
                GridColorsColumns.Redraw = True
            End If
        Catch ex As Exception
            GridColorsColumns.Redraw = True
            Utility.E(ex)
        End Try
    End Sub

    Private Sub MoveDownColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        ButtonMoveDownColumns.Click
        Try
            ' A single row can move down only when it lies between grid row 1 and Count - 3. With
            ' Count = 5 (a header, three data rows and the entry row), rows 1 and 2 can move, but
            ' row 3, the last data row, cannot.
            If GridColorsColumns.Selection.r1 = GridColorsColumns.Selection.r2 AndAlso GridColorsColumns.Selection.r1 > 0 AndAlso GridColorsColumns.Selection.r1 < GridColorsColumns.Rows.Count - 2 Then
                Dim n As Integer = GridColorsColumns.Selection.r1 - 1
                Dim m As Integer = n + 1
                GridColorsColumns.Redraw = False
                dtColumnColors = GridColorsColumns.DataSource
                Dim drr As DataRow = dtColumnColors.Rows(n)
                Dim drrx As DataRow = dtColumnColors.NewRow
                drrx.ItemArray = drr.ItemArray
                dtColumnColors.Rows.RemoveAt(n)
                dtColumnColors.Rows.InsertAt(drrx, m)
                ' Data row m appears at grid row m + 1; for example, grid row 2 moves to data
                ' index 2 and grid row 3 becomes current.
                GridColorsColumns.Row = m + 1
                InitColColors_Grid()
                GridColorsColumns.Redraw = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected rows of the column-color grid from dtColumnColors. Here end2 holds the
    ''' selection's r1 and start holds its r2, so removal runs from the bottom row upward. This
    ''' keeps earlier removals from shifting the indexes of rows still to be removed.
    ''' </summary>
    Private Sub DeleteColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        ButtonClearColumns.Click
        Dim n As Integer
        Dim MaxR As Integer = 0
        Dim minR As Integer = GridColorsColumns.Rows.Count - 1
        dtColumnColors = GridColorsColumns.DataSource
        Dim end2 As Integer = GridColorsColumns.Selection.r1
        Dim start As Integer = GridColorsColumns.Selection.r2
        ' minR is the trailing entry row, so a selection whose r1 sits on it removes nothing.
        If end2 = minR Then
            'nothing to do
        Else
            ' Drops the entry row from the range. For example, with Count = 6 and grid rows 2 to 5
            ' selected, start becomes 4 and data indexes 3, 2 and 1 are removed.
            If start = minR Then start -= 1
            ' A selection whose r1 is the header row (0) leaves the method without changing the
            ' table or the grid.
            If end2 > 0 Then
                If end2 > 0 Then
                    Try
                        For n = start To end2 Step -1
                            dtColumnColors.Rows.RemoveAt(n - 1)
                        Next
                    Catch ex As Exception
                    End Try
                End If
            Else
                Exit Sub
            End If
            ' The grid is rebuilt whenever the removal loop has run, even if it stopped early on
            ' an exception.
            InitColColors_Grid()
        End If
    End Sub

    ''' <summary>
    ''' Works like the row-grid color edit, but on the column-color grid, with its own palette in
    ''' ColorArrayCol and a rebuild through InitColColors_Grid and LocalizeGridColumns.
    ''' </summary>
    Private Sub gridColorsColumns_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles GridColorsColumns.CellButtonClick
        Dim cd As New ColorDialog()
        Try
            If String.IsNullOrEmpty(GridColorsColumns(e.Row, 1).ToString) Then Exit Sub
            If GridColorsColumns.Cols(e.Col).DataType Is GetType(Drawing.Color) Then
                Try
                    cd.Color = CType(GridColorsColumns(e.Row, e.Col), Drawing.Color)
                    cd.FullOpen = True
                    If Not ColorArrayCol Is Nothing Then cd.CustomColors = ColorArrayCol
                Catch ex As Exception
                    GridColorsColumns(e.Row, e.Col) = Color.White
                End Try
                If e.Col = 5 Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_BACK_COLOR & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        GridColorsColumns(e.Row, e.Col) = GridColorsColumns.GetCellStyle(e.Row, 2).BackColor
                        InitColColors_Grid()
                        LocalizeGridColumns()
                        Exit Sub
                    End If
                Else
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_FORE_COLOR & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        GridColorsColumns(e.Row, e.Col) = GridColorsColumns.GetCellStyle(e.Row, 2).ForeColor
                        InitColColors_Grid()
                        LocalizeGridColumns()
                        Exit Sub
                    End If
                End If
                If cd.ShowDialog(Me) = DialogResult.OK Then
                    If ((cd.Color.A = 0 AndAlso cd.Color.B = 0 AndAlso cd.Color.G = 0 AndAlso cd.Color.R = 0)) Then
                        GridColorsColumns(e.Row, e.Col) = Color.Black
                    Else
                        GridColorsColumns(e.Row, e.Col) = cd.Color
                    End If
                    ColorArrayCol = cd.CustomColors
                    InitColColors_Grid()
                    LocalizeGridColumns()
                End If
            End If
        Catch ex As Exception
            Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' After the user sorts the column-color grid, writes the displayed order back into
    ''' dtColumnColors with the same two-pass copy used for the row grid.
    ''' </summary>
    Private Sub gridColorsColumns_CellButtonClick1(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles GridColorsColumns.AfterSort
        Dim cd As New ColorDialog()
        Dim row As DataRow
        Dim newRow As DataRow
        Dim CAPTION$ = ""
        ' The scratch table takes its schema from dtRowColors, so every column name read below
        ' must exist in that table as well.
        Dim dt As DataTable = dtRowColors.Clone()
        Try
            InitColColors_Grid()
            For I% = 1 To GridColorsColumns.Rows.Count - 2
                Dim r As Row = GridColorsColumns.Rows(I)
                row = dt.NewRow
                row.Item("hierarchy") = GridColorsColumns.GetData(r.Index(), "hierarchy")
                row.Item("member") = GridColorsColumns.GetData(r.Index(), "member")
                row.Item("mcaption") = GridColorsColumns.GetData(r.Index(), "mcaption")
                row.Item("fore") = Color.FromArgb(CType(GridColorsColumns.GetData(r.Index(), "fore"), Color).ToArgb())
                row.Item("back") = Color.FromArgb(CType(GridColorsColumns.GetData(r.Index(), "back"), Color).ToArgb())
                row.Item("font") = GridColorsColumns.GetData(r.Index(), "font")
                row.Item("conditions") = GridColorsColumns.GetData(r.Index(), "conditions")
                row.Item("conditions_string") = GridColorsColumns.GetData(r.Index(), "conditions_string")
                dt.Rows.Add(row)
            Next
            For I% = 0 To dt.Rows.Count - 1
                newRow = dt.Rows(I)
                ' Rows are overwritten in place by index, which needs dtColumnColors to have at
                ' least as many rows as the grid has data rows.
                row = dtColumnColors.Rows(I)
                row.Item("hierarchy") = newRow("hierarchy")
                row.Item("member") = newRow("member")
                row.Item("mcaption") = newRow("mcaption")
                row.Item("fore") = newRow("fore")
                row.Item("back") = newRow("back")
                row.Item("font") = newRow("font")
                row.Item("conditions") = newRow("conditions")
                row.Item("conditions_string") = newRow("conditions_string")
            Next
            InitColColors_Grid()
            LocalizeGridColumns()
        Catch ex As Exception
            Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A new password is accepted only when it has at least six characters and matches the
    ''' confirmation box; it is then stored in sPswd.
    ''' </summary>
    Private Sub Protect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonProtect.Click
        Dim sCondition As Integer = 0
        If TextBoxNewP.Text.Length > 5 AndAlso TextBoxNewP.Text = TextBoxConfirmP.Text Then
            sPswd = TextBoxNewP.Text
        Else
            ' Both checks run independently, so a short password that also fails to match (for
            ' example "abc" against "abd") shows message 4 and then message 3, and both boxes are
            ' cleared.
            If TextBoxNewP.Text.Length <= 5 Then DisplayMessage(4)
            If TextBoxNewP.Text <> TextBoxConfirmP.Text Then DisplayMessage(3)
            TextBoxNewP.Text = ""
            TextBoxConfirmP.Text = ""
        End If
        UpdateProtectionControls()
    End Sub

    Private Sub UnProtect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUnprotect.Click
        ' A matching password clears sPswd and the entry box; a wrong one shows message 2 and
        ' leaves sPswd unchanged.
        If TextBoxP.Text = sPswd Then
            DisplayMessage(1)
            TextBoxP.Text = ""
            sPswd = ""
        Else
            DisplayMessage(2)
        End If
        UpdateProtectionControls()
    End Sub

    ''' <summary>
    ''' Checks all eighteen restriction boxes; RestrictionsUnCheckAll_Click clears the same
    ''' eighteen, so a new restriction box must be added to both.
    ''' </summary>
    Private Sub RestrictionsCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        BtnRestrictionsChkALL.Click
        ChkbAddDimension.Checked = True
        ChkbRemoveDimension.Checked = True
        ChkbRemove.Checked = True
        ChkbIsolate.Checked = True
        ChkbDrillDown.Checked = True
        ChkbDrillUp.Checked = True
        ChkbPushToFilter.Checked = True
        ChkbMoveToAxis.Checked = True
        ChkbFilter.Checked = True
        ChkbPushAndReplace.Checked = True
        ChkbDrillThrough.Checked = True
        ChkbOrganizeMembers.Checked = True
        ChkbCreateMeasure.Checked = True
        ChkbAddRemoveMembers.Checked = True
        ChkbReplaceDimension.Checked = True
        ChkbAddFunction.Checked = True
        ChkbShowMe.Checked = True
        ChkbHowMany.Checked = True
    End Sub

    Private Sub RestrictionsUnCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        BtnRestrictionsUnChkALL.Click
        ChkbAddDimension.Checked = False
        ChkbRemoveDimension.Checked = False
        ChkbRemove.Checked = False
        ChkbIsolate.Checked = False
        ChkbDrillDown.Checked = False
        ChkbDrillUp.Checked = False
        ChkbPushToFilter.Checked = False
        ChkbMoveToAxis.Checked = False
        ChkbFilter.Checked = False
        ChkbPushAndReplace.Checked = False
        ChkbDrillThrough.Checked = False
        ChkbOrganizeMembers.Checked = False
        ChkbCreateMeasure.Checked = False
        ChkbAddRemoveMembers.Checked = False
        ChkbReplaceDimension.Checked = False
        ChkbAddFunction.Checked = False
        ChkbShowMe.Checked = False
        ChkbHowMany.Checked = False
    End Sub

    ''' <summary>
    ''' Maps codes 1 to 4 to a localized protection message with its icon: 1 is informational and 2
    ''' to 4 are errors. Any other code leaves the message empty, so only the appended period is
    ''' shown, with the Exclamation icon.
    ''' </summary>
    Private Sub DisplayMessage(ByVal MessageNumber As Integer)
        Dim Message As String = ""
        Dim Icon As MessageBoxIcon = MessageBoxIcon.Exclamation

        Select Case MessageNumber
            Case 1
                Message = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_UNPROTECTED
                Icon = MessageBoxIcon.Information
            Case 2
                Message = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_WRONG_PASSWD
                Icon = MessageBoxIcon.Error
            Case 3
                Message = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_NEW_AND_CONFIRM
                Icon = MessageBoxIcon.Error
            Case 4
                Message = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_LONGER_THEN
                Icon = MessageBoxIcon.Error
        End Select

        MessageBox.Show(Message & ".", "CubePlayer", MessageBoxButtons.OK, Icon)
    End Sub

    ''' <summary>
    ''' Applies the rules between the format check boxes. With the override off, all three are
    ''' cleared and disabled. With it on, the two short-format boxes are enabled only while the
    ''' non-formatted-values box is checked, and they are cleared otherwise.
    ''' </summary>
    Private Sub CheckLoadState()
        If ChkOverrideCpSettings.Checked Then
            If Not ChkUseNonFormatedValues.Checked Then
                ChkUseShortFormat.Checked = False
                ChkUseShortFormatNoZeros.Checked = False
                ChkUseShortFormat.Enabled = False
                ChkUseShortFormatNoZeros.Enabled = False
            Else
                ChkUseShortFormat.Enabled = True
                ChkUseShortFormatNoZeros.Enabled = True
            End If
            ' The two short-format options exclude each other; when both are checked, ShortFormat
            ' wins and NoZeros is cleared.
            If ChkUseNonFormatedValues.Checked AndAlso ChkUseShortFormat.Checked AndAlso ChkUseShortFormatNoZeros.Checked Then
                ChkUseShortFormat.Checked = True
                ChkUseShortFormatNoZeros.Checked = False
            End If
        Else
            ChkUseNonFormatedValues.Checked = False
            ChkUseShortFormat.Checked = False
            ChkUseShortFormatNoZeros.Checked = False
            ChkUseNonFormatedValues.Enabled = False
            ChkUseShortFormat.Enabled = False
            ChkUseShortFormatNoZeros.Enabled = False
        End If
    End Sub

    Private Sub ChkUseNonFormatedValues_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        ChkUseNonFormatedValues.CheckedChanged
        ' Re-applies the rules so that clearing this box also clears and disables the short-format
        ' boxes.
        CheckLoadState()
    End Sub

    Private Sub ChkUseShortFormat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        ChkUseShortFormat.CheckedChanged
        ' Setting the other box to False raises its CheckedChanged event, but that handler acts
        ' only when its box is checked, so the two handlers do not loop.
        If ChkUseShortFormat.Checked Then ChkUseShortFormatNoZeros.Checked = False
    End Sub

    Private Sub ChkUseShortFormatNoZeros_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        ChkUseShortFormatNoZeros.CheckedChanged
        If ChkUseShortFormatNoZeros.Checked Then ChkUseShortFormat.Checked = False
    End Sub

    Private Sub ChkOverrideBlanks_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        ChkOverrideCPBlanks.CheckedChanged
        ' Unlike CheckLoadState, this disables the two double-blank boxes without clearing them,
        ' so their checked state survives toggling the override.
        If ChkOverrideCPBlanks.Checked Then
            CheckBoxDoubleBlanksColumns.Enabled = True
            CheckBoxDoubleBlanksRows.Enabled = True
        Else
            CheckBoxDoubleBlanksColumns.Enabled = False
            CheckBoxDoubleBlanksRows.Enabled = False
        End If

    End Sub

    Private Sub ChkOverrideHierarchyName_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        ChkOverrideCPHierarchyName.CheckedChanged
        ' The caption box keeps its checked state while disabled; only whether the user can change
        ' it follows the override box.
        If ChkOverrideCPHierarchyName.Checked Then
            CheckBoxUseHierarchyCaption.Enabled = True
        Else
            CheckBoxUseHierarchyCaption.Enabled = False
        End If
    End Sub
End Class
