' Context-menu builders and toggle handlers for the grid of a static OLAP report table. The toggle
' handlers write a new value both to the IQueryTableStyle store and to the matching
' QueryStaticResult field, then have QueryStaticResult reapply it to GridQueryControl and redraw.
' The menu builders return ToolStripMenuItem trees whose items carry the clicked member or
' hierarchy in Tag and route clicks to On... handlers. Some builders also read or set class-level
' state (menuHierarchy, myDrillOnColumns, myDrillOnRows, the grid selection), so the order of
' calls matters.
Imports System.Windows.Forms

Imports GarroTix.ChartInterfaces.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region " Drill Table Menu's "
    ''' <summary>
    ''' Toggles whether colouring takes rows or columns first. The style store is written with the
    ''' negated current field before the field itself is flipped, so both end up with the same
    ''' value. For example, a field of False writes True to the style and then becomes True.
    ''' DisplayCellSet then rebuilds the grid so the new order shows.
    ''' </summary>
    Private Sub OnColorizeRowsColsFirst_Order(ByVal sender As Object, ByVal e As EventArgs)
        Me.IQueryTableStyle.SetValue("bColorizeRowsColsFirst", Not QueryStaticResult.bColorizeRowsColsFirst)
        QueryStaticResult.bColorizeRowsColsFirst = Not QueryStaticResult.bColorizeRowsColsFirst
        Me.DisplayCellSet()
    End Sub
    Private Sub OnNULLtoZeros(ByVal sender As Object, ByVal e As EventArgs)
        Dim mystring As String = ""
        ' A Nothing sender does nothing. The type test uses exact type identity, so a subclass of
        ' ToolStripMenuItem is also ignored.
        If Not sender Is Nothing Then
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            ' The style store, not QueryStaticResult, decides the current state here. The field is
            ' only mirrored to match the new stored value.
            If Me.IQueryTableStyle.GetValue(Of Boolean)("IsItReplaceNULLwithZeros") Then
                Me.IQueryTableStyle.SetValue("IsItReplaceNULLwithZeros", False)
                QueryStaticResult.IsItReplaceNULLwithZeros = False
            Else
                Me.IQueryTableStyle.SetValue("IsItReplaceNULLwithZeros", True)
                QueryStaticResult.IsItReplaceNULLwithZeros = True
            End If
            ' Updates are suspended while the NULL/zero display is reapplied. Redraw and Update
            ' then repaint the grid once.
            Me.GridQueryControl.BeginUpdate()
            QueryStaticResult.DisplayZerosInsteadNULLs(Me.GridQueryControl, False)
            Me.GridQueryControl.Redraw = True
            Me.GridQueryControl.Update()
            Call IfMiniActive()
            ' Puts the grid's current column back to the column last recorded under the mouse,
            ' after the redraw.
            Me.GridQueryResults.Col = mvarMouseCol
        End If
    End Sub
#End Region
#Region " ----------> Drill Table object menu items <-------------- "

    ''' <summary>
    ''' Besides building the menu, this sets the class fields myDrillOnColumns and myDrillOnRows
    ''' from the member's axis: a column-axis member gives columns True and rows False, and any
    ''' other axis gives the reverse. A Nothing member leaves both fields untouched and returns
    ''' Nothing. A member without a hierarchy also returns Nothing, after the flags are set.
    ''' </summary>
    Private Function menuTextAngle(ByVal myMdxTableCellMember As AdomdInterop.Solutions.QueryStaticReportMember) As ToolStripMenuItem

        Dim myHierarchy As AdomdInterop.Solutions.QueryStaticReportHierarchy = Nothing
        If Not myMdxTableCellMember Is Nothing Then
            myHierarchy = myMdxTableCellMember.QueryStaticReportHierarchy
            If myMdxTableCellMember.TableAxisIndex = TableAxisIndexEnum.TableColumnAxis Then
                myDrillOnColumns = True
                myDrillOnRows = False
            Else
                myDrillOnColumns = False
                myDrillOnRows = True
            End If
        End If
        If myHierarchy Is Nothing Then Return Nothing

        ' Every item, including the parent, is tagged with the same hierarchy object, so each
        ' handler can tell which hierarchy the format applies to.
        Dim TextAngleMenuTop As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT, Nothing)
        TextAngleMenuTop.Tag = myHierarchy
        Dim menuTextAngelSetItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT_SET, Nothing, AddressOf OnTextAngleSet)
        menuTextAngelSetItem.Tag = myHierarchy
        TextAngleMenuTop.DropDownItems.Add(menuTextAngelSetItem)
        TextAngleMenuTop.DropDownItems.Add(New ToolStripSeparator)
        Dim menuTextAngelResetOneItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_THIS_HIERARCHY_FORMAT, Nothing, AddressOf OnTextAngleResetOneHierarchy)
        menuTextAngelResetOneItem.Tag = myHierarchy
        TextAngleMenuTop.DropDownItems.Add(menuTextAngelResetOneItem)
        Dim menuTextAngelResetItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_ALL_HIERARCHIES_FORMAT, Nothing, AddressOf OnTextAngleReset)
        menuTextAngelResetItem.Tag = myHierarchy
        TextAngleMenuTop.DropDownItems.Add(menuTextAngelResetItem)

        Return TextAngleMenuTop

    End Function

    ''' <summary>
    ''' The tags come from the class field menuHierarchy, not from the argument. That field must
    ''' therefore hold the target hierarchy before this is called. Each item carries only the
    ''' hierarchy's unique name string.
    ''' </summary>
    Private Function menuHierarchyChangeCaptionItem(ByVal myMdxTableCellMember As AdomdInterop.Solutions.QueryStaticReportMember) As ToolStripMenuItem
        Dim menuHierarchyTop As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0085_RENAME, Nothing)
        menuHierarchyTop.Tag = menuHierarchy.HierarchyUniqueName
        Dim menuHierarchyCaptionSetItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0086_SET_HIERARCHY_NAME, Nothing, AddressOf OnHierarchyChangeCaption)
        menuHierarchyCaptionSetItem.Tag = menuHierarchy.HierarchyUniqueName
        menuHierarchyTop.DropDownItems.Add(menuHierarchyCaptionSetItem)
        Dim menuHierarchyCaptionResetItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0086_RESET_HIERARCHY_NAME, Nothing, AddressOf OnHierarchyChangeCaptionReset)
        menuHierarchyCaptionResetItem.Tag = menuHierarchy.HierarchyUniqueName
        menuHierarchyTop.DropDownItems.Add(menuHierarchyCaptionResetItem)
        Return menuHierarchyTop
    End Function



    ''' <summary>
    ''' Unlike the rename menu, these tags hold the menuHierarchy object itself rather than its
    ''' unique name. The labels are fixed English text, not localized resources.
    ''' </summary>
    Private Function menuRowHIerarhiesMerge(ByVal myMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member) As ToolStripMenuItem
        Dim MergeRowsMenuTop As New ToolStripMenuItem("Merge hierarchies", Nothing)
        MergeRowsMenuTop.Tag = menuHierarchy

        Dim MergeRowsMenuItem As New ToolStripMenuItem("Merge", Nothing, AddressOf Me.OnMergeRowsMode)
        MergeRowsMenuItem.Tag = menuHierarchy
        MergeRowsMenuTop.DropDownItems.Add(MergeRowsMenuItem)
        Dim UnMergeRowsMenuItem As New ToolStripMenuItem("Unmerge", Nothing, AddressOf Me.OnUnMergeRowsMode)
        UnMergeRowsMenuItem.Tag = menuHierarchy
        MergeRowsMenuTop.DropDownItems.Add(UnMergeRowsMenuItem)
        Return MergeRowsMenuTop
    End Function


    'Menu for highliting measures
    Private Function menuColorsMenuItem(ByVal myMdxTableCellMember As AdomdInterop.Solutions.QueryStaticReportMember, Optional ByVal myDrillOnColumns As Boolean = True, Optional ByVal myDrillOnRows As Boolean = True, Optional ByVal showHide As Boolean = True) As ToolStripMenuItem


        Dim strMeasureGroupingSwitchText As String = My.Resources.CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES


        ' The Colors entry is always present. The Clear submenu is added only when row or column
        ' colours exist. The myDrillOnColumns and myDrillOnRows parameters shadow the class fields
        ' of the same name and default to True.
        Dim ColumnsMenuTop As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_COLORS, Nothing)
        ColumnsMenuTop.Tag = myMdxTableCellMember
        Dim menuFormatColor As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_COLORS, Nothing, AddressOf OnFormatColor)
        menuFormatColor.Tag = myMdxTableCellMember
        ColumnsMenuTop.DropDownItems.Add(menuFormatColor)

        If QueryStaticResult.DoIHaveRowColors Or QueryStaticResult.DoIHaveColumnColors Then
            Dim menuFormatColorClear As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_CLEAR & " ...", Nothing)
            ' Each clear entry needs both its drill flag and existing colours on that axis. For
            ' example, with myDrillOnColumns False and only column colours present, the Clear
            ' submenu holds just the clear-all entry.
            If myDrillOnColumns AndAlso QueryStaticResult.DoIHaveColumnColors Then
                Dim menuFormatColorClearColumns As New ToolStripMenuItem("... " & My.Resources.CubePlayerLocalization.Z0041_CLEAR_COLUMN_COLORS, Nothing, AddressOf OnFormatColorClearColumns)
                menuFormatColorClearColumns.Tag = myMdxTableCellMember
                menuFormatColorClear.DropDownItems.Add(menuFormatColorClearColumns)
            End If
            If myDrillOnRows AndAlso QueryStaticResult.DoIHaveRowColors Then
                Dim menuFormatColorClearRows As New ToolStripMenuItem("... " & My.Resources.CubePlayerLocalization.Z0041_CLEAR_ROW_COLORS, Nothing, AddressOf OnFormatColorClearRows)
                menuFormatColorClearRows.Tag = myMdxTableCellMember
                menuFormatColorClear.DropDownItems.Add(menuFormatColorClearRows)
            End If
            Dim menuFormatColorClearAll As New ToolStripMenuItem("... " & My.Resources.CubePlayerLocalization.Z0041_CLEAR_ALL_COLORS, Nothing, AddressOf OnFormatColorClearAll)
            menuFormatColorClearAll.Tag = myMdxTableCellMember
            menuFormatColorClear.DropDownItems.Add(menuFormatColorClearAll)
            ColumnsMenuTop.DropDownItems.Add(menuFormatColorClear)
        End If

        Return ColumnsMenuTop

    End Function

    'Menu for setting the freeze columns
    Private Function menuColumnMenuItem(ByVal myMdxTableCellMember As AdomdInterop.Solutions.QueryStaticReportMember, Optional ByVal showFrozen As Boolean = True, Optional ByVal showWidth As Boolean = True, Optional ByVal showHide As Boolean = True) As ToolStripMenuItem

        ' Builds up to three sections (frozen, width, hide), each switched by its optional flag.
        ' The Name values are fixed strings that other code can use to find these items.
        Dim ColumnsMenuTop As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_COLUMNS, Nothing)
        ColumnsMenuTop.Tag = myMdxTableCellMember
        ColumnsMenuTop.Name = "Columns"


        If showFrozen Then

            ' The frozen and width items get no Tag, unlike the hide and unhide items below.
            Dim menuColumnsFrozenItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_SET_FROZEN, Nothing, AddressOf OnFrozenColumns)
            ColumnsMenuTop.DropDownItems.Add(menuColumnsFrozenItem)
            ' A separator follows the frozen item only when both later sections are shown. With
            ' showWidth False and showHide True, the frozen and hide items sit next to each other
            ' with no separator.
            If showHide AndAlso showWidth Then
                ColumnsMenuTop.DropDownItems.Add(New ToolStripSeparator)
            End If

        End If

        If showWidth Then
            Dim menuMeasureHierarchyGroupingItem As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0065_SET_COLUMN_WIDTH, Nothing, AddressOf OnSetColumnsWidth)
            ColumnsMenuTop.DropDownItems.Add(menuMeasureHierarchyGroupingItem)

            Dim menuResetColumnWidth As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0065_RESET_COLUMN_WIDTH, Nothing, AddressOf OnResetColumnsWidth)
            ColumnsMenuTop.DropDownItems.Add(menuResetColumnWidth)
            If showHide Then
                ColumnsMenuTop.DropDownItems.Add(New ToolStripSeparator)
            End If

        End If

        If showHide Then

            Dim menuHideColumn As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0060_HIDE, Nothing, AddressOf Me.OnHideColumn)
            menuHideColumn.Tag = myMdxTableCellMember
            menuHideColumn.Name = "Hide column"
            ColumnsMenuTop.DropDownItems.Add(menuHideColumn)
            ' Unhide is offered only when the selection spans more than one column and at least
            ' one column from c1 to c2 is hidden. A single-column selection never gets it here. If
            ' c1 were greater than c2, the loop would not run.
            If Me.GridQueryControl.Selection.c1 <> Me.GridQueryControl.Selection.c2 Then
                Dim Value1 As Integer = Me.GridQueryControl.Selection.c1
                Dim Value2 As Integer = Me.GridQueryControl.Selection.c2
                Dim IsHidden As Boolean = False
                Dim IsOneHidden As Boolean = False
                For myColumn As Integer = Value1 To Value2
                    If Me.GridQueryControl.Cols(myColumn).Visible = False Then
                        IsOneHidden = True
                    End If
                Next
                If IsOneHidden = True Then

                    Dim menuUnHideColumn As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0060_UNHIDE, Nothing, AddressOf Me.OnUnHideColumn)
                    menuUnHideColumn.Tag = myMdxTableCellMember
                    menuUnHideColumn.Name = "Unhide column"
                    ColumnsMenuTop.DropDownItems.Add(menuUnHideColumn)
                End If
            End If

            ' Unhide all depends on the result's hidden-columns list, not on the current
            ' selection, so it can appear even when nothing in the selection is hidden.
            If QueryStaticResult.DoWeHaveHidenColsList Then
                ColumnsMenuTop.DropDownItems.Add(New ToolStripSeparator)
                Dim menuUnHideAllColumn As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0060_UNHIDE_ALL, Nothing, AddressOf Me.OnUnHideAllColumns)
                menuUnHideAllColumn.Tag = myMdxTableCellMember
                menuUnHideAllColumn.Name = "Unhide all"
                ColumnsMenuTop.DropDownItems.Add(menuUnHideAllColumn)
            End If

        End If


        Return ColumnsMenuTop

    End Function

#End Region
    'Possibility to wrap the text
    Private Sub OnWrapColumnsText(ByVal sender As Object, ByVal e As EventArgs)
        ' The wrap setting is kept as the strings TRUE and FALSE. Any value other than exactly
        ' TRUE, including an empty string, toggles to TRUE.
        Try
            Me.GridQueryControl.Redraw = False
            If QueryStaticResult.ColumnWrap = "TRUE" Then
                IQueryTableStyle.SetValue("colum_wrap_", "FALSE")
                QueryStaticResult.ColumnWrap = "FALSE"
            Else
                IQueryTableStyle.SetValue("colum_wrap_", "TRUE")
                QueryStaticResult.ColumnWrap = "TRUE"
            End If
            ' The new value is applied to the grid while Redraw is off, so the whole change is
            ' painted only once.
            QueryStaticResult.SetColumnWrap(Me.GridQueryControl, QueryStaticResult.ColumnWrap)
        Catch Ex As Exception
            MessageBox.Show("ResetColumnWidths - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Redraw is switched back on after the Try block, so the grid is repainted even when
        ' applying the setting threw.
        Me.GridQueryControl.Redraw = True
        Me.GridQueryControl.Refresh()
    End Sub

    ''' <summary>
    ''' Mirrors the column-wrap toggle, but uses the row_wrap_ style key and
    ''' QueryStaticResult.RowWrap.
    ''' </summary>
    Private Sub OnWrapRowsText(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.GridQueryControl.Redraw = False
            If QueryStaticResult.RowWrap = "TRUE" Then
                IQueryTableStyle.SetValue("row_wrap_", "FALSE")
                QueryStaticResult.RowWrap = "FALSE"
            Else
                IQueryTableStyle.SetValue("row_wrap_", "TRUE")
                QueryStaticResult.RowWrap = "TRUE"
            End If
            QueryStaticResult.SetRowWrap(Me.GridQueryControl, QueryStaticResult.RowWrap)
        Catch Ex As Exception
            MessageBox.Show("ResetColumnWidths - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.GridQueryControl.Redraw = True
        Me.GridQueryControl.Refresh()
    End Sub

    'Row unmerging
    Private Sub OnUnmergeRowheaders(ByVal sender As Object, ByVal e As EventArgs)
        Dim mystring As String = ""
        Dim menuItem As ToolStripMenuItem
        If Not sender Is Nothing Then
            If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Exit Sub
            menuItem = CType(sender, ToolStripMenuItem)
            If menuItem Is Nothing Then Exit Sub
            ' Toggles merging in either direction. The field is flipped first and the style store
            ' then records it as the string TRUE or FALSE.
            QueryStaticResult.bMergeRows = Not QueryStaticResult.bMergeRows
            If QueryStaticResult.bMergeRows Then
                IQueryTableStyle.SetValue("MergeRows", "TRUE")
            Else
                IQueryTableStyle.SetValue("MergeRows", "FALSE")
            End If
            ' DisplayMergeUnmerge redraws the row headers from the updated bMergeRows field, so
            ' the field must be flipped before this call.
            QueryStaticResult.DisplayMergeUnmerge(Me.GridQueryControl, False)

            Call IfMiniActive()

            Me.GridQueryResults.Col = mvarMouseCol
        End If

    End Sub

    'Possibility to set the notes to measure
    Private Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        Dim mystring As String = ""
        Dim menuItem As ToolStripMenuItem
        If Not sender Is Nothing Then
            If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Exit Sub
            Try
                menuItem = CType(sender, ToolStripMenuItem)
                If menuItem Is Nothing Then Exit Sub
                Dim myTextOnNotes As String = ""
                ' The dialog's MeasureFormat property carries the note text both in and out. It is
                ' pre-filled only when DoWeHaveNotes is exactly YES.
                Dim fNotes As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmNotes("A", "A", Nothing)
                fNotes.ImageList16 = Me.ImageList16
                If Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes") = "YES" Then
                    fNotes.MeasureFormat = Me.IQueryTableStyle.GetValue(Of String)("NotesText")
                Else
                    fNotes.MeasureFormat = ""
                End If
                fNotes.SetButtonIcons()
                fNotes.ShowDialog(Me)
                Dim Canceled As Boolean = False
                ' Cancelling or closing the dialog any way other than OK leaves the stored notes
                ' untouched.
                If fNotes.DialogResult = DialogResult.OK Then
                    myTextOnNotes = fNotes.MeasureFormat
                Else
                    Canceled = True
                End If
                fNotes.Close()
                fNotes.Dispose()
                fNotes = Nothing
                If Canceled Then Exit Sub
                ' Text that is empty or only whitespace clears the notes. NotesText becomes empty
                ' and DoWeHaveNotes becomes NO, so the next open starts blank.
                If Not myTextOnNotes.Trim = "" Then
                    Me.IQueryTableStyle.SetValue("NotesText", myTextOnNotes)
                    Me.IQueryTableStyle.SetValue("DoWeHaveNotes", "YES")
                Else
                    Me.IQueryTableStyle.SetValue("NotesText", "")
                    Me.IQueryTableStyle.SetValue("DoWeHaveNotes", "NO")
                End If

                ' CheckForNotes runs after both style keys are written, so it sees the updated
                ' values.
                Call CheckForNotes()
                Call CheckForNotes()
            Catch Ex As Exception
                MessageBox.Show("OnNotes - CPTS" & vbCrLf & Ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

End Class
End Namespace
