' Handlers for the result grid's context menu live here. They add or remove a row-number column,
' pick the aggregate (Count, Avg or Sum) used for a subtotal key, move subtotals above or below,
' and clear all subtotal types or the grouping column. State is shared through QueryStaticResult,
' which holds the fixed-column counts and subtotal settings, and IQueryTableStyle, where each
' choice is stored under a string key. Each of the six subtotal and grouping handlers does three
' things in order: it updates QueryStaticResult, mirrors the change into IQueryTableStyle, then
' clears the grid's subtotals, drops column 0 and re-renders the full view. The row-number
' handlers edit grid columns directly and then redraw the mini graphs.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid.Util


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region "CP3 TABLE CONTROL MANIPULATION"

    ''' <summary>
    ''' The cast throws if the grid is not a MultiSelectFlexGrid. Data starts right after the fixed
    ''' area, so 2 fixed columns and 1 fixed row give FirstDataColumn 2 and FirstDataRow 1.
    ''' </summary>
    Private Sub SetFlexCalc(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)

        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarSumCol = QueryStaticResult.SumColumnCount
        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarSumRow = QueryStaticResult.SumRowCount
        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarFixedCol = QueryStaticResult.FixedColumnCount
        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarFixedRow = QueryStaticResult.FixedRowCount
        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarDataCol = QueryStaticResult.ColumnCount
        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarDataRow = QueryStaticResult.RowCount

        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).FirstDataColumn = QueryStaticResult.FixedColumnCount
        CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).FirstDataRow = QueryStaticResult.FixedRowCount
    End Sub

    Public Sub OnMenu_RowNumbersSet(ByVal sender As Object, ByVal e As EventArgs)
        Dim counter1 As Integer = 0
        Dim DoIHaveGotDifferentTypes As Boolean = False
        Dim DoManipulateOrig As Boolean = False

        ' The flag is stored in the table style as well as the result, so the row-number setting
        ' is kept with the other style values.
        If QueryStaticResult Is Nothing Then Exit Sub
        QueryStaticResult.DoIHaveRowNumbers = True 'FIXED
        IQueryTableStyle.SetValue("DoIHaveRowNumbers", QueryStaticResult.DoIHaveRowNumbers) 'FIXED

        GridQueryControl.BeginUpdate()

        ' The insert index skips an existing column-number column and, in CubePlayer1 mode, one
        ' more column. With column numbers on in CubePlayer1 mode the new column goes in at index
        ' 2; with neither it goes in at 0.
        Dim myadd As Integer = 0
        If QueryStaticResult.DoIHaveColNumbers = True Then myadd = 1
        Dim myaddition As Integer = 0 + myadd

        If mvarDisplayMode = DisplayModeEnum.CubePlayer1 Then
            myaddition = myaddition + 1
        End If

        ' FixedColumnCount is raised right after the insert so that ShowQueryTableResult_Finalize
        ' sees the new column as part of the fixed area.
        GridQueryControl.Cols.Insert(myaddition)
        QueryStaticResult.FixedColumnCount += 1
        QueryStaticResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.AutoSizeCol(myaddition)

        ' Merging is turned on for every fixed column from GridColumnNumberCorrection to the last
        ' fixed index, which includes the new column.
        For counter1 = GridColumnNumberCorrection To QueryStaticResult.FixedColumnCount - 1
            CType(GridQueryControl.Cols(counter1), RowCol).AllowMerging = True
        Next

        GridQueryControl.EndUpdate()
        ' Columns have shifted, so the mini graphs are rebuilt while the frozen-column count is
        ' kept.
        CheckAndRedrawMiniGraphs()
    End Sub

    ''' <summary>
    ''' The row-number column is found by content, not position: the code looks for a column whose
    ''' user data in the last fixed row is the string "RWNH".
    ''' </summary>
    Public Sub OnMenu_RowNumbersRemove(ByVal sender As Object, ByVal e As EventArgs)
        Dim counter1 As Integer = 0
        Dim DoIHaveGotDifferentTypes As Boolean = False
        Dim DoManipulateOrig As Boolean = False

        If QueryStaticResult Is Nothing Then Exit Sub
        GridQueryControl.BeginUpdate()

        ' A non-Nothing sender means a menu click, which always clears the stored flag. With a
        ' Nothing sender the flag is cleared only in FullView; in other modes it stays True even
        ' though the marked column is still removed below.
        If Not sender Is Nothing Then
            QueryStaticResult.DoIHaveRowNumbers = False
            IQueryTableStyle.SetValue("DoIHaveRowNumbers", QueryStaticResult.DoIHaveRowNumbers) 'FIXED
        Else
            If ResultsMode = GridResultsModeEnum.FullView Then
                If Not QueryStaticResult Is Nothing Then
                    QueryStaticResult.DoIHaveRowNumbers = False
                    IQueryTableStyle.SetValue("DoIHaveRowNumbers", QueryStaticResult.DoIHaveRowNumbers) 'FIXED
                End If
            End If

        End If

        ' Columns 0 through FixedColumnCount inclusive are scanned. Non-string user data is
        ' skipped before CStr. Only the first "RWNH" column is removed, and FixedColumnCount drops
        ' by one along with it.
        For counter1 = 0 To QueryStaticResult.FixedColumnCount
            If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, counter1) Is Nothing = False Then
                If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, counter1).GetType Is GetType(String) Then
                    If CStr(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, counter1)) = "RWNH" Then
                        GridQueryControl.Cols.Remove(counter1)
                        QueryStaticResult.FixedColumnCount = QueryStaticResult.FixedColumnCount - 1
                        Exit For
                    End If
                End If
            End If
        Next
        ' The grid's fixed count is set to GridColumnNumberCorrection here, not to
        ' QueryStaticResult.FixedColumnCount.
        GridQueryControl.Cols.Fixed = GridColumnNumberCorrection

        GridQueryControl.EndUpdate()
        CheckAndRedrawMiniGraphs()
    End Sub

    ''' <summary>
    ''' This does nothing unless mini graphs are active. It rebuilds them from the Display
    ''' configuration of each measure that has one; measures whose Display is Nothing are left out.
    ''' </summary>
    Private Sub CheckAndRedrawMiniGraphs()
        If varMiniGraph.Active = True Then
            Dim lstConfigurations As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
            For Each objQueryMeasure As QueryMeasure In QueryStaticResult.QueryMeasures
                If objQueryMeasure.Display Is Nothing = False Then lstConfigurations.Add(objQueryMeasure.Display)
            Next
            ' The frozen-column count is saved before SetMiniGraph and restored after it, so the
            ' user's frozen columns stay the same whatever that call does.
            Dim myfreeze As Integer = GridQueryControl.Cols.Frozen
            SetMiniGraph(lstConfigurations, False)
            GridQueryControl.Cols.Frozen = myfreeze
        End If
    End Sub

    ''' <summary>
    ''' Only fixed columns 0 to FixedColumnCount - 1 are searched. The result is the index of the
    ''' first column marked "RWNH" in the last fixed row, or -1 if no column is marked.
    ''' </summary>
    Public Function Find_RowNumbersColumns() As Integer
        Dim counter1 As Integer = 0

        Find_RowNumbersColumns = -1

        For counter1 = 0 To QueryStaticResult.FixedColumnCount - 1
            If Not GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, counter1) Is Nothing Then
                If GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, counter1).GetType Is GetType(String) Then
                    If CStr(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, counter1)) = "RWNH" Then
                        Return counter1
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' The sender must be exactly a ToolStripMenuItem, since the type check does not accept derived
    ''' types. Its Tag must be a String of two parts joined by "||||".
    ''' </summary>
    Private Sub OnMenuSubTotalsCount(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        End If
        Dim myItem As System.Windows.Forms.ToolStripMenuItem
        myItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If myItem Is Nothing Then Exit Sub
        If myItem.Tag Is Nothing Then Exit Sub
        If myItem.Tag.GetType IsNot GetType(String) Then Exit Sub
        Dim sTag As String = CType(myItem.Tag, String)
        Dim sTmpString() As String
        ' A tag "A||||B" splits into {"A","B"}. A tag with no separator or with two of them gives
        ' a length other than 2, and the handler leaves with nothing changed.
        sTmpString = Split(sTag, "||||")
        If sTmpString.Length <> 2 Then Exit Sub

        'sTmpString(0) :: grammi
        'sTmpString(1) :: stili
        Try

            QueryStaticResult.DoIHaveSubtotalsColumnsType = True
            ' The first tag part is the collection key, and the stored value is that part plus
            ' "|€|€|Count". An existing key is removed and added again, which moves it to the end
            ' of the collection and leaves the counter as it is. Only a new key raises
            ' SubtotalsColumnsTypeNumber.
            If QueryStaticResult.SubTotalsColTypes.Contains(sTmpString(0)) = True Then
                QueryStaticResult.SubTotalsColTypes.Remove(sTmpString(0))
                QueryStaticResult.SubTotalsColTypes.Add(sTmpString(0) + "|€|€|" + "Count", sTmpString(0))
            Else
                QueryStaticResult.SubTotalsColTypes.Add(sTmpString(0) + "|€|€|" + "Count", sTmpString(0))
                QueryStaticResult.SubtotalsColumnsTypeNumber += 1
            End If

        Catch ex As Exception
            ' On any failure the flag and counter are reset, but entries already in
            ' SubTotalsColTypes are kept.
            QueryStaticResult.DoIHaveSubtotalsColumnsType = False
            QueryStaticResult.SubtotalsColumnsTypeNumber = 0
        End Try

        IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryStaticResult.DoIHaveSubtotalsColumnsType)
        IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryStaticResult.SubtotalsColumnsTypeNumber)
        ' Items 1 to the counter (the collection is 1-based) are joined with "|_|_|", and the
        ' trailing 5-character separator is cut off. Entries "A|€|€|Count" and "B|€|€|Avg" give
        ' "A|€|€|Count|_|_|B|€|€|Avg".
        If QueryStaticResult.SubtotalsColumnsTypeNumber > 0 Then
            sTag = ""
            For I As Integer = 1 To QueryStaticResult.SubtotalsColumnsTypeNumber
                sTag = sTag & CStr(QueryStaticResult.SubTotalsColTypes.Item(I)) & "|_|_|"
            Next
            sTag = sTag.Substring(0, sTag.Length - 5)
        End If
        IQueryTableStyle.SetValue("sSubTotalsColTypes", sTag)

        ' The subtotal rows are cleared and column 0 is removed before the full view is
        ' re-rendered from QueryStaticResult with the new settings; the fixed column widths are
        ' then set again.
        GridQueryControl.BeginUpdate()
        GridQueryControl.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
        GridQueryControl.Cols.Remove(0)
        GridQueryControl.EndUpdate()
        QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.FullView.ToString)
        mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

    ''' <summary>
    ''' This works like the Count handler except that the stored value ends in "Avg". A key that
    ''' already has Count is switched to Avg and moved to the end.
    ''' </summary>
    Private Sub OnMenuSubTotalsAvg(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        End If
        Dim myItem As System.Windows.Forms.ToolStripMenuItem
        myItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If myItem Is Nothing Then Exit Sub
        If myItem.Tag Is Nothing Then Exit Sub
        If myItem.Tag.GetType IsNot GetType(String) Then Exit Sub
        Dim sTag As String = CType(myItem.Tag, String)
        Dim sTmpString() As String
        sTmpString = Split(sTag, "||||")
        If sTmpString.Length <> 2 Then Exit Sub

        'sTmpString(0) :: grammi
        'sTmpString(1) :: stili
        Try

            QueryStaticResult.DoIHaveSubtotalsColumnsType = True
            If QueryStaticResult.SubTotalsColTypes.Contains(sTmpString(0)) = True Then
                QueryStaticResult.SubTotalsColTypes.Remove(sTmpString(0))
                QueryStaticResult.SubTotalsColTypes.Add(sTmpString(0) + "|€|€|" + "Avg", sTmpString(0))
            Else
                QueryStaticResult.SubTotalsColTypes.Add(sTmpString(0) + "|€|€|" + "Avg", sTmpString(0))
                QueryStaticResult.SubtotalsColumnsTypeNumber += 1
            End If

        Catch ex As Exception
            QueryStaticResult.DoIHaveSubtotalsColumnsType = False
            QueryStaticResult.SubtotalsColumnsTypeNumber = 0
        End Try

        IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryStaticResult.DoIHaveSubtotalsColumnsType)
        IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryStaticResult.SubtotalsColumnsTypeNumber)
        If QueryStaticResult.SubtotalsColumnsTypeNumber > 0 Then
            sTag = ""
            For I As Integer = 1 To QueryStaticResult.SubtotalsColumnsTypeNumber
                sTag = sTag & CStr(QueryStaticResult.SubTotalsColTypes.Item(I)) & "|_|_|"
            Next
            sTag = sTag.Substring(0, sTag.Length - 5)
        End If
        IQueryTableStyle.SetValue("sSubTotalsColTypes", sTag)

        GridQueryControl.BeginUpdate()
        GridQueryControl.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
        GridQueryControl.Cols.Remove(0)
        GridQueryControl.EndUpdate()
        QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.FullView.ToString)
        mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

    ''' <summary>
    ''' Sum never adds an entry. Picking Sum removes the key's Count or Avg entry and lowers the
    ''' counter, and a key with no entry leaves the collection as it is.
    ''' </summary>
    Private Sub OnMenuSubTotalsSum(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        End If
        Dim myItem As System.Windows.Forms.ToolStripMenuItem
        myItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If myItem Is Nothing Then Exit Sub
        If myItem.Tag Is Nothing Then Exit Sub
        If myItem.Tag.GetType IsNot GetType(String) Then Exit Sub

        Dim sTag As String = CType(myItem.Tag, String)
        Dim sTmpString() As String
        sTmpString = Split(sTag, "||||")
        If sTmpString.Length <> 2 Then Exit Sub

        'sTmpString(0) :: grammi
        'sTmpString(1) :: stili
        Try

            QueryStaticResult.DoIHaveSubtotalsColumnsType = True
            If QueryStaticResult.SubTotalsColTypes.Contains(sTmpString(0)) = True Then
                QueryStaticResult.SubTotalsColTypes.Remove(sTmpString(0))
                QueryStaticResult.SubtotalsColumnsTypeNumber -= 1
            End If

        Catch ex As Exception
            QueryStaticResult.DoIHaveSubtotalsColumnsType = False
            QueryStaticResult.SubtotalsColumnsTypeNumber = 0
        End Try


        ' While entries remain, the flag, the counter and the joined string are stored. Once the
        ' counter reaches 0 or below, everything is reset and stored as off with an empty string.
        If QueryStaticResult.SubtotalsColumnsTypeNumber > 0 Then
            IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryStaticResult.DoIHaveSubtotalsColumnsType)
            IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryStaticResult.SubtotalsColumnsTypeNumber)
            sTag = ""
            For I As Integer = 1 To QueryStaticResult.SubtotalsColumnsTypeNumber
                sTag = sTag & CStr(QueryStaticResult.SubTotalsColTypes.Item(I)) & "|_|_|"
            Next
            sTag = sTag.Substring(0, sTag.Length - 5)
        Else
            QueryStaticResult.DoIHaveSubtotalsColumnsType = False
            QueryStaticResult.SubtotalsColumnsTypeNumber = 0
            sTag = ""
            IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryStaticResult.DoIHaveSubtotalsColumnsType)
            IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryStaticResult.SubtotalsColumnsTypeNumber)
        End If

        ' A failure while storing the joined string is swallowed, so the grid is still rebuilt
        ' below.
        Try
            IQueryTableStyle.SetValue("sSubTotalsColTypes", sTag)
        Catch ex As Exception
            'ignore exception
        End Try

        GridQueryControl.BeginUpdate()
        GridQueryControl.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
        GridQueryControl.Cols.Remove(0)
        GridQueryControl.EndUpdate()
        QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.FullView.ToString)
        mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

    ''' <summary>
    ''' The Tag must be a String, though its value is not read. Each call flips subtotal placement
    ''' between top and bottom and keeps IsSubTotalsAtTop, the result and three style entries in
    ''' step.
    ''' </summary>
    Private Sub OnMenuSetSubtotalAboveBelow(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        End If
        Dim myItem As System.Windows.Forms.ToolStripMenuItem
        myItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If myItem Is Nothing Then Exit Sub
        If myItem.Tag Is Nothing Then Exit Sub
        If myItem.Tag.GetType IsNot GetType(String) Then Exit Sub

        If QueryStaticResult.bIsSubtotalAtTableTop = True Then
            IsSubTotalsAtTop = False
            QueryStaticResult.bIsSubtotalAtTableTop = False
            IQueryTableStyle.SetValue("CubePlayer_SubtotalsAtTop", QueryStaticResult.bIsSubtotalAtTableTop)
            IQueryTableStyle.SetValue("SubTotalsSelected", "TRUE")
            IQueryTableStyle.SetValue("SubTotalsAtTheTopString", "BOTTOM")
        Else
            IsSubTotalsAtTop = True
            QueryStaticResult.bIsSubtotalAtTableTop = True
            IQueryTableStyle.SetValue("CubePlayer_SubtotalsAtTop", QueryStaticResult.bIsSubtotalAtTableTop)
            IQueryTableStyle.SetValue("SubTotalsSelected", "TRUE")
            IQueryTableStyle.SetValue("SubTotalsAtTheTopString", "TOP")
        End If

        GridQueryControl.BeginUpdate()
        GridQueryControl.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
        GridQueryControl.Cols.Remove(0)
        GridQueryControl.EndUpdate()
        QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.FullView.ToString)
        mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

    ''' <summary>
    ''' This resets the flag, counter and collection together, so every subtotal key falls back to
    ''' having no entry; the empty string is stored inside a Try whose failure is ignored.
    ''' </summary>
    Private Sub OnMenuSubTotalsClearAll(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        End If
        Dim myItem As System.Windows.Forms.ToolStripMenuItem
        myItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If myItem Is Nothing Then Exit Sub
        If myItem.Tag Is Nothing Then Exit Sub
        If myItem.Tag.GetType IsNot GetType(String) Then Exit Sub

        QueryStaticResult.DoIHaveSubtotalsColumnsType = False
        QueryStaticResult.SubtotalsColumnsTypeNumber = 0
        QueryStaticResult.SubTotalsColTypes.Clear()
        IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryStaticResult.DoIHaveSubtotalsColumnsType)
        IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryStaticResult.SubtotalsColumnsTypeNumber)
        Try
            IQueryTableStyle.SetValue("sSubTotalsColTypes", "")
        Catch ex As Exception
            'exception do not set this value.. no need
        End Try
        GridQueryControl.BeginUpdate()
        GridQueryControl.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
        GridQueryControl.Cols.Remove(0)
        GridQueryControl.EndUpdate()
        QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.FullView.ToString)
        mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

    ''' <summary>
    ''' Grouping is switched off by setting the column to -1 and the column string to empty.
    ''' </summary>
    Private Sub OnMenuGroupingColClear(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        End If
        Dim myItem As System.Windows.Forms.ToolStripMenuItem
        myItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If myItem Is Nothing Then Exit Sub
        If myItem.Tag Is Nothing Then Exit Sub
        If myItem.Tag.GetType IsNot GetType(String) Then Exit Sub

        ' The Catch branch makes the same assignments, so grouping ends up cleared even if one of
        ' them throws, before the three values are stored.
        Try
            QueryStaticResult.DoIHaveSubtotalsGrouping = False
            QueryStaticResult.SubtotalsGroupingColumn = -1
            QueryStaticResult.SubtotalsGroupingColumnString = ""
        Catch ex As Exception
            QueryStaticResult.DoIHaveSubtotalsGrouping = False
            QueryStaticResult.SubtotalsGroupingColumn = -1
            QueryStaticResult.SubtotalsGroupingColumnString = ""
        End Try

        IQueryTableStyle.SetValue("bDoIHaveSubtotalsGrouping", QueryStaticResult.DoIHaveSubtotalsGrouping)
        IQueryTableStyle.SetValue("iSubtotalsGroupingColumn", QueryStaticResult.SubtotalsGroupingColumn)
        IQueryTableStyle.SetValue("sSubtotalsGroupingColumnString", QueryStaticResult.SubtotalsGroupingColumnString)

        GridQueryControl.BeginUpdate()
        GridQueryControl.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)
        GridQueryControl.Cols.Remove(0)
        GridQueryControl.EndUpdate()
        QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.FullView.ToString)
        mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

#End Region


End Class

End Namespace
