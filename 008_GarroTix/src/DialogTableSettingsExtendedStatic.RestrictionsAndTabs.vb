' The Static dialog's counterpart of what DialogTableSettingsExtended.RestrictionsAndTabs.vb gives that dialog and
' the Static dialog's code calls: the colour grids' edit restrictions, the option checkboxes and
' the last tab.
Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' With two rows or fewer the whole grid is read-only, because only the locked first and last
    ''' rows would exist.
    ''' </summary>
    Private Sub GriColors_Edit_Restrictions()

        ' With 5 rows, rows 1 to 3 become editable and rows 0 and 4 stay locked.
        If Me.gridColors.Rows.Count > 2 Then
            Me.gridColors.AllowEditing = True
            With Me.gridColors
                ' The first row and the last one are not editable
                .Rows(0).AllowEditing = False
                .Rows(.Rows.Count - 1).AllowEditing = False
                'the middle rows are editable

                Dim ir As Integer
                For ir = 1 To .Rows.Count - 2
                    .Rows(ir).AllowEditing = True
                Next

                Dim irr As Integer
                ' Columns 0 to 3 are always locked, which assumes the grid has at least four
                ' columns.
                For irr = 0 To 3
                    .Cols(irr).AllowEditing = False
                Next
            End With
        Else
            Me.gridColors.AllowEditing = False
        End If

    End Sub

    ''' <summary>
    ''' Applies the same row and column rules as GriColors_Edit_Restrictions, but to
    ''' GridColorsColumns.
    ''' </summary>
    Private Sub GriColorsColumn_Edit_Restrictions()

        If Me.GridColorsColumns.Rows.Count > 2 Then
            Me.GridColorsColumns.AllowEditing = True
            With Me.GridColorsColumns
                ' The first row and the last one are not editable
                .Rows(0).AllowEditing = False
                .Rows(.Rows.Count - 1).AllowEditing = False
                'the middle rows are editable

                Dim ir As Integer
                For ir = 1 To .Rows.Count - 2
                    .Rows(ir).AllowEditing = True
                Next

                Dim irr As Integer
                For irr = 0 To 3
                    .Cols(irr).AllowEditing = False
                Next
            End With
        Else
            Me.GridColorsColumns.AllowEditing = False

        End If


    End Sub

    Private Sub Mouse_C1_Grid_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridColors.MouseDown
        GriColors_Edit_Restrictions()
    End Sub

    Private Sub gridColors_Drag(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridColors.AfterDragRow

    End Sub

    ''' <summary>
    ''' Unchecking this both disables the non-formatted option and clears all three format
    ''' checkboxes, so no format choice stays set while the override is off.
    ''' </summary>
    Private Sub ChkOverrideCpSettings_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkOverrideCpSettings.CheckedChanged
        If Me.ChkOverrideCpSettings.Checked Then
            Me.ChkUseNonFormatedValues.Enabled = True
        Else
            Me.ChkUseNonFormatedValues.Enabled = False
            Me.ChkUseNonFormatedValues.Checked = False
            Me.ChkUseShortFormatNoZeros.Checked = False
            Me.ChkUseShortFormat.Checked = False
        End If
    End Sub

    Private Sub ChkFrozenRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkFrozenRows.CheckedChanged
        Me.LabelFrozenRows.Enabled = Me.ChkFrozenRows.Checked
        Me.NUDFrozenRowsIndex.Enabled = Me.ChkFrozenRows.Checked
    End Sub

    Private Sub ChkOverrideCPSubTotals_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkOverrideCPSubTotals.CheckedChanged
        Me.ChkSubTotalsAtTheTop.Enabled = Me.ChkOverrideCPSubTotals.Checked
    End Sub

    Private Sub Tab(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl.SelectedIndexChanged

        ' Stores the page Name, which SetLastTab compares against, so renaming a tab page stops it
        ' from being restored.
        LastTab = Me.TabControl.SelectedTab.Name.ToString()

    End Sub

    ''' <summary>
    ''' Maps the saved name back to a page. There is no TabPage6 case. An empty or unknown name
    ''' falls back to TabPage2, not TabPage1.
    ''' </summary>
    Public Sub SetLastTab()
        If LastTab = "TabPage1" Then
            Me.TabControl.SelectedTab = Me.TabPage1
        ElseIf LastTab = "TabPage2" Then
            Me.TabControl.SelectedTab = Me.TabPage2

        ElseIf LastTab = "TabPage3" Then
            Me.TabControl.SelectedTab = Me.TabPage3
        ElseIf LastTab = "TabPage4" Then
            Me.TabControl.SelectedTab = Me.TabPage4
        ElseIf LastTab = "TabPage5" Then
            Me.TabControl.SelectedTab = Me.TabPage5
        ElseIf LastTab = "TabPage7" Then
            Me.TabControl.SelectedTab = Me.TabPage7
        ElseIf LastTab = "TabPage8" Then
            Me.TabControl.SelectedTab = Me.TabPage8
        ElseIf LastTab = "TabPage9" Then
            Me.TabControl.SelectedTab = Me.TabPage9
        ElseIf LastTab = "TabPage10" Then
            Me.TabControl.SelectedTab = Me.TabPage10
        ElseIf LastTab = "TabPage11" Then
            Me.TabControl.SelectedTab = Me.TabPage11
        ElseIf LastTab = "TabPage12" Then
            Me.TabControl.SelectedTab = Me.TabPage12
        Else
            Me.TabControl.SelectedTab = Me.TabPage2
        End If
    End Sub

End Class
