' Handles items dropped onto the dashboard-source form. A local repository file is resolved
' through the main form's explorers into a dashboard, designer, solution or static report. When
' there is a choice, the user picks one query in a DialogSelectSingleQuery, and the pick is routed
' to the matching DropItemOnSmartPanel overload. The overloads taking a static report panel, a
' static report or a dashboard panel act on the first control of mvarCurrentPanel, and only if
' that control is exactly a CubePlayerDashboardDataSource with a QueryDashBoardPanel. Each renames
' the hosting panel to the dropped item's name when they differ, setting mvarIsPanelNameChanged on
' success, raises Activated, pastes the item, checks the cube, executes and raises the change
' notifications. Every dialog is shown modally, read, removed from its owner and disposed before
' its selection is used.
Imports System.ComponentModel
Imports System.IO

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryDashboardSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements ISavableDocument

#Region " DragDrop LocalRepositoryFile "

        ''' <summary>
        ''' Dispatches a dropped repository file by its FileType. Each case resolves the file
        ''' through a different explorer and ends the drop silently when that lookup returns
        ''' Nothing.
        ''' </summary>
        Protected Overrides Sub DropLocalRepositoryFileObject(ByVal MyDataObject As Object)
            ' The comparison is on the exact runtime type, so a subclass of LocalRepositoryFile is
            ' ignored just like an invalid file.
            If MyDataObject.GetType Is GetType(LocalRepositoryFile) = False Then Exit Sub
            Dim MyLocalRepositoryFile As LocalRepositoryFile = MyDataObject
            If MyLocalRepositoryFile.IsValid = False Then Exit Sub

            Select Case MyLocalRepositoryFile.FileType

                Case LocalRepositoryFileEnum.Dashboard
                    Dim MyDashboard As QueryDashBoard = Nothing
                    ' The dashboard is loaded from the file and the user must then pick one of its
                    ' panels; the dialog is shown even for a dashboard with a single panel.
                    MyDashboard = FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashboardfromLRF(MyLocalRepositoryFile, False)
                    If MyDashboard Is Nothing Then Exit Sub

                    Dim MySenderDialogBox As Object = Nothing
                    Dim MyDialog As New DialogSelectSingleQuery
                    MyDialog.InitialiseControlState(MyLocalRepositoryFile.DisplayName, MyDashboard)
                    MyDialog.ShowDialog(Me)
                    ' SelectedObject is read only on OK, so a cancel leaves the sender Nothing and
                    ' the drop ends once the dialog has been cleaned up.
                    If MyDialog.DialogOk Then
                        MySenderDialogBox = MyDialog.SelectedObject
                    End If
                    ' The dialog is detached from this form and disposed before the selection is
                    ' used; only the selected object reference survives it.
                    Me.RemoveOwnedForm(MyDialog)
                    MyDialog.Dispose()
                    MyDialog = Nothing
                    If MySenderDialogBox Is Nothing Then Exit Sub

                    ' Anything other than exactly a QueryDashBoardPanel is discarded, so the pick
                    ' is passed on as Object only after its type has been confirmed.
                    If MySenderDialogBox.GetType Is GetType(QueryDashBoardPanel) = False Then Exit Sub
                    DropItemOnSmartPanel(MySenderDialogBox)

                Case LocalRepositoryFileEnum.Designer
                    Dim MyQueryDesigner As QueryDesigner = Nothing
                    ' The designer lookup is keyed on DisplayFile, whereas the dashboard, editor
                    ' and static report lookups receive the whole LocalRepositoryFile.
                    MyQueryDesigner = FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetDesignerfromLRF(MyLocalRepositoryFile.DisplayFile)
                    If MyQueryDesigner Is Nothing Then Exit Sub

                    DropItemOnSmartPanel(CObj(MyQueryDesigner))

                Case LocalRepositoryFileEnum.Editor
                    Dim MyQueryCount As Integer = 0
                    Dim MySolution As Solution = Nothing
                    MySolution = FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.GetSolutionFromLRF(MyLocalRepositoryFile, False)
                    If MySolution Is Nothing Then Exit Sub

                    Dim MyHavePanels As Boolean
                    ' Select Case True takes the first true branch; both branches set the same
                    ' flag, so the result is simply whether the solution holds any designer or
                    ' editor.
                    Select Case True
                        Case MySolution.QueryDesigners.Count > 0
                            MyHavePanels = True
                        Case MySolution.QueryEditors.Count > 0
                            MyHavePanels = True
                    End Select
                    If MyHavePanels = False Then Exit Sub

                    ' With more than one query the user chooses. With exactly one, only one of the
                    ' two branches below finds a non-empty list and that lone item is dropped
                    ' without a dialog. For example, 1 designer and 0 editors gives 1, and
                    ' QueryDesigners.Item(0) is dropped.
                    MyQueryCount = MySolution.QueryDesigners.Count + MySolution.QueryEditors.Count
                    If MyQueryCount > 1 Then
                        Dim MySenderDialogBox As Object = Nothing
                        Dim MyDialog As New DialogSelectSingleQuery
                        MyDialog.InitialiseControlState(MyLocalRepositoryFile.DisplayName, MySolution)
                        MyDialog.ShowDialog(Me)
                        If MyDialog.DialogOk Then
                            MySenderDialogBox = MyDialog.SelectedObject
                        End If
                        Me.RemoveOwnedForm(MyDialog)
                        MyDialog.Dispose()
                        MyDialog = Nothing
                        If MySenderDialogBox Is Nothing Then Exit Sub

                        DropItemOnSmartPanel(MySenderDialogBox)
                    Else
                        If MySolution.QueryDesigners.Count > 0 Then
                            DropItemOnSmartPanel(CObj(MySolution.QueryDesigners.Item(0)))
                        End If
                        If MySolution.QueryEditors.Count > 0 Then
                            DropItemOnSmartPanel(CObj(MySolution.QueryEditors.Item(0)))
                        End If
                    End If
                Case LocalRepositoryFileEnum.StaticReport
                    Dim MyStaticReport As StaticReport = Nothing
                    MyStaticReport = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF(MyLocalRepositoryFile)
                    If MyStaticReport Is Nothing Then Exit Sub

                    Dim MySenderDialogBox As Object = Nothing
                    Dim MyUseParentName As Boolean = False
                    Dim MyDialog As New DialogSelectSingleQuery
                    MyDialog.InitialiseControlState(MyLocalRepositoryFile.DisplayName, MyStaticReport)
                    MyDialog.ShowDialog(Me)
                    If MyDialog.DialogOk Then
                        MySenderDialogBox = MyDialog.SelectedObject
                        ' UseParentName is read only on OK and is handed to the static report
                        ' panel overload, where it decides whether the report's name or the
                        ' panel's name is used for the rename.
                        MyUseParentName = MyDialog.UseParentName
                    End If
                    Me.RemoveOwnedForm(MyDialog)
                    MyDialog.Dispose()
                    MyDialog = Nothing
                    If MySenderDialogBox Is Nothing Then Exit Sub

                    ' Only an exact QueryStaticReportPanel reaches the typed overload, together
                    ' with the parent-name flag from the dialog.
                    If MySenderDialogBox.GetType Is GetType(QueryStaticReportPanel) = False Then Exit Sub
                    DropItemOnSmartPanel(DirectCast(MySenderDialogBox, QueryStaticReportPanel), MyUseParentName)
            End Select
        End Sub

#End Region

#Region " SmartPanelHolder Drag and Drop "

        ''' <summary>
        ''' A dropped solution always goes through the selection dialog, because a lone query is
        ''' counted as two below.
        ''' </summary>
        Protected Overloads Overrides Sub DropItemOnSmartPanel(ByRef MySolution As Solution)
            Dim MyHavePanels As Boolean
            ' This seeds the current panel when it has no queries (the others are seeded when they
            ' become current), before the null check, so it still happens when MySolution is Nothing.
            For Each MyPanel2 As CPInternalPanel In Me.CPInternalPanels
                If MyPanel2.CPInternalQueries.Count = 0 AndAlso Not CurrentPanelSource Is Nothing AndAlso Not CurrentPanelSource.QueryDashBoardPanel Is Nothing AndAlso MyPanel2.ID = CurrentPanelSource.QueryDashBoardPanel.ObjectID Then
                    ZabiljeziPrveMjere(MyPanel2)
                End If
            Next
            If MySolution Is Nothing Then Exit Sub

            Select Case True
                Case MySolution.QueryDesigners.Count > 0
                    MyHavePanels = True
                Case MySolution.QueryEditors.Count > 0
                    MyHavePanels = True
            End Select
            If MyHavePanels = False Then Exit Sub

            Dim MyQueryCount As Integer = 0
            MyQueryCount = MySolution.QueryDesigners.Count + MySolution.QueryEditors.Count
            ' A lone query is bumped from 1 to 2 so that it passes the > 1 test. For example, one
            ' editor and no designers gives 1, which becomes 2, and the dialog opens. The
            ' repository-file path, by contrast, drops a lone query directly.
            If MyQueryCount = 1 Then
                MyQueryCount += 1
            End If
            If MyQueryCount > 1 Then
                Dim MySenderDialogBox As Object = Nothing
                Dim MyDialog As New DialogSelectSingleQuery
                MyDialog.InitialiseControlState(MySolution.ItemName, MySolution)
                MyDialog.ShowDialog(Me)
                If MyDialog.DialogOk Then
                    MySenderDialogBox = MyDialog.SelectedObject
                End If
                Me.RemoveOwnedForm(MyDialog)
                MyDialog.Dispose()
                MyDialog = Nothing
                If MySenderDialogBox Is Nothing Then Exit Sub

                ' The selection is forwarded as Object without the exact-type check that the
                ' dashboard and static report paths apply.
                DropItemOnSmartPanel(MySenderDialogBox)
            Else
                If MySolution.QueryDesigners.Count > 0 Then
                    DropItemOnSmartPanel(CObj(MySolution.QueryDesigners(0)))
                End If
                If MySolution.QueryEditors.Count > 0 Then
                    DropItemOnSmartPanel(CObj(MySolution.QueryEditors(0)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' The drop is ignored unless the first control of mvarCurrentPanel is exactly a
        ''' CubePlayerDashboardDataSource with a QueryDashBoardPanel. When that panel has no
        ''' QueryDashBoard, only the rename is skipped; the paste and execution still run.
        ''' </summary>
        Protected Overloads Overrides Sub DropItemOnSmartPanel(ByRef MyItem As QueryStaticReportPanel, Optional ByVal MyUseParentName As Boolean = False)
            If MyItem Is Nothing Then Exit Sub
            Dim MyCPPlayer As CubePlayerDashboardDataSource = Nothing
            If mvarCurrentPanel.Controls.Count > 0 Then
                If mvarCurrentPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                    MyCPPlayer = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
                End If

                If MyCPPlayer IsNot Nothing Then
                    If MyCPPlayer.QueryDashBoardPanel IsNot Nothing Then
                        If MyCPPlayer.QueryDashBoardPanel.QueryDashBoard IsNot Nothing Then
                            ' The hosting panel is renamed only when the names differ.
                            ' mvarIsPanelNameChanged records that a rename took place. The parent
                            ' report name is used only when the dialog asked for it and the panel
                            ' has a parent report. Otherwise the dropped item's own name is used.
                            Dim MyNewName As String = If(MyUseParentName AndAlso MyItem.QueryStaticReport IsNot Nothing, MyItem.QueryStaticReport.ItemName, MyItem.ItemName)
                            If MyNewName.Equals(MyCPPlayer.QueryDashBoardPanel.ItemName) = False Then
                                Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                                If MyCPPlayer.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(MyCPPlayer.QueryDashBoardPanel, MyNewName, MyError, False) Then mvarIsPanelNameChanged = True
                            End If
                        End If

                        ' Activated is raised both before the paste and after the query runs. The
                        ' early one fires even when the cube check below later fails.
                        OnQueryDocumentDataSource(CObj(MyCPPlayer), CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)

                        MyCPPlayer.QueryDashBoardPanel.Paste(MyItem, Nothing)

                        '' Might throw an Exception.
                        '' Possibly we will need to reorganise the code so that Server and Database are populated at the same time as the Cube.
                        OnStatusChanged(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))
                        ' The status text announcing the connection to cube, server and database
                        ' is shown only while the Cube property is read, and is then cleared
                        ' whether or not a cube came back.
                        Dim MyCube As Cube = MyCPPlayer.QueryDashBoardPanel.Cube
                        OnStatusChanged("")
                        ' On a missing cube the pasted content stays in the panel, but no query
                        ' runs and neither closing notification is raised.
                        If MyCube Is Nothing Then
                            MessageBox.Show("Could not connect to the cube '" + MyCPPlayer.QueryDashBoardPanel.CubeName + "'", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If

                        ' ExecuteQuery runs before OnQueryDashBoardPanelChanged, so handlers of
                        ' that event receive the panel after its query has been executed.
                        MyCPPlayer.ExecuteQuery(False, Nothing)
                        OnQueryDashBoardPanelChanged(MyCPPlayer.QueryDashBoardPanel)
                        OnQueryDocumentDataSource(CObj(MyCPPlayer), CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds a LocalRepositoryFile from the report's ItemFile path, reloads the report
        ''' through the static report explorer and lets the user pick one of its panels. Returns
        ''' Nothing for an empty path, a failed load, a cancel or a pick that is not exactly a
        ''' QueryStaticReportPanel.
        ''' </summary>
        Private Function GetStaticReportPanelFromReport(ByVal myitem As StaticReport) As QueryStaticReportPanel
            Dim MyLRF As LocalRepositoryFile
            Dim MyDialogSource As Object = Nothing
            Dim MyStaticReport As StaticReport
            Dim MyPanel As QueryStaticReportPanel
            Dim myFileName As String
            myFileName = myitem.ItemFile

            If String.IsNullOrEmpty(myFileName) Then Return Nothing

            Dim MyFi As System.IO.FileInfo = New System.IO.FileInfo(myFileName)
            If MyFi Is Nothing Then Return Nothing
            MyLRF = New LocalRepositoryFile(MyFi)

            MyStaticReport = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF_DropOnEditor(MyLRF)
            If MyStaticReport Is Nothing Then Return Nothing
            Dim MyDialog As New DialogSelectSingleQuery
            MyDialog.InitialiseControlState(MyStaticReport.ItemName, MyStaticReport)
            ' Unlike the other dialogs in this file, this one is owned by the main form rather
            ' than this form, so it is also removed from the main form's owned forms.
            MyDialog.ShowDialog(GarroTix.CubePlayer.Viewer.FormMain.MainForm)
            If MyDialog.DialogOk Then
                MyDialogSource = MyDialog.SelectedObject
            End If

            Viewer.FormMain.MainForm.RemoveOwnedForm(MyDialog)
            MyDialog.Dispose()
            MyDialog = Nothing

            If MyDialogSource Is Nothing Then
                '' The user cancelled the dialog.
                Return Nothing
            End If

            If MyDialogSource.GetType IsNot GetType(QueryStaticReportPanel) Then
                '' This is a bug, and should never happen. Check this test in debug mode.
                Return Nothing
            End If

            MyPanel = DirectCast(MyDialogSource, QueryStaticReportPanel)
            If MyPanel Is Nothing Then Return Nothing

            ' The main form's cursor is reset to the default only on the success path; every
            ' earlier return leaves it unchanged.
            Viewer.FormMain.MainForm.Cursor = Cursors.Default
            Return MyPanel
        End Function

        ''' <summary>
        ''' Same flow as the QueryStaticReportPanel overload, but the panel comes from
        ''' GetStaticReportPanelFromReport and the rename always uses the chosen panel's own name,
        ''' with no parent-name option.
        ''' </summary>
        Protected Overloads Overrides Sub DropItemOnSmartPanel(ByRef MyItem1 As StaticReport)
            ' A Nothing result covers every failure and cancel inside the helper, so the hosting
            ' panel is untouched until the user has chosen a panel.
            Dim MyPanel As QueryStaticReportPanel = GetStaticReportPanelFromReport(MyItem1)
            If MyPanel Is Nothing Then Exit Sub

            Dim MyCPPlayer As CubePlayerDashboardDataSource = Nothing
            If mvarCurrentPanel.Controls.Count > 0 Then
                If mvarCurrentPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                    MyCPPlayer = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
                End If

                If MyCPPlayer IsNot Nothing Then
                    If MyCPPlayer.QueryDashBoardPanel IsNot Nothing Then
                        If MyCPPlayer.QueryDashBoardPanel.QueryDashBoard IsNot Nothing Then
                            If MyPanel.ItemName.Equals(MyCPPlayer.QueryDashBoardPanel.ItemName) = False Then
                                Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                                If MyCPPlayer.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(MyCPPlayer.QueryDashBoardPanel, MyPanel.ItemName, MyError, False) Then mvarIsPanelNameChanged = True
                            End If
                        End If
                        OnQueryDocumentDataSource(CObj(MyCPPlayer), CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)

                        MyCPPlayer.QueryDashBoardPanel.Paste(MyPanel, Nothing)
                        '' Might throw an Exception.
                        '' Possibly we will need to reorganise the code so that Server and Database are populated at the same time as the Cube.
                        OnStatusChanged(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyPanel.CubeName, MyPanel.ServerName, MyPanel.DatabaseName))
                        Dim MyCube As Cube = MyCPPlayer.QueryDashBoardPanel.Cube
                        OnStatusChanged("")
                        If MyCube Is Nothing Then
                            MessageBox.Show("Could not connect to the cube '" + MyCPPlayer.QueryDashBoardPanel.CubeName + "'", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If

                        MyCPPlayer.ExecuteQuery(False, Nothing)
                        OnQueryDashBoardPanelChanged(MyCPPlayer.QueryDashBoardPanel)
                        OnQueryDocumentDataSource(CObj(MyCPPlayer), CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unlike the static report overloads, this one exits before any change when the hosting
        ''' panel has no QueryDashBoard. When the cube is missing, it neither warns nor executes.
        ''' </summary>
        Protected Overloads Overrides Sub DropItemOnSmartPanel(ByRef MyItem As QueryDashBoardPanel)
            Dim MyCPPlayer As CubePlayerDashboardDataSource = Nothing
            If mvarCurrentPanel.Controls.Count <= 0 Then Exit Sub
            If mvarCurrentPanel.Controls(0).GetType IsNot GetType(CubePlayerDashboardDataSource) Then Exit Sub

            MyCPPlayer = CType(mvarCurrentPanel.Controls(0), CubePlayerDashboardDataSource)
            If MyCPPlayer Is Nothing Then Exit Sub
            If MyCPPlayer.QueryDashBoardPanel Is Nothing Then Exit Sub
            If MyCPPlayer.QueryDashBoardPanel.QueryDashBoard Is Nothing Then Exit Sub

            If MyItem.ItemName.Equals(MyCPPlayer.QueryDashBoardPanel.ItemName) = False Then
                Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                If MyCPPlayer.QueryDashBoardPanel.QueryDashBoard.RenameQueryDocumentPanel(MyCPPlayer.QueryDashBoardPanel, MyItem.ItemName, MyError, False) Then mvarIsPanelNameChanged = True
            End If
            OnQueryDocumentDataSource(CObj(MyCPPlayer), CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
            ' Measure styles on the result currently shown are blanked before the paste replaces
            ' the panel's query.
            ClearMeasureStylesOnHostingPanel(MyCPPlayer)

            MyCPPlayer.QueryDashBoardPanel.Paste(MyItem)
            Dim ExecuteWithParameters As Boolean = False
            Dim MyQueryParameterisedMdx As String = String.Empty

            ' Execution and both closing notifications happen only when the panel resolves a Cube;
            ' otherwise the pasted panel is left without being run.
            If MyCPPlayer.QueryDashBoardPanel.Cube IsNot Nothing Then
                If MyCPPlayer.QueryDashBoardPanel.QueryParameters IsNot Nothing Then
                    ' Any parameter switches to parameterised execution. The generated MDX
                    ' replaces ParemeterisedMdxCommand only when it is non-empty, so an empty
                    ' result leaves the panel's existing command for ExecuteWithParameters.
                    If MyCPPlayer.QueryDashBoardPanel.QueryParameters.Count > 0 Then
                        ExecuteWithParameters = True
                        MyQueryParameterisedMdx = GetQueryParameterisedMdx(MyCPPlayer.QueryDashBoardPanel)
                    End If
                End If

                If ExecuteWithParameters = True Then
                    If MyQueryParameterisedMdx.Equals(String.Empty) = False Then
                        MyCPPlayer.QueryDashBoardPanel.ParemeterisedMdxCommand = MyQueryParameterisedMdx
                    End If
                    MyCPPlayer.ExecuteWithParameters()
                Else
                    MyCPPlayer.ExecuteQuery(False, Nothing)
                End If
                OnQueryDashBoardPanelChanged(MyCPPlayer.QueryDashBoardPanel)
                OnQueryDocumentDataSource(CObj(MyCPPlayer), CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Blanks the Style of every measure in the player's current table result; when there is no
        ''' result yet, there is nothing to clear.
        ''' </summary>
        Private Sub ClearMeasureStylesOnHostingPanel(ByRef myQueryDocumentDataSource As CubePlayerDashboardDataSource)
            If myQueryDocumentDataSource.QueryTableResult Is Nothing Then
                Exit Sub
            End If
            For Each mymeasure As QueryMeasure In myQueryDocumentDataSource.QueryTableResult.QueryMeasures
                mymeasure.Style = ""
            Next
        End Sub

        ''' <summary>
        ''' A dropped connection is turned into the query editor that the workspace explorer returns
        ''' for it and is then handled as an editor drop. When no editor is found, the drop is
        ''' ignored.
        ''' </summary>
        Protected Overloads Overrides Sub DropItemOnSmartPanel(ByRef MyItem As Connection)
            Dim MySender As QueryEditor = Nothing
            MySender = FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetEditorFromConnection(MyItem)
            If MySender Is Nothing Then Exit Sub

            DropItemOnSmartPanel(MySender)
        End Sub

#End Region

    End Class
End Namespace
