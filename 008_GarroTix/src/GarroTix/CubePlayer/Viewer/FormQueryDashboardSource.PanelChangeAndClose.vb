' Keeps a query dashboard form in step with its panels and with the docking host. When a panel
' changes, its node in the workspace explorer tree is found, revealed and rebuilt with a
' Parameters child, and the dashboard is told about the change. AllPanels_Graph switches every
' data-source panel between the 2D graph and the grid. OnClose first offers to cancel running
' queries, then frees each panel's results, grid and mini graph, and finally closes the docked
' content and empties the dashboard's groups. The Closing handler removes the dashboard from the
' explorer unless the main form's FireEvents flag asks to skip that once.
Imports C1.Win.C1FlexGrid
Imports GarroTixInteropAdomdParser
Imports C1.Win.C1Chart
Imports GarroTixKPIDesigner
Imports GarroTixInteropAdomdQueryParameter
Imports GarroTix.databaseConnection
Imports GarroTix.Utility.XmlStorage
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.Common
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.CubePlayer.Resources.CubePlayerLocalization.My.Resources
Imports GarroTix.Utility.Documents

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements GarroTix.Utility.Documents.ISavableDocument

    ''' <summary>
    ''' Finds the explorer node for the panel, then rebuilds its children and notifies the
    ''' dashboard. FindTreeNode does not return the node; the result is read back from the FindNode
    ''' property. If the panel is Nothing, the explorer is missing or no node matches, the method
    ''' returns without touching the tree or the dashboard.
    ''' </summary>
    Protected Overrides Sub OnQueryDashBoardPanelChanged(ByRef MyPanel As QueryDashBoardPanel)
        If MyPanel Is Nothing Then Exit Sub
        Dim tmpNode As TreeNode = Nothing
        Dim tmpChildNode As TreeNode = Nothing
        If FormMain.MainForm.DCWorkspaceExplorer Is Nothing = False Then
            If FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing = False Then
                ' FindNode is reset before searching because the result is read from it
                ' afterwards; without the reset, a node found for an earlier panel could be taken
                ' as the match for this one.
                FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode = Nothing
                FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindTreeNode(MyPanel, Nothing, True)
            End If
        End If
        ' The null chain is checked again because the search block above may have been skipped,
        ' leaving FindNode unreliable to read directly.
        If FormMain.MainForm.DCWorkspaceExplorer Is Nothing = False AndAlso _
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing = False AndAlso _
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode Is Nothing = False Then
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode.EnsureVisible()
            tmpNode = FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode
        End If
        If tmpNode Is Nothing Then
            Exit Sub
        End If
        Try
            ' Clearing first means repeated change events replace the subtree rather than add a
            ' second Parameters node each time.
            tmpNode.Nodes.Clear()
            tmpChildNode = New TreeNode("Parameters", 0, 0)
            ' The child node carries the panel's parameter collection in its Tag, and
            ' AddQueryParameters is handed both the panel and this child to fill beneath it.
            tmpChildNode.Tag = MyPanel.QueryParameters
            tmpNode.Nodes.Add(tmpChildNode)
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryParameters(MyPanel, tmpChildNode)
        Catch ex As Exception

        End Try

        ' A separate Try means a failure while rebuilding the tree still lets the dashboard
        ' receive PanelChanged; errors from both blocks are swallowed without notice.
        Try
            If MyPanel.QueryDashBoard Is Nothing Then Exit Sub
            MyPanel.QueryDashBoard.PanelChanged(MyPanel)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The sender and event arguments are not read by OnClose, so passing Nothing is enough to run
    ''' the full close sequence.
    ''' </summary>
    Public Overrides Sub CloseContent()
        OnClose(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Visits every SmartPanel in every group and switches those hosting a dashboard data source
    ''' with a QueryDashBoardPanel: True selects Graph2D, False selects Grid. A missing or empty
    ''' group list exits at once, and any exception silently stops the walk partway through, leaving
    ''' earlier panels switched and later ones not.
    ''' </summary>
    Public Sub AllPanels_Graph(Optional ByVal ApplyGraph As Boolean = True)
        Try
            If Me.MainPanelGroup Is Nothing Then Exit Sub
            If Me.MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If Me.MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub
            Dim tmpSmartPanel As GarroTix.Controls.SmartPanel.SmartPanel
            Dim tmpDataSource As CubePlayerDashboardDataSource
            Dim tmpSmartPanelGroup As SmartPanelViewer
            Dim tmpQueryMeasure As QueryMeasure
            For Each tmpSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
                If tmpSmartPanelGroup.SmartPanels.Count > 0 Then
                    For Each tmpSmartPanel In tmpSmartPanelGroup.SmartPanels
                        If tmpSmartPanel.Controls.Count > 0 Then
                            ' Only the first child control is examined, and GetType Is compares
                            ' the exact type, so a subclass of CubePlayerDashboardDataSource would
                            ' be skipped.
                            If tmpSmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                tmpDataSource = CType(tmpSmartPanel.Controls(0), CubePlayerDashboardDataSource)
                                If tmpDataSource.QueryDashBoardPanel Is Nothing = False Then
                                    If ApplyGraph = True Then
                                        If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource) Is Nothing = False AndAlso _
                                           DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing = False Then
                                            ' Each failed measure gets its own warning box, so a
                                            ' panel with three failed measures shows three dialogs
                                            ' in a row; the switch to the graph still happens
                                            ' after them.
                                            If CType(DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, QueryResult).QueryMeasures Is Nothing = False Then
                                                For Each tmpQueryMeasure In CType(DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, QueryResult).QueryMeasures
                                                    If tmpQueryMeasure.IsFailedMeasure = True Then
                                                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_MEASURE & ":" & vbCrLf & _
                                                                           "               " & tmpQueryMeasure.MeasureCaption & vbCrLf & _
                                                                           My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE & "." & vbCrLf & _
                                                                           My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                    Else
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' The stored panel type and the visible view are changed
                                        ' together so the panel model records what is shown.
                                        tmpDataSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D
                                        tmpDataSource.ShowGraph2D()
                                    Else
                                        tmpDataSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Grid
                                        tmpDataSource.ShowGrid()
                                        ' The info panel is hidden only when a query result
                                        ' exists; a table source without a result is left as it
                                        ' is.
                                        If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource) Is Nothing = False Then
                                            If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing = False Then
                                                DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).InfoPanel_Hide()
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs in three phases: offer to cancel running queries, free each panel's results and
    ''' controls, then close the docked content and empty the dashboard. Errors in the first two
    ''' phases are swallowed, and the docking phase still runs in its own Try.
    ''' </summary>
    Public Overrides Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        Try
            If Me.MainPanelGroup Is Nothing = False AndAlso _
                Me.MainPanelGroup.SmartPanelGroups Is Nothing = False Then
                If Me.MainPanelGroup.SmartPanelGroups.Count > 0 Then
                    ' The flag has two meanings: first it records a No answer, which leaves the
                    ' method at once, and after a Yes it is set to True to mean "cancel every
                    ' query". So once the loops end, True can only mean cancel.
                    Dim mvarUserInput As Boolean = False
                    Dim tmpSmartPanel As SmartPanel
                    Dim tmpDataSource As CubePlayerDashboardDataSource
                    Dim tmpSmartPanelGroup As SmartPanelViewer
                    For Each tmpSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
                        If tmpSmartPanelGroup.SmartPanels.Count > 0 Then
                            For Each tmpSmartPanel In tmpSmartPanelGroup.SmartPanels
                                If tmpSmartPanel.Controls.Count > 0 Then
                                    If tmpSmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                        tmpDataSource = CType(tmpSmartPanel.Controls(0), CubePlayerDashboardDataSource)
                                        If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource) Is Nothing = False AndAlso _
                                           DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).CPAsynQuery Is Nothing = False AndAlso _
                                            DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).CPAsynQuery.IsBusy = True Then
                                            ' Only the first panel found busy triggers the
                                            ' question; answering No abandons the whole close, so
                                            ' nothing is cleaned up or closed.
                                            mvarUserInput = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00083_CANCEL_QUERY_QUESTION & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No
                                            If mvarUserInput = True Then
                                                Exit Sub
                                            Else
                                                FormMain.MainForm.Cursor = Cursors.WaitCursor
                                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00083_CANCEL_QUERY_STATUS & " ...")
                                                mvarUserInput = True
                                                ' Exit For leaves only the inner panel loop; the
                                                ' check after it breaks the group loop too, so the
                                                ' user is asked at most once.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        If mvarUserInput = True Then Exit For
                    Next
                    ' CancelQuery is then called on every data source's table source, not only the
                    ' one that was busy.
                    If mvarUserInput = True Then
                        For Each tmpSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
                            If tmpSmartPanelGroup.SmartPanels.Count > 0 Then
                                For Each tmpSmartPanel In tmpSmartPanelGroup.SmartPanels
                                    If tmpSmartPanel.Controls.Count > 0 Then
                                        If tmpSmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                            tmpDataSource = CType(tmpSmartPanel.Controls(0), CubePlayerDashboardDataSource)
                                            If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource) Is Nothing = False Then
                                                DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).CancelQuery()
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                    ' Cleanup runs whether or not queries were cancelled: results are cleaned and
                    ' their CellSet dropped, grids are cut to zero rows and columns, and mini
                    ' graph renderers are cleared.
                    For Each tmpSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
                        If tmpSmartPanelGroup.SmartPanels.Count > 0 Then
                            For Each tmpSmartPanel In tmpSmartPanelGroup.SmartPanels
                                If tmpSmartPanel.Controls.Count > 0 Then
                                    If tmpSmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                        tmpDataSource = CType(tmpSmartPanel.Controls(0), CubePlayerDashboardDataSource)
                                        If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource) Is Nothing = False Then
                                            If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing = False Then
                                                DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CleanupALL()
                                                ' The CellSet is set to Nothing after CleanupALL, so
                                                ' the result no longer holds on to it.
                                                If DirectCast(DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, QueryResult).CellSet Is Nothing = False Then
                                                    DirectCast(DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, QueryResult).CellSet = Nothing
                                                End If
                                            End If
                                            If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl Is Nothing = False Then
                                                DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl.Rows.Count = 0
                                                DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl.Cols.Count = 0
                                            End If
                                            If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).varMiniGraph Is Nothing = False Then
                                                If DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).varMiniGraph.Renderers Is Nothing = False Then
                                                    DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).varMiniGraph.Renderers.Clear()
                                                End If
                                                DirectCast(tmpDataSource.CubePlayerResultsTableSource, CubePlayerTableSource).varMiniGraph.Clear()
                                            End If
                                        End If
                                        ' Disposing the chart and its source has its own Try, so a
                                        ' failure there does not stop cleanup of the remaining
                                        ' panels.
                                        If CubePlayerResultsGraph2DSource Is Nothing = False Then
                                            If CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing = False Then
                                                Try
                                                    CubePlayerResultsGraph2DSource.Chart2DControl.Dispose()
                                                    CubePlayerResultsGraph2DSource.Dispose()
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Try
            ' The pane is read before the content is hidden and closed and is used afterwards to
            ' activate whatever content remains in it.
            Dim tmpDockPane As DockingManager.DockPane = Me.DockHandler.PanelPane
            Me.DockHandler.Hide()
            ' Close is skipped when Hide has already left the form disposed.
            If Me.IsDisposed = False Then
                Me.DockHandler.Close()
            End If
            If tmpDockPane Is Nothing = False Then
                ' Another document in the pane is activated only when the pane is not in an
                ' auto-hide state and still has active content.
                If FormMain.MainForm.IsDockStateAutoHide(tmpDockPane.DockState) = False AndAlso tmpDockPane.ActiveContent Is Nothing = False Then tmpDockPane.ActiveContent.DockHandler.Activate()
                ' The internal panel list, current panel source and dashboard are released only
                ' when a pane was obtained; if tmpDockPane is Nothing these references are kept.
                If mvarCPInternalPanels Is Nothing = False Then
                    If mvarCPInternalPanels.Count > 0 Then
                        mvarCPInternalPanels.Clear()
                    End If
                    mvarCPInternalPanels = Nothing
                End If
                If mvarCurrentPanelSource Is Nothing = False Then
                    mvarCurrentPanelSource = Nothing
                End If
                If Me.QueryDashBoard Is Nothing = False Then
                    If Me.QueryDashBoard.QueryDashBoardGroups Is Nothing = False Then
                        If Me.QueryDashBoard.QueryDashBoardGroups.Count > 0 Then
                            Dim tmpDashBoardGroup As QueryDashBoardGroup
                            Dim mCount As Int32
                            For Each tmpDashBoardGroup In Me.QueryDashBoard.QueryDashBoardGroups
                                If tmpDashBoardGroup Is Nothing = False Then
                                    If Not (tmpDashBoardGroup.QueryDashBoardPanels Is Nothing) AndAlso _
                                   tmpDashBoardGroup.QueryDashBoardPanels.Count > 0 Then
                                        ' Removing from the last index down keeps the remaining
                                        ' indices valid; going upward with RemoveAt would skip
                                        ' every second item. Panels are removed from each group
                                        ' before the groups themselves.
                                        For mCount = tmpDashBoardGroup.QueryDashBoardPanels.Count - 1 To 0 Step -1
                                            tmpDashBoardGroup.QueryDashBoardPanels.RemoveAt(mCount)
                                        Next
                                    End If
                                End If
                            Next
                            ' Same reverse removal for the groups; with four groups, RemoveAt runs
                            ' for indices 3, 2, 1, 0.
                            For mCount = Me.QueryDashBoard.QueryDashBoardGroups.Count - 1 To 0 Step -1
                                Me.QueryDashBoard.QueryDashBoardGroups.RemoveAt(mCount)
                            Next
                        End If
                    End If
                End If
                If mvarQueryDashBoard Is Nothing = False Then
                    mvarQueryDashBoard = Nothing
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' FireEvents acts as a one-shot skip: when it is True it is reset to False and the closing
    ''' goes ahead without deleting anything from the explorer. The close itself is never cancelled
    ''' here.
    ''' </summary>
    Protected Overridable Sub OnDashBoardClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If FormMain.MainForm.FireEvents = True Then
                FormMain.MainForm.FireEvents = False
                Exit Sub
            End If
            ' The Tag must hold exactly a QueryDashBoard; a subclass or any other object leaves
            ' the explorer untouched.
            If Me.Tag Is Nothing = False AndAlso _
            Me.Tag.GetType Is GetType(QueryDashBoard) Then
                ' This local hides the field of the same name that OnClose clears; the field is
                ' not changed here.
                Dim mvarQueryDashBoard As QueryDashBoard = CType(Me.Tag, QueryDashBoard)
                If FormMain.MainForm.DCWorkspaceExplorer Is Nothing = False Then
                    If FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing = False Then
                        ' DeleteItem receives the dashboard with the flags False and True, as the
                        ' explorer requires.
                        FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.DeleteItem(mvarQueryDashBoard, False, True)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Ctrl+N calls OnControlKey(True) and Ctrl+F1 does nothing. Any other F1, including with Shift
    ''' or Alt, opens a help topic; all other keys are ignored.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.Control = True _
        AndAlso e.KeyCode = Keys.N Then
            OnControlKey(True)
        ElseIf e.Control = True _
        AndAlso e.KeyCode = Keys.F1 Then
        Else
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.F1
                    Try
                        ' The help topic depends on whether a graph panel is present, and any help
                        ' failure is swallowed so a key press never raises an error.
                        If IsGraphPanelPresent() = True Then
                            HTMLHelp.ShowHelpTopic(Me.Handle, CInt(Mappings.Dialog_CubePlayerGraphToolsForGenericData), FormMain.MainForm.SelectedLanguage)
                        Else
                            HTMLHelp.ShowHelpTopic(Me.Handle, CInt(Mappings.idh_Cubeplayer_MultivariableOperator), FormMain.MainForm.SelectedLanguage)
                        End If
                    Catch ex As Exception
                    End Try
            End Select
        End If
    End Sub

    Private Sub OnMeKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Select Case e.KeyCode
            Case Keys.ControlKey

            Case Else

        End Select
    End Sub
End Class
End Namespace
