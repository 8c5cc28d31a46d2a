' Handles the context-menu actions that add or remove a user grouping of one hierarchy's members,
' and those that add or remove the numbering row and columns of the result grid. Each handler
' first changes flags and counts on QueryTableResult and saves them with
' IQueryTableStyle.SetValue. It then inserts or removes rows and columns in GridQueryControl and
' usually calls ShowQueryTableResult_Finalize to fill the fixed area again. FixedRowCount and
' FixedColumnCount must move in step with every inserted or removed grid row and column, because
' later handlers work out their indexes from them. After each change, mini graphs are rebuilt,
' either from the measures' Display settings or through CheckAndRedrawMiniGraphs.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports System.Linq
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "User groups stuff - void"
        ''' <summary>
        ''' Opens the set-groups dialog for the hierarchy in the menu item's Tag, or for the first
        ''' hierarchy of a Dimension in the Tag. On OK it merges the returned member names into
        ''' UserGroupsCollection under the dialog's group number. The grid is then changed according
        ''' to whether groups existed before the dialog (bln_DoWeHaveGroups) and whether they exist
        ''' after it (bln_DoWeHaveUserGroups).
        ''' </summary>
        Public Sub OnMenu_UserGroupsSet(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If sender Is Nothing Then Exit Sub
            ' The exact runtime type is compared, so a sender of a type derived from
            ' ToolStripMenuItem also leaves here.
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
            If CType(sender, ToolStripMenuItem).Tag Is Nothing Then Exit Sub

            Dim mi As ToolStripMenuItem
            Dim mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

            mi = CType(sender, ToolStripMenuItem)

            ' A Tag of any other type leaves mvarHeirarchy as Nothing, and the check before
            ' extraction then exits.
            If mi.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                mvarHeirarchy = mi.Tag
            Else
                If mi.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) Then mvarHeirarchy = CType(mi.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).Heirarchies(0)
            End If

            Dim lngGroupCount As Integer = 0
            Dim MdxGrupa As String
            Dim MdxWith As String

            Dim bln_DoWeHaveGroups As Boolean = False
            Dim bln_DoWeHaveUserGroups As Boolean = False

            Dim lngFixedColumn As Integer
            Dim mvarIDSG As DialogOrganizeDimensionMembers_SetGroups

            If mvarHeirarchy Is Nothing Then Exit Sub
            If QueryTableResult Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub

            Dim eum_DohvaciNastavi As QueryTableParserMembers = Nothing
            Dim mvarRowMember As QueryAdomdCellMembers = Nothing
            Dim Adress_Col_Row As TableAxisIndexEnum = -1

            ' DisplayMode 1 or 2 fills a QueryAdomdCellMembers and 3 fills a
            ' QueryTableParserMembers. Any other value leaves both as Nothing, so the next check
            ' exits.
            Select Case DisplayMode

                Case 1, 2
                    QueryTableResult.ExtractDimensionMembers(mvarHeirarchy, mvarRowMember, Adress_Col_Row, True)

                Case 3
                    QueryTableResult.ExtractDimensionMembers(mvarHeirarchy, eum_DohvaciNastavi, Adress_Col_Row, True)
            End Select

            If (eum_DohvaciNastavi Is Nothing AndAlso mvarRowMember Is Nothing) = True Then Exit Sub
            If eum_DohvaciNastavi IsNot Nothing AndAlso eum_DohvaciNastavi.Count <= 0 Then Exit Sub
            If mvarRowMember IsNot Nothing AndAlso mvarRowMember.Count <= 0 Then Exit Sub
            ' Adress_Col_Row still being -1 after extraction means no axis was reported for the
            ' hierarchy, so nothing is grouped.
            If Adress_Col_Row = -1 Then Exit Sub

            MdxGrupa = ""
            MdxWith = ""

            mvarIDSG = New DialogOrganizeDimensionMembers_SetGroups(mvarHeirarchy, 0)
            mvarIDSG.ImageList16 = ImageList16
            mvarIDSG.ImageList16Olap = ImageList16Olap

            mvarIDSG.mvarIConfiguration = IQueryTableStyle

            ' The dialog is seeded with the current group state and name, so an existing grouping
            ' can be edited rather than restarted.
            mvarIDSG.DoWeHaveGroups = QueryTableResult.DoIHaveUserGroups
            mvarIDSG.GroupsName = QueryTableResult.UserGroupsName

            ' The state is captured before the dialog, because the grid branches below compare it
            ' with the state after the dialog.
            bln_DoWeHaveGroups = QueryTableResult.DoIHaveUserGroups

            mvarIDSG.SetButtonIcons()

            ' Select Case True takes the first collection that is not Nothing; the extraction
            ' above fills at most one of them.
            Select Case True
                Case eum_DohvaciNastavi IsNot Nothing : mvarIDSG.Members = eum_DohvaciNastavi
                Case mvarRowMember IsNot Nothing : mvarIDSG.Members = mvarRowMember
            End Select

            mvarIDSG.WithMemberExpression = QueryTableResult.WithClause

            ' ShowDialog blocks until the dialog closes. GridFixedColumnNumberCorrection is read
            ' only after that and is later used as the index for a new group column.
            mvarIDSG.ShowDialog(ParentForm)
            lngFixedColumn = GridFixedColumnNumberCorrection
            Me.BringToFront()

            ' When the dialog is not confirmed, bln_DoWeHaveUserGroups stays False, lngGroupCount
            ' stays 0 and MdxGrupa stays empty.
            If mvarIDSG.DialogOk = True Then
                MdxGrupa = mvarIDSG.MdxCommand
                MdxWith = mvarIDSG.WithMemberExpression
                lngGroupCount = mvarIDSG.BrojGrupe

                QueryTableResult.DoIHaveUserGroups = mvarIDSG.DoWeHaveGroups
                QueryTableResult.UserGroupsName = mvarIDSG.GroupsName

                bln_DoWeHaveUserGroups = QueryTableResult.DoIHaveUserGroups

            End If

            mvarIDSG.Close()
            mvarIDSG.Dispose()
            mvarIDSG = Nothing

            ' These settings are written even when the dialog is cancelled, and
            ' UserGroupsHierarchy is set to this hierarchy only when the dialog returns groups.
            IQueryTableStyle.SetValue("DoIHaveUserGroups", QueryTableResult.DoIHaveUserGroups)
            IQueryTableStyle.SetValue("UserGroupsName", QueryTableResult.UserGroupsName)
            IQueryTableStyle.SetValue("UserGroupsCollection", QueryTableResult.UserGroupsCollection)

            If bln_DoWeHaveUserGroups = True Then
                QueryTableResult.UserGroupsHierarchy = mvarHeirarchy.UniqueName
                IQueryTableStyle.SetValue("UserGroupsHierarchy", QueryTableResult.UserGroupsHierarchy)
            End If

            If bln_DoWeHaveUserGroups = True AndAlso lngGroupCount > -1 Then

                Dim strPomGroupTable() As String
                ' The VB Split treats the whole ",|" string as one delimiter. For example,
                ' "A,|B,|" gives "A", "B" and a trailing empty entry, which the empty-string check
                ' skips.
                strPomGroupTable = Split(MdxGrupa, ",|")

                If strPomGroupTable.Length > 0 Then

                    For Each strLoopSplitTextOne As String In strPomGroupTable
                        If String.IsNullOrEmpty(strLoopSplitTextOne) = False Then
                            ' A key that already exists is removed and added again, so a member
                            ' moved into the new group takes the new number. For example, with
                            ' lngGroupCount 2, key "A" stored as "1" becomes "2". Group numbers
                            ' are stored as strings.
                            If QueryTableResult.UserGroupsCollection.ContainsKey(strLoopSplitTextOne) = False Then
                                QueryTableResult.UserGroupsCollection.Add(strLoopSplitTextOne, lngGroupCount.ToString)
                            Else
                                QueryTableResult.UserGroupsCollection.Remove(strLoopSplitTextOne)
                                QueryTableResult.UserGroupsCollection.Add(strLoopSplitTextOne, lngGroupCount.ToString)
                            End If
                        End If
                    Next

                End If

                IQueryTableStyle.SetValue("UserGroupsCollection", QueryTableResult.UserGroupsCollection)

            End If

            Dim strMdxCommand As String = ""
            Dim strWithExpression As String = ""

            ' There are four cases. Groups before and after: refresh the existing group column.
            ' Before but not after: remove columns tagged "UGRH". After but not before: insert a
            ' group column. Neither: leave the grid unchanged.
            If bln_DoWeHaveGroups = True Then
                If bln_DoWeHaveUserGroups = True Then

                    GridQueryControl.BeginUpdate()

                    Dim intGroupColumn As Integer = 0

                    ' Finalize runs after UserGroupsCollection is updated, so the fixed cells show
                    ' the new group assignments.
                    QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)

                    GridQueryControl.AutoSizeCol(intGroupColumn)

                    ' Merging is allowed on every fixed column so that neighbouring cells with
                    ' equal labels can merge.
                    For i As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        GridQueryControl.Cols(i).AllowMerging = True
                    Next

                    ' Sum rows come straight after the data rows. With FixedRowCount 2, RowCount
                    ' 10 and SumRowCount 1, the single sum row is at index 12.
                    If ResultsMode <> GridResultsModeEnum.DatatableMode Then
                        For i As Integer = 0 To QueryTableResult.SumRowCount - 1
                            GridQueryControl.Rows(QueryTableResult.FixedRowCount + QueryTableResult.RowCount + i).AllowMerging = True
                        Next
                    End If

                    GridQueryControl.EndUpdate()

                Else

                    ' Scans columns 0 to FixedColumnCount, inclusive, in the last fixed row for
                    ' the string "UGRH". Each match removes that column, lowers a positive Frozen
                    ' count by one, and lowers FixedColumnCount so that it still matches the grid.
                    For i As Integer = 0 To QueryTableResult.FixedColumnCount
                        If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, i) IsNot Nothing Then
                            If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, i).GetType Is GetType(String) AndAlso CStr(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, i)) = "UGRH" Then
                                GridQueryControl.Cols.Remove(i)
                                If GridQueryControl.Cols.Frozen > 0 Then GridQueryControl.Cols.Frozen -= 1
                                QueryTableResult.FixedColumnCount -= 1
                            End If
                        End If
                    Next

                End If
            Else
                If bln_DoWeHaveUserGroups = True Then
                    GridQueryControl.BeginUpdate()


                    Dim intGroupColumn As Integer = 0

                    ' The group column goes at the fixed-column correction index. FixedColumnCount
                    ' grows with it, and Frozen grows only when columns are already frozen, so a
                    ' grid with no frozen columns stays that way.
                    intGroupColumn = lngFixedColumn
                    GridQueryControl.Cols.Insert(intGroupColumn)
                    QueryTableResult.FixedColumnCount += 1
                    If GridQueryControl.Cols.Frozen > 0 Then GridQueryControl.Cols.Frozen += 1


                    QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)

                    GridQueryControl.AutoSizeCol(intGroupColumn)

                    For i As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        GridQueryControl.Cols(i).AllowMerging = True
                    Next

                    If ResultsMode <> GridResultsModeEnum.DatatableMode Then
                        For i As Integer = 0 To QueryTableResult.SumRowCount - 1
                            GridQueryControl.Rows(QueryTableResult.FixedRowCount + QueryTableResult.RowCount + i).AllowMerging = True
                        Next
                    End If


                    GridQueryControl.EndUpdate()

                End If
            End If

            ' The columns may have moved, so the mini graphs are rebuilt only from measures whose
            ' Display is not Nothing.
            If varMiniGraph.Active = True Then
                Dim lstConfs As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                For Each mmr As QueryMeasure In QueryTableResult.QueryMeasures
                    If mmr.Display IsNot Nothing Then
                        lstConfs.Add(mmr.Display)
                    End If
                Next
                SetMiniGraph(lstConfs, False)
            End If
        End Sub

        ''' <summary>
        ''' Clears all user-group state and saves the cleared values, using a new empty dictionary
        ''' for the collection. It then removes the grid columns tagged "UGRH". Any exception raised
        ''' in that work is shown in a message box instead of being propagated. An early Exit Sub
        ''' inside the Try also skips the mini graph refresh below.
        ''' </summary>
        Public Sub OnMenu_UserGroupsRemove(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try
                If sender Is Nothing Then Exit Sub
                If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
                If CType(sender, ToolStripMenuItem).Tag Is Nothing Then Exit Sub

                Dim mi As ToolStripMenuItem
                mi = CType(sender, ToolStripMenuItem)

                Dim lngDefaultIndentLevel As Integer = 0
                Dim bln_DoWeHaveGroups As Boolean = False
                Dim bln_DoWeHaveUserGroups As Boolean = False

                If QueryTableResult Is Nothing Then Exit Sub
                If QueryTableResult.CellSet Is Nothing Then Exit Sub
                If mvarCurrentCube Is Nothing Then Exit Sub

                QueryTableResult.DoIHaveUserGroups = False
                QueryTableResult.UserGroupsName = ""
                QueryTableResult.UserGroupsHierarchy = ""
                QueryTableResult.UserGroupsCollection = New Dictionary(Of String, String)

                IQueryTableStyle.SetValue("DoIHaveUserGroups", QueryTableResult.DoIHaveUserGroups)
                IQueryTableStyle.SetValue("UserGroupsName", QueryTableResult.UserGroupsName)
                IQueryTableStyle.SetValue("UserGroupsCollection", QueryTableResult.UserGroupsCollection)
                IQueryTableStyle.SetValue("UserGroupsHierarchy", "")

                ' The same inclusive scan as in OnMenu_UserGroupsSet is used, so FixedColumnCount
                ' and Frozen are adjusted once for each removed column.
                For i As Integer = 0 To QueryTableResult.FixedColumnCount
                    If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, i) IsNot Nothing Then
                        If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, i).GetType Is GetType(String) AndAlso CStr(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, i)) = "UGRH" Then
                            GridQueryControl.Cols.Remove(i)
                            If GridQueryControl.Cols.Frozen > 0 Then GridQueryControl.Cols.Frozen -= 1
                            QueryTableResult.FixedColumnCount -= 1
                        End If
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            If varMiniGraph.Active = True Then
                Dim lstConfs As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                For Each mmr As QueryMeasure In QueryTableResult.QueryMeasures
                    If mmr.Display IsNot Nothing Then
                        lstConfs.Add(mmr.Display)
                    End If
                Next
                SetMiniGraph(lstConfs, False)
            End If

        End Sub
#End Region

#Region "Index row - rows numbers cols numbers"
        ''' <summary>
        ''' Adds a numbering row at index 0 and a numbering column at index 0, or at index 1 in
        ''' Datatable display mode. Both fixed counts are increased before Finalize fills them.
        ''' </summary>
        Public Sub OnMenu_ColNumbersSet(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim lngDefaultIndentLevel As Integer = 0
            Dim bln_DoWeHaveUserGroups As Boolean = False
            Dim bln_DoWeHaveGroups As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub

            QueryTableResult.DoIHaveColNumbers = True
            IQueryTableStyle.SetValue("DoIHaveColNumbers", QueryTableResult.DoIHaveColNumbers)

            GridQueryControl.BeginUpdate()
            Dim intGroupColumn As Integer = 0

            ' The row is inserted first and then made fixed with Rows.Fixed, which keeps it in the
            ' header area above the data.
            GridQueryControl.Rows.Insert(intGroupColumn)
            QueryTableResult.FixedRowCount += 1

            GridQueryControl.AutoSizeRow(intGroupColumn)
            GridQueryControl.Rows.Fixed += 1

            lngDefaultIndentLevel = 0
            bln_DoWeHaveUserGroups = False
            bln_DoWeHaveGroups = False


            ''datatable
            intGroupColumn = 0
            ' In Datatable display mode the first column stays first, so the numbering column goes
            ' to index 1. OnMenu_ColNumbersRemove removes the column at that same index.
            If mvarDisplayMode = DisplayModeEnum.Datatable Then intGroupColumn = 1
            GridQueryControl.Cols.Insert(intGroupColumn)
            QueryTableResult.FixedColumnCount += 1

            QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)

            GridQueryControl.AutoSizeCol(intGroupColumn)

            For i As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                GridQueryControl.Cols(i).AllowMerging = True
            Next

            GridQueryControl.EndUpdate()

            CheckAndRedrawMiniGraphs()

            ' The calculation support of the MultiSelectFlexGrid is started only if it is not
            ' running already.
            If CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).IsCalcInitialized = False Then CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).InitCalc()

        End Sub

        ''' <summary>
        ''' Copies the grid's region boundaries from QueryTableResult into the MultiSelectFlexGrid,
        ''' always through GridQueryControl. FirstDataColumn uses this class's FixedColumnCount and
        ''' not QueryTableResult's.
        ''' </summary>
        Private Sub InitializeRowColValuesForFlexCalc(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).FirstDataColumn = FixedColumnCount
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).FirstDataRow = QueryTableResult.FixedRowCount

            ' For example, 2 fixed, 1 sum and 5 data columns give a LastDataColumn of 8, which is
            ' the total column count. LastDataRow is worked out the same way.
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).LastDataColumn = QueryTableResult.FixedColumnCount + QueryTableResult.SumColumnCount + QueryTableResult.ColumnCount
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).LastDataRow = QueryTableResult.FixedRowCount + QueryTableResult.SumRowCount + QueryTableResult.RowCount

            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).mvarFixedRow = QueryTableResult.FixedRowCount
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).mvarFixedCol = QueryTableResult.FixedColumnCount

            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).mvarSumRow = QueryTableResult.SumRowCount
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).mvarSumCol = QueryTableResult.SumColumnCount

            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).mvarDataRow = QueryTableResult.RowCount
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).mvarDataCol = QueryTableResult.ColumnCount

        End Sub

        ''' <summary>
        ''' Moves the frozen-column count by +1 when DoWeHaveToAdd is True and by -1 otherwise. The
        ''' saved "iFrozenRowNumber" value changes only when DoWeFrozenColumns is set. A decrement
        ''' is applied only to a positive value, so neither count goes below 0. For example, Frozen
        ''' 0 with a removal stays 0, and Frozen 0 with an addition becomes 1.
        ''' </summary>
        Private Sub FrozenColsCorrection(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal DoWeHaveToAdd As Boolean)
            Dim lngFreezCorr As Integer = GridQueryControl.Cols.Frozen
            Dim intPM As Integer = -1
            If DoWeHaveToAdd = True Then intPM = +1

            If QueryTableResult.DoWeFrozenColumns = True Then
                lngFreezCorr = IQueryTableStyle.GetValue(Of Integer)("iFrozenRowNumber")
                If (lngFreezCorr > 0 AndAlso DoWeHaveToAdd = False) Or (lngFreezCorr >= 0 AndAlso DoWeHaveToAdd = True) Then
                    lngFreezCorr += intPM
                    IQueryTableStyle.SetValue("iFrozenRowNumber", lngFreezCorr)
                End If
            End If

            If (GridQueryControl.Cols.Frozen > 0 AndAlso DoWeHaveToAdd = False) Or (GridQueryControl.Cols.Frozen >= 0 AndAlso DoWeHaveToAdd = True) Then
                GridQueryControl.Cols.Frozen += intPM
            End If

        End Sub

        ''' <summary>
        ''' Removes the numbering row at index 0 and the numbering column at index 0, or 1 in
        ''' Datatable mode. A Nothing sender means a call from code, and then the flag is reset
        ''' only in FlatDatatableMode.
        ''' </summary>
        Public Sub OnMenu_ColNumbersRemove(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim lngDefaultIndentLevel As Integer = 0

            Dim bln_DoWeHaveUserGroups As Boolean = False
            Dim bln_DoWeHaveGroups As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub

            ' Calculation is turned off before the fixed rows and columns are removed.
            CType(GridQueryControl, GarroTix.WinForms.MultiSelectFlexGrid).InitCalcOff()

            If sender Is Nothing = False Then
                QueryTableResult.DoIHaveColNumbers = False
                IQueryTableStyle.SetValue("DoIHaveColNumbers", QueryTableResult.DoIHaveColNumbers)
            Else
                If ResultsMode = GridResultsModeEnum.FlatDatatableMode Then
                    If QueryTableResult IsNot Nothing Then
                        QueryTableResult.DoIHaveColNumbers = False
                        IQueryTableStyle.SetValue("DoIHaveColNumbers", QueryTableResult.DoIHaveColNumbers)
                    End If
                End If
            End If

            ' The column index must match the one used by OnMenu_ColNumbersSet, or a data or
            ' header column would be removed instead.
            GridQueryControl.Cols.Remove(If(mvarDisplayMode = DisplayModeEnum.Datatable, 1, 0))
            GridQueryControl.Rows.Remove(0)

            ' Both fixed counts are lowered together with the grid's Fixed counts, so the saved
            ' counts match the grid again.
            QueryTableResult.FixedRowCount -= 1
            QueryTableResult.FixedColumnCount -= 1


            GridQueryControl.Cols.Fixed -= 1
            GridQueryControl.Rows.Fixed -= 1

            CheckAndRedrawMiniGraphs()

        End Sub

        ''' <summary>
        ''' Adds a row-numbering column after any column-numbering column, moved one further right
        ''' in Datatable display mode. For example, with column numbers present in Datatable mode,
        ''' the new column goes at index 2.
        ''' </summary>
        Public Sub OnMenu_RowNumbersSet(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim lngDefaultIndentLevel As Integer = 0
            Dim bln_DoWeHaveUserGroups As Boolean = False
            Dim bln_DoWeHaveGroups As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub

            QueryTableResult.DoIHaveRowNumbers = True
            IQueryTableStyle.SetValue("DoIHaveRowNumbers", QueryTableResult.DoIHaveRowNumbers)

            GridQueryControl.BeginUpdate()

            Dim intGroupColumn As Integer = 0


            If QueryTableResult.DoIHaveColNumbers = True Then intGroupColumn += 1


            ''datatable
            If mvarDisplayMode = DisplayModeEnum.Datatable Then intGroupColumn += 1

            GridQueryControl.Cols.Insert(intGroupColumn)
            QueryTableResult.FixedColumnCount += 1

            QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
            GridQueryControl.AutoSizeCol(intGroupColumn)

            ' Merging is enabled only from GridColumnNumberCorrection onward, so columns before
            ' that index keep their current merge setting.
            For i As Integer = GridColumnNumberCorrection To QueryTableResult.FixedColumnCount - 1
                GridQueryControl.Cols(i).AllowMerging = True
            Next

            GridQueryControl.EndUpdate()

            ' The mini graphs are redrawn because the data columns have moved one place to the
            ' right.
            CheckAndRedrawMiniGraphs()

        End Sub

#End Region


    End Class

End Namespace
