' Switches the result grid between display modes (plain query results, sums, percentages, max/min,
' dispersion, difference), and also removes a single hierarchy's style and repaints the grid. Each
' mode menu handler compares the requested mode with mvarResultsMode. When the mode changes, or a
' sub-total view is or was active, it stores the mode in both mvarResultsMode and
' mvarIQueryTableStyle.QueryTableResultsMode and rebuilds through IfIamDifferentView; otherwise
' IfIamTheSameView drops row numbers and redisplays the cell set.
' SetTableExtendedTableProperties_Apply, reached from RepaintResultTable, either replays the
' current mode's handler through SetTableExtendedTableProperties_ActivateResultMode or applies the
' extended table mode directly. The sub-total flags on QueryTableResult decide which path runs,
' and RepaintResultTable clears the previous-view flag afterwards.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Pivots
Imports System.Drawing.Imaging
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.WinForms
Imports GarroTix.MiniGraph
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " Protected Fields "

#End Region

#Region " Members and events for sub-total drilldown "

#End Region

#Region "Private"
    ''' <summary>
    ''' Removes the stored style of one hierarchy and redisplays the grid. The hierarchy is found
    ''' from the Tag of the clicked menu item, which may be a Heirarchy, a QueryTableParserMember or
    ''' an ADOMD Member.
    ''' </summary>
    Private Sub OnTextAngleResetOneHierarchy(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strElement As String = ""
        If (sender Is Nothing) Then Exit Sub
        ' The sender must be exactly a ToolStripMenuItem, because GetType Is compares exact types;
        ' a subclass of the menu item makes the handler exit without doing anything.
        If Not (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then Exit Sub
        Dim ContextMenu As ToolStripMenuItem
        ContextMenu = sender
        If ContextMenu Is Nothing Then Exit Sub
        If ContextMenu.Tag Is Nothing Then Exit Sub

        Dim axisH As Heirarchy
        Dim hierarhieName As String = ""
        Dim strElementForColor As String = ""
        Dim parentHierarhieName As String = ""
        Dim parentHierarhieValue As String = ""
        Dim tmpQueryTableParserMember As QueryTableParserMember
        Dim tmpMdxMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim doRows As Boolean = True
        Try
            If myDrillOnColumns Then doRows = False Else If myDrillOnRows Then doRows = True

            ' Select Case True runs the first case whose test is True. Tag types are matched
            ' exactly, so any other Tag type leaves axisH as Nothing and the method exits at the
            ' Nothing check below.
            Select Case True
                Case ContextMenu.Tag.GetType Is GetType(Heirarchy)
                    axisH = ContextMenu.Tag
                Case ContextMenu.Tag.GetType Is GetType(QueryTableParserMember)
                    tmpQueryTableParserMember = ContextMenu.Tag
                    If tmpQueryTableParserMember Is Nothing Then Exit Sub
                    hierarhieName = tmpQueryTableParserMember.HierarchyUniqueName
                    axisH = mvarCurrentCube.GetHeirarchyFromString(hierarhieName)
                Case ContextMenu.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    tmpMdxMember = ContextMenu.Tag
                    If tmpMdxMember Is Nothing Then Exit Sub
                    ' The member's hierarchy is looked up first through its unique name in the
                    ' current cube; a failure is swallowed, which leaves the name empty so that
                    ' the level lookup below is tried instead.
                    Try
                        hierarhieName = CType(mvarCurrentCube.MemberFromUniqueName(tmpMdxMember.UniqueName), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).HierarchyUniqueName
                    Catch ex As Exception
                    End Try
                    If String.IsNullOrEmpty(hierarhieName) Then
                        Try
                            hierarhieName = mvarCurrentCube.LevelFromUniqueName(tmpMdxMember.LevelName).HierarchyUniqueName
                        Catch ex As Exception
                        End Try
                    End If
                    ' Both lookups failed, so the user is told and no style is changed or
                    ' repainted.
                    If String.IsNullOrEmpty(hierarhieName) Then
                        MessageBox.Show("There was an error obtaining hierarchy name." & vbCrLf & _
                                         "element will not be colorized.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    axisH = mvarCurrentCube.GetHeirarchyFromString(hierarhieName)
            End Select
        Catch ex As Exception
        End Try
        ' Any exception inside the resolution block is swallowed, so a failed lookup also ends
        ' here with nothing changed.
        If (axisH Is Nothing) Then Exit Sub
        ' Styles are keyed by the hierarchy's unique name, so whichever Tag kind was clicked, the
        ' same dictionary entry is addressed.
        strElementForColor = axisH.UniqueName

        ' A missing key is not an error; the collection is still pushed and the grid redisplayed.
        If QueryTableResult.HierarchyStyleCollection.ContainsKey(strElementForColor) Then
            QueryTableResult.HierarchyStyleCollection.Remove(strElementForColor)
        End If

        ' The collection is always written back to the style store, and the flag follows whether
        ' any entries remain; for example, removing the only styled hierarchy leaves a count of 0
        ' and sets the flag to False in both places.
        If QueryTableResult.HierarchyStyleCollection.Count > 0 Then
            IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryTableResult.HierarchyStyleCollection)
            IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", True)
            QueryTableResult.DoWeHaveHierarchyStyleCollection = True
        Else
            IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryTableResult.HierarchyStyleCollection)
            IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", False)
            QueryTableResult.DoWeHaveHierarchyStyleCollection = False
        End If

        ' After the full redisplay, the grid's current column is restored to the column last
        ' recorded under the mouse.
        MyBase.DisplayCellSet(True)
        GridQueryControl.Redraw = True
        GridQueryResults.Col = mvarMouseCol
    End Sub

    ''' <summary>
    ''' Treats ss as rows joined by "||||", with cells inside a row joined by "||". Rows whose first
    ''' three cells equal, ignoring case, the first three cells of myMDXcommand are dropped, and the
    ''' rest are rejoined. For example, "a||b||c" against "A||B||C||||x||y||z" returns "x||y||z".
    ''' </summary>
    Private Function CheckAndRemoveSameRow(ByVal myMDXcommand As String, ByVal ss As String) As String
        Dim myNewString As String = ""
        ' If ss contains no "||" at all, it is returned unchanged.
        If ss.Contains("||") Then
            Dim myRowSplit() As String = Split(ss, "||||")
            Dim myFirstCellSplit() As String = Split(myMDXcommand, "||")
            Dim mySecondCellSplit() As String
            Dim theSecondCell As String = ""

            '## check every row and remove identical 
            If myRowSplit.Length > 0 Then
                Dim i As Integer
                For i = 0 To myRowSplit.Length - 1
                    theSecondCell = myRowSplit(i)
                    If Not (String.IsNullOrEmpty(theSecondCell)) Then
                        ' A row that is only "||" is blanked so that the rejoin below skips it.
                        If theSecondCell = "||" Then
                            myRowSplit(i) = ""
                        Else
                            ' Splitting "a||b||c||||||d" on "||||" gives "a||b||c" and "||d"; the
                            ' leading "||" is cut so the second row reads "d" and its cells line
                            ' up for the comparison.
                            If theSecondCell.StartsWith("||") Then
                                theSecondCell = theSecondCell.Substring(2, theSecondCell.Length - 2)
                                myRowSplit(i) = theSecondCell
                            End If
                            mySecondCellSplit = Split(theSecondCell, "||")
                            If mySecondCellSplit.Length > 0 Then
                                ' Only the first three cells are compared, using ToUpper, so
                                ' "Sales" and "SALES" count as the same cell.
                                If (mySecondCellSplit(0).ToUpper = myFirstCellSplit(0).ToUpper) Then
                                    If (mySecondCellSplit(1).ToUpper = myFirstCellSplit(1).ToUpper) Then
                                        If (mySecondCellSplit(2).ToUpper = myFirstCellSplit(2).ToUpper) Then
                                            myRowSplit(i) = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                Next
            End If

            ' Every non-empty row is appended with a "||||" prefix, which leaves one extra
            ' separator at the front.
            For Each mySingleStringFromRowSplit As String In myRowSplit
                If Not (mySingleStringFromRowSplit = "") Then
                    myNewString = myNewString & "||||" & mySingleStringFromRowSplit
                End If
            Next

            'remove front ||||
            If (myNewString.Length > 4) Then
                myNewString = myNewString.Substring(4, myNewString.Length - 4)
            End If

            ss = myNewString

        End If
        Return ss
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Repaints the result grid, with mini graphs when they are active
    ''' </summary>
    '''-----------------------------------------------------------------------------

    Private Sub RepaintResultTable()
        '## Only one method repaint the table
        '## Everybody modify the precondition and call the repaint method
        SetTableExtendedTableProperties()

        ' A plain table, or mini graphs switched off, goes through the normal apply path.
        ' Otherwise the mini-graph settings of every measure that has a Display are collected, and
        ' the graphs are rebuilt before the column widths are fixed.
        If Me.QueryTableResult.DisplayMode = DisplayModeEnum.TableOnly OrElse Not MiniGraph.Active Then
            SetTableExtendedTableProperties_Apply()
        Else
            ' rebuild config list
            Dim cfgList As New List(Of IMiniGraphConfiguration)
            For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                If Not measure.Display Is Nothing Then
                    cfgList.Add(measure.Display)
                End If
            Next
            SetMiniGraph(cfgList, True)
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If

        ' Clearing the previous-view flag after the repaint means the next apply only takes the
        ' sub-total path if a sub-total view is currently on.
        Me.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False

    End Sub

#End Region

#Region "[ Display Modes Methods Data ]"

    ''' <summary>
    ''' Picks how the current results mode is applied. It either replays the mode's menu handler
    ''' when a sub-total view is or was active, or calls SetTableResultsMode_TableExtended directly,
    ''' with or without the KPI image lists.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_Apply()
        ' call function depending on the current view mode
        Dim myCondition As Boolean
        Dim tempDisplayMode As DisplayModeEnum = DisplayMode
        Dim myResultsMode As GridResultsModeEnum = ResultsMode
        Dim mytmpIntResult As Integer

        ' Results larger than 200 rows or 200 columns, or ElementsOnly mode, give 1; anything else
        ' gives 0. For example, 150 rows by 250 columns gives 1, so no KPI images are passed.
        If QueryTableResult.RowCount() > 200 OrElse QueryTableResult.ColumnCount > 200 Then
            mytmpIntResult = 1
        ElseIf Not tempDisplayMode = DisplayModeEnum.ElementsOnly Then
            mytmpIntResult = 0
        Else
            mytmpIntResult = 1
        End If
        ' The Integer converts to Boolean as nonzero is True, so 1 selects the branch without
        ' image lists.
        myCondition = mytmpIntResult

        If myCondition Then
            ' While a sub-total view is or was active, the mode's own handler is replayed. Its
            ' IsOrWasSubTotalView check forces a full rebuild even though the mode has not
            ' changed.
            Dim myCondition5 As Boolean = QueryTableResult.IsNormalPlusSubTotalView Or QueryTableResult.IsNormalPlusSubTotalView_PreviousView
            If myCondition5 Then
                SetTableExtendedTableProperties_ActivateResultMode(myResultsMode)
            Else
                QueryTableResult.SetTableResultsMode_TableExtended(GridQueryControl, myResultsMode, Nothing, Nothing)
                SetTableExtendedTableProperties_SetFixColumnWidth(True)
            End If
        Else
            Dim myCondition5 As Boolean = QueryTableResult.IsNormalPlusSubTotalView Or QueryTableResult.IsNormalPlusSubTotalView_PreviousView
            If myCondition5 Then
                SetTableExtendedTableProperties_ActivateResultMode(myResultsMode)
            Else
                ' The same call as the branch above, but with the 16 and 32 pixel KPI image lists,
                ' so KPI icons are drawn only for smaller results outside ElementsOnly mode.
                QueryTableResult.SetTableResultsMode_TableExtended(GridQueryControl, myResultsMode, ImageList16KPI, ImageList32KPI)
                SetTableExtendedTableProperties_SetFixColumnWidth(True)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Maps a results mode to its menu handler and calls it with Me as the sender and Nothing as
    ''' the event args. Modes not listed do nothing, and any exception from a handler only shows a
    ''' fixed error message.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_ActivateResultMode(ByVal StariResultMod As GridResultsModeEnum)
        Try
            Select Case StariResultMod
                Case GridResultsModeEnum.Average
                    OnMenuTableResultsDisplayAverage(Me, Nothing)
                Case GridResultsModeEnum.Difference
                    OnMenuTableResultsDisplayDifference(Me, Nothing)
                Case GridResultsModeEnum.DispersionInSet
                    OnMenuTableResultsDisplayDissipationInSet(Me, Nothing)
                Case GridResultsModeEnum.MaxMin
                    OnMenuTableResultsDisplayMaxMin(Me, Nothing)
                Case GridResultsModeEnum.QueryResults
                    OnMenuTableResultsDisplayQueryResults(Me, Nothing)
                Case GridResultsModeEnum.PercentSeries
                    OnMenuTableResultsDisplayPercentSeries(Me, Nothing)
                Case GridResultsModeEnum.PercentSet
                    OnMenuTableResultsDisplayPercentSet(Me, Nothing)
                Case GridResultsModeEnum.RankSeries
                    OnMenuTableResultsDisplayRank(Me, Nothing)
                Case GridResultsModeEnum.NormalSubTotal
                    OnMenuTableResultsDisplayNormalSubTotal(Me, Nothing)
                Case GridResultsModeEnum.Sums_Both
                    OnMenuTableResultsDisplaySumsBoth(Me, Nothing)
                Case GridResultsModeEnum.Sums_Bottom
                    OnMenuTableResultsDisplaySumsBottom(Me, Nothing)
                Case GridResultsModeEnum.Sums_Right
                    OnMenuTableResultsDisplaySumsRight(Me, Nothing)
            End Select
        Catch ex As Exception
            MessageBox.Show("SetTableExtendedProperties_ActivateResultMode FormMain", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    '''<summary>
    ''' Set result mode of table display
    '''</summary>
    Public Overridable Sub OnMenuTableResultsDisplayQueryResults(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplayQueryResults
        ' The sub-total flags are read only when mvarQueryTableResult is not Nothing. The grid is
        ' rebuilt when the mode changes or a sub-total view is or was active; otherwise only the
        ' same view is refreshed.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.QueryResults) OrElse IsOrWasSubTotalView() Then

            ' Leaving the NormalSubTotal mode first undoes the grid's sub-total layout.
            ' BeginUpdate and EndUpdate bracket the change so the grid redraws only once.
            If mvarResultsMode = GridResultsModeEnum.NormalSubTotal Then
                OnPropertyChanged(PropertyEnum.CP_PROP_IS_NORMALPLUSSUBTOTAL_VIEW, Nothing)
                GridQueryControl.BeginUpdate()
                GridQueryControl.Subtotal(AggregateEnum.Clear)
                ' Outside TableOnly mode, column 0 is removed and no columns stay fixed, and
                ' merging is re-enabled on the first FixedColumnCount columns; in TableOnly mode
                ' the fixed columns keep merging and column 0 is only hidden.
                If Not mvarDisplayMode = DisplayModeEnum.TableOnly Then
                    GridQueryControl.Cols.Remove(0)
                    GridQueryControl.Cols.Fixed = 0
                    For i As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        GridQueryControl.Cols(i).AllowMerging = True
                    Next
                    GridQueryControl.AllowMerging = AllowMergingEnum.Free
                Else
                    For i As Integer = 0 To GridQueryControl.Cols.Fixed - 1
                        GridQueryControl.Cols(i).AllowMerging = True
                    Next

                    GridQueryControl.Cols(0).Visible = False
                    GridQueryControl.AllowMerging = AllowMergingEnum.Free
                End If
                ResizeGridFromOutside()
                GridQueryControl.EndUpdate()

                ' The new mode is stored in both places before SetTableViewQTR runs and before the
                ' results-mode change is raised.
                mvarResultsMode = GridResultsModeEnum.QueryResults
                mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.QueryResults

                QueryTableResult.SetTableViewQTR(GridResultsModeEnum.QueryResults.ToString)
                OnPropertyChanged(PropertyEnum.CP_PROP_QUERY_RESULTS_MODE, Nothing)

                ' Row numbers that were on are put back through the row-number handler, which
                ' receives the same event args; otherwise the grid is only finalized.
                If QueryTableResult.DoIHaveRowNumbers Then
                    OnMenu_RowNumbersSet(Me, e)
                Else
                    QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
                End If

                SetTableExtendedTableProperties_SetFixColumnWidth(True)
                QueryTableResult.SetRowHeadersFilterType(GridQueryControl)
                ' Grid filters are switched on only when MeasuresAxisPosition is 0, and off for
                ' any other position.
                If Not QueryTableResult.MeasuresAxisPosition = 0 Then
                    QueryTableResult.SetFiltersOnGridOff(GridQueryControl)
                Else
                    QueryTableResult.SetFiltersOnGridOn(GridQueryControl)
                End If

            Else

                ' For any previous mode other than NormalSubTotal, the grid is rebuilt in
                ' QueryResults mode. With no result, only the column-width fix runs.
                mvarResultsMode = GridResultsModeEnum.QueryResults
                mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.QueryResults
                If Not (mvarQueryTableResult Is Nothing) Then
                    ' QueryTableResult be equal to NULL, if next window arrangement is VertTiled
                    OnPropertyChanged(PropertyEnum.CP_PROP_IS_NORMALPLUSSUBTOTAL_VIEW, Nothing)
                    ' A sub-total view that is or was active needs a full cell-set redisplay;
                    ' otherwise the QueryResults mode is applied to the existing result with the
                    ' KPI image lists.
                    If mvarQueryTableResult.IsNormalPlusSubTotalView Or mvarQueryTableResult.IsNormalPlusSubTotalView_PreviousView Then
                        DisplayCellSet(True)
                    Else
                        mvarQueryTableResult.SetTableResultsMode(GridQueryResults, GridResultsModeEnum.QueryResults, ImageList16KPI, ImageList32KPI)
                    End If
                    OnPropertyChanged(PropertyEnum.CP_PROP_QUERY_RESULTS_MODE, Nothing)
                End If
                SetTableExtendedTableProperties_SetFixColumnWidth(True)
            End If
        Else
            '## ---- Display The Same View
            mvarResultsMode = GridResultsModeEnum.QueryResults
            ' The mirror on mvarIQueryTableStyle is kept equal to mvarResultsMode in every branch.
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.QueryResults
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' True when a sub-total view is or was active. False while there is no result.
    ''' </summary>
    Private Function IsOrWasSubTotalView() As Boolean
        Return mvarQueryTableResult IsNot Nothing AndAlso (mvarQueryTableResult.IsNormalPlusSubTotalView Or mvarQueryTableResult.IsNormalPlusSubTotalView_PreviousView)
    End Function

    ''' <summary>
    ''' Refresh path for an unchanged mode. Row numbers are removed first, then the cell set is
    ''' redisplayed between the sub-total and results-mode notifications. The column-width fix runs
    ''' even when there is no result.
    ''' </summary>
    Private Sub IfIamTheSameView()
        CheckRowNumbers_AndRemove()

        If Not (mvarQueryTableResult Is Nothing) Then
            OnPropertyChanged(PropertyEnum.CP_PROP_IS_NORMALPLUSSUBTOTAL_VIEW, Nothing)
            ' Both branches call DisplayCellSet(True), so the sub-total flags do not change what
            ' happens here.
            If mvarQueryTableResult.IsNormalPlusSubTotalView Or mvarQueryTableResult.IsNormalPlusSubTotalView_PreviousView Then
                DisplayCellSet(True)
            Else
                DisplayCellSet(True)
            End If
            OnPropertyChanged(PropertyEnum.CP_PROP_QUERY_RESULTS_MODE, Nothing)
        End If
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub

    ''' <summary>
    ''' Rebuild path for a changed mode; it reads mvarResultsMode, so callers must store the new
    ''' mode first. With no result it does nothing at all, not even the column-width fix.
    ''' </summary>
    Private Sub IfIamDifferentView()
        If Not (mvarQueryTableResult Is Nothing) Then
            OnPropertyChanged(PropertyEnum.CP_PROP_IS_NORMALPLUSSUBTOTAL_VIEW, Nothing)
            ' A sub-total view that is or was active is replaced by a full redisplay; otherwise
            ' the stored mode is applied to the existing result, with the KPI image lists.
            If mvarQueryTableResult.IsNormalPlusSubTotalView Or mvarQueryTableResult.IsNormalPlusSubTotalView_PreviousView Then
                DisplayCellSet(True)
            Else
                mvarQueryTableResult.SetTableResultsMode(GridQueryResults, mvarResultsMode, ImageList16KPI, ImageList32KPI)
            End If
            OnPropertyChanged(PropertyEnum.CP_PROP_QUERY_RESULTS_MODE, Nothing)
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ''' <summary>
    ''' Row numbers are removed only when a result exists and has them on, so calling this twice is
    ''' harmless.
    ''' </summary>
    Private Sub CheckRowNumbers_AndRemove()
        'now check if "RowNumbers" is checked and Remove
        If Not QueryTableResult Is Nothing AndAlso QueryTableResult.DoIHaveRowNumbers Then
            OnMenu_RowNumbersRemove(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplaySumsRight(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplaySumsRight

        ' Every mode handler below follows this pattern. It sets the mode and its mirror, then
        ' rebuilds; if the mode is unchanged and no sub-total view is or was active, the same view
        ' is refreshed instead. The sub-total flags are read only when mvarQueryTableResult is
        ' not Nothing.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.Sums_Right) OrElse IsOrWasSubTotalView() Then
            ' The mode and its mirror are set before IfIamDifferentView, which applies whatever
            ' mvarResultsMode holds at that point.
            mvarResultsMode = GridResultsModeEnum.Sums_Right
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Sums_Right
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplaySumsBottom(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplaySumsBottom

        ' Same pattern as Sums_Right, but for bottom sums.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.Sums_Bottom) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.Sums_Bottom
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Sums_Bottom
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplaySumsBoth(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplaySumsBoth
        ' Same pattern, for sums on both the right and the bottom.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.Sums_Both) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.Sums_Both
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Sums_Both
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayPercentSet(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplayPercentSet

        ' Same pattern, for the PercentSet mode.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.PercentSet) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.PercentSet
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.PercentSet
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayPercentSeries(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplayPercentSeries

        ' Same pattern, for the PercentSeries mode.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.PercentSeries) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.PercentSeries
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.PercentSeries
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayMaxMin(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplayMaxMin

        ' Same pattern, for the MaxMin mode.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.MaxMin) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.MaxMin
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.MaxMin
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayDissipationInSet(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplayDissipationInSet

        ' This handler drives GridResultsModeEnum.DispersionInSet, and
        ' SetTableExtendedTableProperties_ActivateResultMode maps that mode here.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.DispersionInSet) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.DispersionInSet
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.DispersionInSet
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Set result mode of table display
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayDifference(ByVal sender As Object, ByVal e As System.EventArgs) Implements IQueryGridSyle.OnMenuTableResultsDisplayDifference


        ' Same pattern, for the Difference mode.
        If Not (Me.mvarResultsMode = GridResultsModeEnum.Difference) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = GridResultsModeEnum.Difference
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Difference
            IfIamDifferentView()
        Else
            IfIamTheSameView()
        End If
    End Sub

#End Region


End Class
End Namespace
