' Event handlers for a table settings dialog: two colour grids (gridColors for rows,
' GridColorsColumns for columns), a password protection panel, a set of restriction checkboxes,
' and interlocked display-option checkboxes. A cell button in either grid either copies a colour
' from the cell style of column 2 or opens a ColorDialog; sorting copies the grid's visible order
' back into the backing DataTable. The move and clear buttons edit dtColumnColors directly by
' index. After any grid edit the matching InitColors_Grid or InitColColors_Grid runs, then
' LocalizeGridRow or LocalizeGridColumns, so both grid and table stay in step. Custom dialog
' colours persist in ColorArray and ColorArrayCol, and the current password lives in sPswd.
Option Strict Off
Option Explicit On 

Imports System.Windows.Forms

Partial Public Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " General Color Picker "
    ''' <summary>
    ''' Handles a cell button in the row-colour grid. Only columns typed as Color react. The user is
    ''' first offered the default colour; declining opens the full ColorDialog, which is seeded with
    ''' the cell's current colour and the saved custom colours.
    ''' </summary>
    Private Sub gridColors_CellButtonClick(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridColors.CellButtonClick
        Dim MyDialog As New ColorDialog
        Try
            ' A blank column-1 cell means the row has no content, so nothing is edited.
            If String.IsNullOrEmpty(gridColors(e.Row, 1).ToString) Then Exit Sub
            If gridColors.Cols(e.Col).DataType Is GetType(Color) Then
                ' If the cell value cannot be read as a Color, the cell is reset to white. The
                ' dialog then opens with its own default colour.
                Try
                    MyDialog.Color = gridColors(e.Row, e.Col)
                    MyDialog.FullOpen = True
                    If Not ColorArray Is Nothing Then MyDialog.CustomColors = ColorArray
                Catch ex As Exception
                    gridColors(e.Row, e.Col) = Color.White
                End Try
                ' Column 5 is offered the BackColor of column 2's cell style, and any other Color
                ' column is offered its ForeColor. Answering Yes copies that colour and skips the
                ' dialog entirely.
                If e.Col = 5 Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_BACK_COLOR & "?", "CubePlayer", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        gridColors(e.Row, e.Col) = gridColors.GetCellStyle(e.Row, 2).BackColor
                        InitColors_Grid()
                        LocalizeGridRow()
                        Exit Sub
                    End If
                Else
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_FORE_COLOR & "?", "CubePlayer", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        gridColors(e.Row, e.Col) = gridColors.GetCellStyle(e.Row, 2).ForeColor
                        InitColors_Grid()
                        LocalizeGridRow()
                        Exit Sub
                    End If
                End If
                If MyDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' A fully transparent black, ARGB (0,0,0,0), is stored as opaque Color.Black
                    ' (255,0,0,0). This keeps a picked black from being saved as invisible.
                    If MyDialog.Color.A = 0 AndAlso MyDialog.Color.B = 0 AndAlso MyDialog.Color.G = 0 AndAlso MyDialog.Color.R = 0 Then
                        gridColors(e.Row, e.Col) = Color.Black
                    Else
                        gridColors(e.Row, e.Col) = MyDialog.Color
                    End If
                    ' The dialog's custom colours are kept, so the next picker on this grid shows
                    ' the same custom palette.
                    ColorArray = MyDialog.CustomColors
                    InitColors_Grid()
                    LocalizeGridRow()
                End If
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the user sorts gridColors. Grid rows 1 through Count-2 are copied into a
    ''' temporary table with the same schema, then written back over dtRowColors row by row, so the
    ''' table order matches the sorted grid. For example, with a header, three data rows and a
    ''' trailing row (Count = 5), grid rows 1 to 3 become table rows 0 to 2.
    ''' </summary>
    Private Sub gridColors_CellButtonClick1(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridColors.AfterSort
        Dim MyDialog As New ColorDialog
        Dim QueryString As String = ""
        Dim dtTemp As DataTable
        Dim rRowTemp As DataRow
        dtTemp = dtRowColors.Clone
        Try
            Dim row As C1.Win.C1FlexGrid.Row
            Dim iRow As DataRow
            InitColors_Grid()
            ' The loop starts at 1 to skip the header row and stops before the last grid row.
            For i As Integer = 1 To gridColors.Rows.Count - 2
                row = gridColors.Rows(i)
                rRowTemp = dtTemp.NewRow
                rRowTemp("hierarchy") = gridColors.GetData(row.Index, "hierarchy")
                rRowTemp("member") = gridColors.GetData(row.Index, "member")
                rRowTemp("mcaption") = gridColors.GetData(row.Index, "mcaption")
                ' Rebuilding through ToArgb stores a plain ARGB colour rather than a named or
                ' system colour.
                rRowTemp("fore") = Color.FromArgb(CType(gridColors.GetData(row.Index, "fore"), Color).ToArgb)
                rRowTemp("back") = Color.FromArgb(CType(gridColors.GetData(row.Index, "back"), Color).ToArgb)
                rRowTemp("font") = gridColors.GetData(row.Index, "font")
                rRowTemp("conditions") = gridColors.GetData(row.Index, "conditions")
                rRowTemp("conditions_string") = gridColors.GetData(row.Index, "conditions_string")
                dtTemp.Rows.Add(rRowTemp)
            Next
            ' Values are staged in dtTemp first and then assigned into the existing rows. Rows are
            ' matched purely by index, so dtTemp can't hold more rows than dtRowColors.
            For i As Integer = 0 To dtTemp.Rows.Count - 1
                iRow = dtTemp.Rows(i)
                rRowTemp = dtRowColors.Rows(i)
                rRowTemp("hierarchy") = iRow("hierarchy")
                rRowTemp("member") = iRow("member")
                rRowTemp("mcaption") = iRow("mcaption")
                rRowTemp("fore") = iRow("fore")
                rRowTemp("back") = iRow("back")
                rRowTemp("font") = iRow("font")
                rRowTemp("conditions") = iRow("conditions")
                rRowTemp("conditions_string") = iRow("conditions_string")
            Next
            InitColors_Grid()
            LocalizeGridRow()
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    Private Sub gridColors_CellButtonChanged(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridColors.CellChanged
    End Sub
#End Region
#Region " Columns Color"
    ''' <summary>
    ''' Moves the single selected row of GridColorsColumns up by one. Grid row n maps to
    ''' dtColumnColors row n-1 because of the header row. The guard rejects multi-row selections,
    ''' the first data row (grid row 1), the trailing last grid row, and grids with no data rows.
    ''' </summary>
    Private Sub MoveUpColumns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonMoveUpColumns.Click
        Try
            If GridColorsColumns.Selection.r1 = GridColorsColumns.Selection.r2 AndAlso GridColorsColumns.Selection.r1 > 1 AndAlso GridColorsColumns.Selection.r1 < GridColorsColumns.Rows.Count - 1 AndAlso GridColorsColumns.Rows.Count > 2 Then
                Dim iRow As DataRow
                Dim rRowTemp As DataRow
                Dim nRowNew, nRowOld As Integer
                ' Example: with grid row 3 selected, the table row at index 2 is moved to index 1.
                nRowOld = GridColorsColumns.Selection.r1 - 1
                nRowNew = nRowOld - 1
                ' Redraw is switched off while the table changes, and the Catch turns it back on
                ' if a step throws.
                GridColorsColumns.Redraw = False
                dtColumnColors = GridColorsColumns.DataSource

                iRow = dtColumnColors.Rows(nRowOld)
                rRowTemp = dtColumnColors.NewRow
                ' The values are copied into a fresh row before the old one is removed, so the
                ' reinserted row carries the same data.
                rRowTemp.ItemArray = iRow.ItemArray
                dtColumnColors.Rows.RemoveAt(nRowOld)
                dtColumnColors.Rows.InsertAt(rRowTemp, nRowNew)
                ' The grid row nRowOld displays table index nRowNew, so the selection follows the
                ' moved row.
                GridColorsColumns.Row = nRowOld
                InitColColors_Grid()
                GridColorsColumns.Redraw = True
            End If
        Catch ex As Exception
            GridColorsColumns.Redraw = True
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the selected row down by one. It needs a single-row selection, which can't be the
    ''' header, the last data row (Count-2) or the trailing row. Example: grid row 2 is table index
    ''' 1, which moves to index 2, and the selection goes to grid row 3. Exceptions here are
    ''' swallowed without a message.
    ''' </summary>
    Private Sub MoveDownColumns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonMoveDownColumns.Click
        Try
            If GridColorsColumns.Selection.r1 = GridColorsColumns.Selection.r2 AndAlso GridColorsColumns.Selection.r1 > 0 AndAlso GridColorsColumns.Selection.r1 < GridColorsColumns.Rows.Count - 2 Then
                Dim nRowNew, nRowOld As Integer
                Dim rRowTemp As DataRow
                nRowOld = GridColorsColumns.Selection.r1 - 1
                nRowNew = nRowOld + 1
                GridColorsColumns.Redraw = False
                dtColumnColors = GridColorsColumns.DataSource

                Dim iRow As DataRow
                iRow = dtColumnColors.Rows(nRowOld)
                rRowTemp = dtColumnColors.NewRow
                rRowTemp.ItemArray = iRow.ItemArray
                dtColumnColors.Rows.RemoveAt(nRowOld)
                dtColumnColors.Rows.InsertAt(rRowTemp, nRowNew)
                GridColorsColumns.Row = nRowNew + 1
                InitColColors_Grid()
                GridColorsColumns.Redraw = True
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected block of rows from dtColumnColors. A selection that starts on the last
    ''' grid row is ignored; one that ends there is clamped to the row above. A selection starting
    ''' on the header (row 0) deletes nothing.
    ''' </summary>
    Private Sub DeleteColumns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClearColumns.Click
        Dim i, start, FinishEmptyLine As Integer
        FinishEmptyLine = GridColorsColumns.Rows.Count - 1
        i = 0
        dtColumnColors = GridColorsColumns.DataSource
        start = GridColorsColumns.Selection.r1
        i = GridColorsColumns.Selection.r2
        If start = FinishEmptyLine Then
            Exit Sub
        Else
            If i = FinishEmptyLine Then i = i - 1
            If start > 0 Then
                If start > 0 Then
                    Try
                        ' Rows are deleted from the bottom up, so removing one row doesn't shift
                        ' the indices still to be deleted. Example: selecting grid rows 2 to 4
                        ' removes table rows 3, 2 and 1, in that order. Removal errors are
                        ' ignored, and the grid is rebuilt afterwards regardless.
                        For n As Integer = i To start Step -1
                            dtColumnColors.Rows.RemoveAt(n - 1)
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Else
                Exit Sub
            End If
            InitColColors_Grid()
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the row-grid picker, applied to GridColorsColumns. It keeps its own custom
    ''' palette in ColorArrayCol and relocalizes with LocalizeGridColumns.
    ''' </summary>
    Private Sub gridColorsColumns_CellButtonClick(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridColorsColumns.CellButtonClick
        Dim MyDialog As New ColorDialog
        Try
            If String.IsNullOrEmpty(GridColorsColumns(e.Row, 1).ToString) Then Exit Sub
            If GridColorsColumns.Cols(e.Col).DataType Is GetType(Color) Then
                Try
                    MyDialog.Color = GridColorsColumns(e.Row, e.Col)
                    MyDialog.FullOpen = True
                    If Not ColorArrayCol Is Nothing Then MyDialog.CustomColors = ColorArrayCol
                Catch ex As Exception
                    GridColorsColumns(e.Row, e.Col) = Color.White
                End Try
                ' Column 5 is offered the back colour of column 2's style, and other Color columns
                ' the fore colour. Answering Yes skips the dialog.
                If e.Col = 5 Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_BACK_COLOR & "?", "CubePlayer", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        GridColorsColumns(e.Row, e.Col) = GridColorsColumns.GetCellStyle(e.Row, 2).BackColor
                        InitColColors_Grid()
                        LocalizeGridColumns()
                        Exit Sub
                    End If

                Else
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00142_HEADER_FORE_COLOR & "?", "CubePlayer", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        GridColorsColumns(e.Row, e.Col) = GridColorsColumns.GetCellStyle(e.Row, 2).ForeColor
                        InitColColors_Grid()
                        LocalizeGridColumns()
                        Exit Sub
                    End If
                End If
                If MyDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' A transparent black pick is stored as opaque Color.Black, as in the row
                    ' grid.
                    If MyDialog.Color.A = 0 AndAlso MyDialog.Color.B = 0 AndAlso MyDialog.Color.G = 0 AndAlso MyDialog.Color.R = 0 Then
                        GridColorsColumns(e.Row, e.Col) = Color.Black
                    Else
                        GridColorsColumns(e.Row, e.Col) = MyDialog.Color
                    End If
                    ColorArrayCol = MyDialog.CustomColors
                    InitColColors_Grid()
                    LocalizeGridColumns()
                End If
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' After a sort of GridColorsColumns, the visible rows (1 to Count-2) are copied into a
    ''' temporary table and written back into dtColumnColors by index. The temporary table takes its
    ''' schema from dtRowColors.
    ''' </summary>
    Private Sub gridColorsColumns_CellButtonClick1(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles GridColorsColumns.AfterSort
        Dim MyDialog As New ColorDialog
        Dim QueryString As String = ""
        Dim dtTemp As DataTable
        Dim rRowTemp As DataRow
        dtTemp = dtRowColors.Clone
        Try
            Dim row As C1.Win.C1FlexGrid.Row
            Dim iRow As DataRow
            InitColColors_Grid()
            For i As Integer = 1 To GridColorsColumns.Rows.Count - 2
                row = GridColorsColumns.Rows(i)
                rRowTemp = dtTemp.NewRow
                rRowTemp("hierarchy") = GridColorsColumns.GetData(row.Index, "hierarchy")
                rRowTemp("member") = GridColorsColumns.GetData(row.Index, "member")
                rRowTemp("mcaption") = GridColorsColumns.GetData(row.Index, "mcaption")
                ' Colours are rebuilt from ToArgb, so the table stores plain ARGB values.
                rRowTemp("fore") = Color.FromArgb(CType(GridColorsColumns.GetData(row.Index, "fore"), Color).ToArgb)
                rRowTemp("back") = Color.FromArgb(CType(GridColorsColumns.GetData(row.Index, "back"), Color).ToArgb)
                rRowTemp("font") = GridColorsColumns.GetData(row.Index, "font")
                rRowTemp("conditions") = GridColorsColumns.GetData(row.Index, "conditions")
                rRowTemp("conditions_string") = GridColorsColumns.GetData(row.Index, "conditions_string")
                dtTemp.Rows.Add(rRowTemp)
            Next
            ' The copy-back assigns into existing dtColumnColors rows by position rather than
            ' replacing them.
            For i As Integer = 0 To dtTemp.Rows.Count - 1
                iRow = dtTemp.Rows(i)
                rRowTemp = dtColumnColors.Rows(i)
                rRowTemp("hierarchy") = iRow("hierarchy")
                rRowTemp("member") = iRow("member")
                rRowTemp("mcaption") = iRow("mcaption")
                rRowTemp("fore") = iRow("fore")
                rRowTemp("back") = iRow("back")
                rRowTemp("font") = iRow("font")
                rRowTemp("conditions") = iRow("conditions")
                rRowTemp("conditions_string") = iRow("conditions_string")
            Next
            InitColColors_Grid()
            LocalizeGridColumns()
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

#End Region
#Region " Protection "
    ''' <summary>
    ''' Sets the password only when it is longer than 5 characters (so at least 6) and matches the
    ''' confirmation. On failure, each failed rule shows its own message, so both may appear. Both
    ''' boxes are then cleared.
    ''' </summary>
    Private Sub Protect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonProtect.Click
        Dim i As Integer = 0
        If TextBoxNewP.Text.Length > 5 AndAlso TextBoxNewP.Text = TextBoxConfirmP.Text Then
            sPswd = TextBoxNewP.Text
        Else
            If TextBoxNewP.Text.Length <= 5 Then DisplayMessage(4)
            If TextBoxNewP.Text <> TextBoxConfirmP.Text Then DisplayMessage(3)
            TextBoxNewP.Text = ""
            TextBoxConfirmP.Text = ""
        End If
        ' The protection controls are refreshed whether or not the password changed.
        UpdateProtectionControls()
    End Sub

    ''' <summary>
    ''' Clears the password when the entered text equals sPswd. When no password is set and the box
    ''' is empty, the two match, so the unprotected message is shown.
    ''' </summary>
    Private Sub UnProtect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUnprotect.Click
        If TextBoxP.Text = sPswd Then
            DisplayMessage(1)
            TextBoxP.Text = ""
            sPswd = ""
        Else
            DisplayMessage(2)
        End If
        UpdateProtectionControls()
    End Sub
#End Region
#Region " Restrictions "
    ''' <summary>
    ''' Checks each of the 18 restriction checkboxes, and the next handler unchecks the same 18.
    ''' </summary>
    Private Sub RestrictionsCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRestrictionsChkALL.Click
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

    Private Sub RestrictionsUnCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRestrictionsUnChkALL.Click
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
#End Region
#Region " CubePlayer Advanced Settings "
    ''' <summary>
    ''' Shows a protection message chosen by code: 1 is unprotected, 2 is a wrong password, 3 is a
    ''' mismatched confirmation, and 4 is too short. Any other code shows only "." with an
    ''' exclamation icon, because ErrorTxt stays empty.
    ''' </summary>
    Private Sub DisplayMessage(ByVal MessageNumber As Integer)
        Dim ErrorTxt As String = ""
        Dim IconType As MessageBoxIcon = MessageBoxIcon.Exclamation
        Select Case MessageNumber
            Case 1
                ErrorTxt = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_UNPROTECTED
                IconType = MessageBoxIcon.Asterisk
            Case 2
                ErrorTxt = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_WRONG_PASSWD
                IconType = MessageBoxIcon.Error
            Case 3
                ErrorTxt = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_NEW_AND_CONFIRM
                IconType = MessageBoxIcon.Error
            Case 4
                ErrorTxt = My.Resources.CubePlayerLocalization.Z00088_PROTECTION_LONGER_THEN
                IconType = MessageBoxIcon.Error
        End Select
        MessageBox.Show(ErrorTxt & ".", "CubePlayer", MessageBoxButtons.OK, IconType)
    End Sub

    ''' <summary>
    ''' Applies the rules among the format checkboxes. Without the override, all three are cleared
    ''' and disabled. With it, the two short-format options are usable only while non-formatted
    ''' values is checked. If both short options end up checked, short format wins and the no-zeros
    ''' option is cleared.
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

    ''' <summary>
    ''' Every change to non-formatted values re-runs the full rule set in CheckLoadState.
    ''' </summary>
    Private Sub ChkUseNonFormatedValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseNonFormatedValues.CheckedChanged
        CheckLoadState()
    End Sub

    ''' <summary>
    ''' The two short-format options exclude each other. Clearing the other box fires its handler,
    ''' but that handler acts only on Checked = True, so the two don't loop.
    ''' </summary>
    Private Sub ChkUseShortFormat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseShortFormat.CheckedChanged
        If ChkUseShortFormat.Checked Then
            ChkUseShortFormatNoZeros.Checked = False
        End If
    End Sub

    Private Sub ChkUseShortFormatNoZeros_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseShortFormatNoZeros.CheckedChanged
        If ChkUseShortFormatNoZeros.Checked Then
            ChkUseShortFormat.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The double-blank options and the blanks text are editable only while the blanks override is
    ''' checked.
    ''' </summary>
    Private Sub ChkOverrideBlanks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkOverrideCPBlanks.CheckedChanged
        If ChkOverrideCPBlanks.Checked Then
            CheckBoxDoubleBlanksColumns.Enabled = True
            CheckBoxDoubleBlanksRows.Enabled = True
            BlanksString.Enabled = True
        Else
            CheckBoxDoubleBlanksColumns.Enabled = False
            CheckBoxDoubleBlanksRows.Enabled = False
            BlanksString.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' The hierarchy-caption option is enabled only while the hierarchy-name override is checked.
    ''' </summary>
    Private Sub ChkOverrideHierarchyName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkOverrideCPHierarchyName.CheckedChanged
        If ChkOverrideCPHierarchyName.Checked Then
            CheckBoxUseHierarchyCaption.Enabled = True
        Else
            CheckBoxUseHierarchyCaption.Enabled = False
        End If
    End Sub

#End Region


End Class
