' Handles the grid-property and context-menu commands of a static cube report table: bars, frozen
' columns, column widths, measure number formats, row and column colours, merged-rows mode and
' hierarchy captions. Handlers that need input open a modal dialog and read its values only after
' OK. The choice is then written twice: into the persisted table style through
' IQueryTableStyle.SetValue under a string key, and into the matching QueryStaticResult field, so
' both agree. Each handler ends by repainting, with a plain Refresh, a full DisplayCellSet, or
' ShowQueryTableResult_Finalize inside BeginUpdate/EndUpdate. Several then move the grid's current
' column back to mvarMouseCol.
Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region "REPORT MENU samo za STATICKI REPORTI "

#Region "REPORT MENU CALL EVENTS"

    ''' <summary>
    ''' MAIN MENU - Grid Properties --> DrawBars
    ''' </summary>
    Private Sub OnDrawBars(ByVal sender As Object, ByVal e As EventArgs)
        ' The style gets the negation of the current flag before the flag itself flips, so both
        ' end up with the same new value. Example: bars off (False) gives style True, then the
        ' flag becomes True. Swapping these two lines would store the old value in the style.
        IQueryTableStyle.SetValue("DoWeHaveBars", Not (QueryStaticResult.bDoWeHaveBars))
        QueryStaticResult.bDoWeHaveBars = Not (QueryStaticResult.bDoWeHaveBars)
        GridQueryControl.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the frozen-columns dialog with the grid's current frozen count and the enabled flag,
    ''' then on OK either resets to the default count or applies the chosen count. Cancel returns
    ''' with nothing changed. The column setting is stored under the style keys bDoWeHaveFrozenRows
    ''' and iFrozenRowNumber.
    ''' </summary>
    Private Sub OnFrozenColumns(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As DialogFrozenColumns
        Dim DialogOk As Boolean
        Dim ResetToDefault As Boolean

        Dim FrozenColumnsOld As Integer = 0
        Dim FrozenColumns As Integer = 0
        ' The starting count is kept so that confirming the dialog without changing the number can
        ' return early below.
        FrozenColumnsOld = GridQueryControl.Cols.Frozen
        frm = New DialogFrozenColumns("", "")
        frm.FrozenColumns = FrozenColumnsOld

        If (QueryStaticResult.DoWeFrozenColumns = True) Then
            frm.DoWeHaveFrozenColumns = True
        Else
            frm.DoWeHaveFrozenColumns = False
        End If

        frm.ImageList16 = Me.ImageList16
        frm.ImageList16Olap = Me.ImageList16Olap
        frm.SetButtonIcons()
        frm.ShowDialog()

        ' Results are copied into locals while the form is still alive, because the form is closed
        ' and disposed before they are used.
        DialogOk = False
        ResetToDefault = False

        If (frm.DialogOk = True) Then
            DialogOk = True
            FrozenColumns = frm.FrozenColumns
            ResetToDefault = frm.ResetToDefault
        End If

        frm.Close()
        frm.Dispose()
        frm = Nothing

        If (DialogOk = False) Then
            Exit Sub
        End If

        If (ResetToDefault = True) Then
            If mvarDisplayMode = Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.Pivot_Table Then
                ' The default frozen count is FixedColumnCount minus the columns the grid already
                ' fixes. Example: FixedColumnCount 3 and Cols.Fixed 1 give Frozen 2.
                GridQueryControl.Cols.Frozen = FixedColumnCount - GridQueryControl.Cols.Fixed
            Else
                GridQueryControl.Cols.Frozen = FixedColumnCount - GridQueryControl.Cols.Fixed
            End If

            ' A reset turns the enabled flag off but still records the default count, in both the
            ' style and QueryStaticResult.
            IQueryTableStyle.SetValue("bDoWeHaveFrozenRows", False)
            IQueryTableStyle.SetValue("iFrozenRowNumber", GridQueryControl.Cols.Frozen)

            QueryStaticResult.DoWeFrozenColumns = False
            QueryStaticResult.NumberOfFrozenColumns = GridQueryControl.Cols.Frozen

            GridQueryControl.Refresh()
            Exit Sub
        Else
            ' An unchanged count returns without touching the style, so confirming the same number
            ' does not switch freezing on.
            If FrozenColumnsOld = FrozenColumns Then
                Exit Sub
            End If

            IQueryTableStyle.SetValue("bDoWeHaveFrozenRows", True)
            IQueryTableStyle.SetValue("iFrozenRowNumber", FrozenColumns)

            QueryStaticResult.DoWeFrozenColumns = True
            QueryStaticResult.NumberOfFrozenColumns = FrozenColumns

            GridQueryControl.Cols.Frozen = FrozenColumns
            GridQueryControl.Refresh()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Reuses the frozen-columns dialog in "COLUMN_WIDTH" mode to edit the width of column
    ''' MouseCol. The dialog's FrozenColumns property carries the width into the dialog and back
    ''' out.
    ''' </summary>
    Private Sub OnSetColumnsWidth(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As DialogFrozenColumns
        Dim DialogOk As Boolean
        Dim ResetToDefault As Boolean

        Dim ColWidthOld As Integer = 0
        Dim ColWidth As Integer = 0

        ColWidthOld = GridQueryControl.Cols.Frozen
        ' This width, not the frozen count read just above, is what seeds the dialog.
        ColWidthOld = GridQueryControl.Cols.Item(MouseCol).Width
        frm = New DialogFrozenColumns("COLUMN_WIDTH", "")
        frm.FrozenColumns = ColWidthOld

        frm.DoWeHaveFrozenColumns = True

        frm.ImageList16 = Me.ImageList16
        frm.ImageList16Olap = Me.ImageList16Olap
        frm.SetButtonIcons()
        frm.ShowDialog()

        DialogOk = False
        ResetToDefault = False

        If (frm.DialogOk = True) Then
            DialogOk = True
            ColWidth = frm.FrozenColumns
            ResetToDefault = frm.ResetToDefault
        End If

        frm.Close()
        frm.Dispose()
        frm = Nothing

        If (DialogOk = False) Then
            Exit Sub
        End If

        Dim WhatColumnType As String

        ' Columns left of FixedColumnCount are "FIX" header columns and the rest are "NUMBER" data
        ' columns. Example: FixedColumnCount 2 and MouseCol 2 give "NUMBER".
        WhatColumnType = "FIX"
        If (MouseCol >= FixedColumnCount) Then
            WhatColumnType = "NUMBER"
        End If

        If (ResetToDefault = True) Then
            ' A reset passes width 0. The final True argument differs from the drag overload
            ' below, which passes False.
            Call SetTableExtendedTableProperties_SetColumnWidth(WhatColumnType, "", MouseCol, 0, True)
            GridQueryControl.Refresh()
            Exit Sub
        Else
            ' Confirming an unchanged width returns without writing anything.
            If ColWidthOld = ColWidth Then
                Exit Sub
            End If

            Call SetTableExtendedTableProperties_SetColumnWidth(WhatColumnType, "", MouseCol, ColWidth, True)

            GridQueryControl.Refresh()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Applies a width given as an index and size rather than through a dialog. When ColIndex lies
    ''' inside any selection range of GridQueryResults_MULTI, the width goes to every column of
    ''' every selection range. Otherwise only ColIndex changes.
    ''' </summary>
    Private Sub OnSetColumnsWidth(ByVal ColIndex As Integer, ByVal ColSize As Integer)
        Dim WhatColumnType As String
        WhatColumnType = "FIX"
        If (ColIndex >= FixedColumnCount) Then
            WhatColumnType = "NUMBER"
        End If

        Dim GroupSelection As Boolean
        GroupSelection = False

        If GridQueryResults_MULTI.GetSelections().Length > 0 Then
            For I As Integer = 0 To GridQueryResults_MULTI.GetSelections().Length - 1
                Dim C1 As Integer = GridQueryResults_MULTI.GetSelections()(I).c1
                Dim C2 As Integer = GridQueryResults_MULTI.GetSelections()(I).c2

                ' Scans range c1..c2 for ColIndex, and the outer loop stops at the first range
                ' that contains it. Example: with ranges 2–4 and 7–8 and ColIndex 3, the first
                ' range matches.
                For J As Integer = C1 To C2
                    If (J = ColIndex) Then
                        GroupSelection = True
                        Exit For
                    End If
                Next

                If (GroupSelection = True) Then Exit For
            Next

            If (GroupSelection = True) Then
                Dim P1, P2 As Integer

                ' After a match, every range is applied, not just the one that contained ColIndex.
                ' The column type is worked out again for each column because a range can straddle
                ' fixed and data columns. Example: range 1–3 with FixedColumnCount 2 gives FIX,
                ' NUMBER, NUMBER.
                For I As Integer = 0 To GridQueryResults_MULTI.GetSelections().Length - 1
                    P1 = GridQueryResults_MULTI.GetSelections()(I).c1
                    P2 = GridQueryResults_MULTI.GetSelections()(I).c2

                    For J As Integer = P1 To P2
                        If (J >= FixedColumnCount) Then
                            WhatColumnType = "NUMBER"
                        Else
                            WhatColumnType = "FIX"
                        End If

                        Call SetTableExtendedTableProperties_SetColumnWidth(WhatColumnType, "", J, ColSize, False)

                    Next
                Next
            Else
                Call SetTableExtendedTableProperties_SetColumnWidth(WhatColumnType, "", ColIndex, ColSize, False)
            End If
        Else
            ' With no selections at all, only the dragged column gets the new width.
            Call SetTableExtendedTableProperties_SetColumnWidth(WhatColumnType, "", ColIndex, ColSize, False)
        End If

        ' Redraw is switched on before the refresh so the new widths are painted.
        GridQueryControl.Redraw = True
        GridQueryControl.Refresh()
    End Sub

    ''' <summary>
    ''' Returns all column widths to automatic. Header columns holding Heirarchy user data and any
    ''' stored data-column widths are set to default. Rows and columns are then auto-sized and the
    ''' width collection is saved to the style. Drawing is suspended inside the Try, and the lines
    ''' after it turn drawing back on even when an error occurred.
    ''' </summary>
    Private Sub OnResetColumnsWidth(ByVal sender As Object, ByVal e As EventArgs)
        Try
            GridQueryControl.Redraw = False

            Dim Heirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim WhatTypeAxis As String = ""

            For Col As Integer = 0 To QueryStaticResult.FixedColumnCount - 1
                For row As Integer = 0 To QueryStaticResult.FixedRowCount - 1
                    ' Only header cells whose user data is exactly of type Heirarchy are handled.
                    ' GetType Is matches the exact type, so other values, subclasses included, are
                    ' skipped.
                    If (Not (GridQueryControl.GetUserData(row, Col)) Is Nothing) Then
                        If (Not (GridQueryControl.GetUserData(row, Col).GetType()) Is _
                            GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then
                            Continue For
                        End If

                        Heirarchy = CType(GridQueryControl.GetUserData(row, Col), Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        IQueryTableStyle.SetValue("colum_width_" & WhatTypeAxis, 0)
                        ' In C1FlexGrid a width of -1 returns the column to the grid's default
                        ' width.
                        GridQueryControl.Cols.Item(Col).Width = -1
                    End If
                Next
            Next

            ' Data-column widths are reset only when custom widths were recorded, and the record
            ' is emptied at the same time.
            If (Me.QueryStaticResult.ColumnWidthCollection.Count > 0) Then
                Me.QueryStaticResult.ColumnWidthCollection.Clear()
                For Col As Integer = QueryStaticResult.FixedColumnCount To QueryStaticResult.ColumnCount - 1
                    GridQueryControl.Cols.Item(Col).Width = -1
                Next
            End If

            Me.QueryStaticResult.AutoSizeRandC(GridQueryControl)
            ' The collection is saved after AutoSizeRandC, so the style holds its state as it
            ' stands after auto-sizing.
            IQueryTableStyle.SetValue("ColumnWidthCollection", Me.QueryStaticResult.ColumnWidthCollection)

        Catch ex As Exception
            ' Any failure shows a fixed error box, and execution goes on to re-enable drawing
            ' below.
            MessageBox.Show("ResetColumnWidths - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        GridQueryControl.Redraw = True
        GridQueryControl.Refresh()
    End Sub


    ''' <summary>
    ''' Changes the number format of the measure that the clicked menu item carries in its Tag. The
    ''' Tag is matched by MeasureName against QueryStaticResult.QueryMeasures, so the edit lands on
    ''' the result's own measure instance. After the format dialog, all measure cell styles are
    ''' updated and every column is auto-sized.
    ''' </summary>
    Private Sub OnFormat(ByVal sender As Object, ByVal e As EventArgs)
        Dim MeasureFormat As String = ""
        Dim dlgFormatString As Dialogs.MSOlap80.InteropAdomd.FrmSelectFormat
        Dim subItem As System.Windows.Forms.ToolStripMenuItem
        Dim DialogCancel As Boolean
        Dim FormatString As String
        Dim QueryMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim MenuMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        ' Check the sender object type, because VB allows usage of all handlers for different events, but here we want to have one handler
        If (sender Is Nothing) Then
            Exit Sub
        ElseIf (Not sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            subItem = CType(sender, ToolStripMenuItem)
        End If

        If (subItem Is Nothing) Then Exit Sub
        If (subItem.Tag Is Nothing) Then Exit Sub

        ' Select Case on a Boolean, where only the True case does anything. For any other tag
        ' type, QueryMeasure stays Nothing.
        Select Case subItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            Case True
                MenuMeasure = CType(subItem.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                If (MenuMeasure Is Nothing) Then Exit Sub

                For Each ResultMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                    If (MenuMeasure.MeasureName = ResultMeasure.MeasureName) Then
                        QueryMeasure = ResultMeasure
                        Exit For
                    End If
                Next
        End Select

        ' Still Nothing when the tag is not a QueryMeasure or no result measure has its name.
        If (QueryMeasure Is Nothing) Then Exit Sub

        FormatString = ""

        dlgFormatString = New Dialogs.MSOlap80.InteropAdomd.FrmSelectFormat("A", "A", QueryMeasure)
        dlgFormatString.ImageList16 = Me.ImageList16
        dlgFormatString.SetButtonIcons()
        dlgFormatString.ShowDialog(Me)
        DialogCancel = False
        ' The dialog result and chosen format are read before Close and Dispose.
        If (dlgFormatString.DialogResult = Windows.Forms.DialogResult.OK) Then
            MeasureFormat = dlgFormatString.MeasureFormat
        Else
            DialogCancel = True
        End If

        dlgFormatString.Close()
        dlgFormatString.Dispose()
        dlgFormatString = Nothing

        If (DialogCancel = True) Then Exit Sub

        ' Picking the measure's original format counts as removing the user format: the style flag
        ' becomes "NO" and UseFormatStringUser False. Any other format is stored with the flag
        ' "YES".
        If (MeasureFormat = QueryMeasure.FormatStringOriginal) Then
            'Azuriranje table stylea
            IQueryTableStyle.SetValue("MeasureFormat_" & QueryMeasure.MeasureName, "€|€|€")
            IQueryTableStyle.SetValue("DoWeHaveMeasureFormat_" & QueryMeasure.MeasureName, "NO")

            QueryMeasure.FormatStringUser = ""
            QueryMeasure.UseFormatStringUser = False
        Else
            'Azuriranje table stylea
            IQueryTableStyle.SetValue("MeasureFormat_" & QueryMeasure.MeasureName, MeasureFormat)
            IQueryTableStyle.SetValue("DoWeHaveMeasureFormat_" & QueryMeasure.MeasureName, "YES")

            QueryMeasure.FormatStringUser = MeasureFormat
            QueryMeasure.UseFormatStringUser = True
        End If

        Try
            GridQueryControl.Redraw = False

            ' Formats are reapplied for every measure, not only the edited one. A grid style
            ' matches when its name contains the measure caption, so caption "Sales" also matches
            ' a style named "Sales Amount".
            For Each itm As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                For Each styleitm As C1.Win.C1FlexGrid.CellStyle In GridQueryControl.Styles
                    If (styleitm.Name.Contains(itm.MeasureCaption)) Then
                        styleitm.Format = itm.FormatStringToUse
                    End If
                Next
            Next

            GridQueryControl.Redraw = True

            ' Every column is auto-sized after the formats change, since the formatted text can
            ' change width.
            For i As Integer = 0 To GridQueryControl.Cols.Count - 1
                GridQueryControl.AutoSizeCol(i)
            Next

            IfMiniGraphActive()
        Catch ex As Exception
            ' On error, drawing is turned back on and the remaining steps in the Try are skipped.
            GridQueryControl.Redraw = True
        End Try

        GridQueryResults.Col = mvarMouseCol
    End Sub

    ''' <summary>
    ''' The three Clear handlers only choose which part the shared routine below clears.
    ''' </summary>
    Private Sub OnFormatColorClearRows(ByVal sender As Object, ByVal e As EventArgs)
        OnFormatColorClear("ROWS")
    End Sub

    Private Sub OnFormatColorClearColumns(ByVal sender As Object, ByVal e As EventArgs)
        OnFormatColorClear("COLS")
    End Sub

    Private Sub OnFormatColorClearAll(ByVal sender As Object, ByVal e As EventArgs)
        OnFormatColorClear("ALL")
    End Sub

    ''' <summary>
    ''' For each chosen part, sets the colour flag False and empties the member set, in both the
    ''' style and QueryStaticResult. "ALL" does both parts. Any other string changes nothing but
    ''' still triggers the redisplay.
    ''' </summary>
    Private Sub OnFormatColorClear(ByVal WhatToClear As String)
        If (WhatToClear = "ROWS") Then
            IQueryTableStyle.SetValue("DoIHaveRowColors", False)
            IQueryTableStyle.SetValue("RowColors", "")
            QueryStaticResult.RowColorsMembersSet = ""
            QueryStaticResult.DoIHaveRowColors = False
        ElseIf (WhatToClear = "COLS") Then
            IQueryTableStyle.SetValue("DoIHaveColumnColors", False)
            IQueryTableStyle.SetValue("ColumnColors", "")
            QueryStaticResult.ColumnColorsMembersSet = ""
            QueryStaticResult.DoIHaveColumnColors = False
        ElseIf (WhatToClear = "ALL") Then
            IQueryTableStyle.SetValue("DoIHaveRowColors", False)
            IQueryTableStyle.SetValue("RowColors", "")
            QueryStaticResult.RowColorsMembersSet = ""
            QueryStaticResult.DoIHaveRowColors = False

            IQueryTableStyle.SetValue("DoIHaveColumnColors", False)
            IQueryTableStyle.SetValue("ColumnColors", "")
            QueryStaticResult.ColumnColorsMembersSet = ""
            QueryStaticResult.DoIHaveColumnColors = False
        End If

        ' The base class's DisplayCellSet rebuilds the whole display from the updated state.
        MyBase.DisplayCellSet()
    End Sub

    ''' <summary>
    ''' Switches merged-rows mode on in both the style and the result, then reruns only
    ''' ShowQueryTableResult_Finalize inside BeginUpdate/EndUpdate rather than rebuilding the cell
    ''' set. Returns at once unless the sender is a ToolStripMenuItem.
    ''' </summary>
    Private Sub OnMergeRowsMode(ByVal sender As Object, ByVal e As EventArgs)
        Dim MeasureFormat As String = ""
        Dim DialogCancel As Boolean
        Dim FormatString As String
        Dim FormatString1 As String
        Dim FormatString2 As String
        Dim FormatString3 As String
        Dim ActiveHierarchy As String
        Dim subItem As System.Windows.Forms.ToolStripMenuItem

        If (sender Is Nothing) Then
            Exit Sub
        ElseIf (Not sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            subItem = CType(sender, ToolStripMenuItem)
        End If

        FormatString = ""
        FormatString1 = ""
        DialogCancel = True
        FormatString2 = ""
        FormatString3 = ""
        ActiveHierarchy = ""

        IQueryTableStyle.SetValue("DoIHaveMergedRowsMode", True)
        QueryStaticResult.DoIHaveMergedRowsMode = True
        GridQueryControl.BeginUpdate()
        QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.EndUpdate()
        IfMiniActive()

        GridQueryResults.Col = mvarMouseCol
    End Sub

    Private Sub OnUnMergeRowsMode(ByVal sender As Object, ByVal e As EventArgs)
        Dim MeasureFormat As String = ""
        Dim DialogCancel As Boolean
        Dim FormatString As String
        Dim FormatString1 As String
        Dim FormatString2 As String
        Dim FormatString3 As String
        Dim ActiveHierarchy As String
        Dim subItem As System.Windows.Forms.ToolStripMenuItem

        If (sender Is Nothing) Then
            Exit Sub
        ElseIf (Not sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            subItem = CType(sender, ToolStripMenuItem)
        End If

        FormatString = ""
        FormatString1 = ""
        DialogCancel = True
        FormatString2 = ""
        FormatString3 = ""
        ActiveHierarchy = ""

        ' Switching the mode off instead rebuilds through DisplayCellSet followed by Refresh.
        IQueryTableStyle.SetValue("DoIHaveMergedRowsMode", False)
        QueryStaticResult.DoIHaveMergedRowsMode = False
        DisplayCellSet()
        GridQueryControl.Refresh()

        GridQueryResults.Col = mvarMouseCol
    End Sub

    ''' <summary>
    ''' Renames a hierarchy caption. The menu Tag carries a QueryStaticReportHierarchy, whose name
    ''' prefills the rename dialog unless a custom caption is already stored for its unique name. On
    ''' OK with a non-empty name, the caption is stored in HierarchyChangedCaptions and the style,
    ''' then the table is finalized again.
    ''' </summary>
    Private Sub OnHierarchyChangeCaption(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentCaption As String = ""
        Dim SubMenuItem As System.Windows.Forms.ToolStripMenuItem
        Dim Cancel As Boolean
        Dim ActiveHierarchy, HierarchyCaption As String
        Dim NewName As String
        Dim dlgRename As Dialogs.MSOlap80.InteropAdomd.FrmRename
        Dim HierarchyColumn As Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy
        If (sender Is Nothing) Then
            Exit Sub
        ElseIf (Not sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            SubMenuItem = CType(sender, ToolStripMenuItem)
        End If

        If (SubMenuItem Is Nothing) Then Exit Sub
        If (SubMenuItem.Tag Is Nothing) Then Exit Sub

        CurrentCaption = ""
        Cancel = True
        ActiveHierarchy = ""
        HierarchyCaption = ""
        NewName = ""
        HierarchyCaption = ""

        Try
            ' Any exception while reading the tag is swallowed. CurrentCaption and ActiveHierarchy
            ' then stay empty and the dialog still opens.
            Select Case SubMenuItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy)
                Case True
                    HierarchyColumn = CType(SubMenuItem.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy)
                    If (HierarchyColumn Is Nothing) Then Exit Sub
                    ActiveHierarchy = HierarchyColumn.HierarchyUniqueName
                    CurrentCaption = HierarchyColumn.HierarchyName
            End Select
        Catch ex As Exception

        End Try


        ' A caption changed earlier takes precedence over the hierarchy's own name when prefilling
        ' the dialog.
        If (QueryStaticResult.DoIHierarchyChangedCaption = True) Then
            If (QueryStaticResult.HierarchyChangedCaptions.ContainsKey(ActiveHierarchy)) Then
                CurrentCaption = QueryStaticResult.HierarchyChangedCaptions(ActiveHierarchy)
            End If
        End If

        dlgRename = New Dialogs.MSOlap80.InteropAdomd.FrmRename("A", CurrentCaption)
        dlgRename.ImageList16 = Me.ImageList16
        dlgRename.SetButtonIcons()

        dlgRename.OldName = CurrentCaption
        dlgRename.ShowDialog(Me)
        Cancel = False
        If (dlgRename.DialogResult = Windows.Forms.DialogResult.OK) Then
            HierarchyCaption = dlgRename.NewName
        Else
            Cancel = True
        End If

        dlgRename.Close()
        dlgRename.Dispose()
        dlgRename = Nothing
        If (Cancel = True) Then Exit Sub

        ' An empty new name after OK leaves the captions untouched, but the table is still
        ' finalized and redrawn below.
        If (Not (String.IsNullOrEmpty(HierarchyCaption))) Then
            'Caption se salje u custom atribut
            If (QueryStaticResult.HierarchyChangedCaptions.ContainsKey(menuHierarchy.HierarchyUniqueName)) Then
                QueryStaticResult.HierarchyChangedCaptions.Remove(menuHierarchy.HierarchyUniqueName)
            End If
            QueryStaticResult.HierarchyChangedCaptions.Add(menuHierarchy.HierarchyUniqueName, HierarchyCaption)

            'Update table style
            IQueryTableStyle.SetValue("DoIHierarchyChangedCaption", True)
            ' The whole caption collection is written to the style, not just the changed entry.
            IQueryTableStyle.SetValue("HierarchyChangedCaption", QueryStaticResult.HierarchyChangedCaptions)
            QueryStaticResult.DoIHierarchyChangedCaption = True
        End If

        GridQueryControl.BeginUpdate()
        QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.EndUpdate()

        IfMiniActive()
        GridQueryResults.Col = mvarMouseCol
    End Sub


    ''' <summary>
    ''' Clears the custom captions of all hierarchies at once. The sender must be a
    ''' ToolStripMenuItem, but the item itself is not used.
    ''' </summary>
    Private Sub OnHierarchyChangeCaptionReset(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentCaption As String = ""
        Dim SubMenuItem As System.Windows.Forms.ToolStripMenuItem


        If (sender Is Nothing) Then
            Exit Sub
        ElseIf (Not sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        End If

        'Izbrisu se al i atribut
        QueryStaticResult.HierarchyChangedCaptions.Clear()
        'Azuriraj table style za atribut - brise se cijeli dio
        IQueryTableStyle.SetValue("DoIHierarchyChangedCaption", False)
        ' The emptied collection is saved together with the False flag, so the persisted style
        ' drops every caption as well.
        IQueryTableStyle.SetValue("HierarchyChangedCaption", QueryStaticResult.HierarchyChangedCaptions)
        QueryStaticResult.DoIHierarchyChangedCaption = False

        GridQueryControl.BeginUpdate()
        QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.EndUpdate()

        IfMiniActive()
        GridQueryResults.Col = mvarMouseCol
    End Sub

#End Region


#End Region

End Class

End Namespace
