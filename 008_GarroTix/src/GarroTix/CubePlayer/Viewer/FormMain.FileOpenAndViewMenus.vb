' Handles the main viewer form's File > New/Open commands, its View menu panel commands, loading a
' saved table style and one zoom command. Most handlers first look at
' DockingManager.ActiveDocument and decide what to do from its concrete form type, compared either
' with GetType or with the type's full name as a string. The work itself is passed to the docked
' panels (workspace, project, cube, query editor, member property and designer panels), often by
' calling the same handler the panel's own label uses. Most handlers check the panel, its control
' and any label they need, and return without a message if one is missing. The table-style and
' zoom handlers find the result table in the same way. Dashboard, designer and results forms share
' one path through a CubePlayerResultsTableSource, while static report forms take a separate path
' and return early.
#Region "Imports"

Option Explicit On

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart3D
Imports C1.C1Pdf20
Imports C1.C1Excel
Imports C1.Win.C1Chart

Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.Documentation
Imports GarroTix.Forms.CP30.Miscellaneous
Imports GarroTix.Forms.Utility
Imports GarroTix.Forms.ReportingServices

Imports GarroTix.Common.Tooltips

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FormIDs
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Documentation
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MDManagement
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.SqlTools
Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.AdomdCharts
Imports GarroTix.Controls.MSOlap80.Tables
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Imports GarroTix.Common.ErrorInfo

Imports GarroTix.CubePlayer.Viewer.ProjectExplorer


Imports System.IO
Imports System.Resources
Imports System.Security

#End Region

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Declarations"

        ''' <summary>
        ''' Zoom value that OnMenuZoom1 writes into the active table's ZoomActual after copying the
        ''' old value into ZoomPrevious; it is read here and not changed in this file.
        ''' </summary>
        Private Zoom1 As Single

#Region "DockContents: CP3 Explorers"
#End Region '- DockContents: Explorers

#Region "DockContents: Designer DockContents"

#End Region '- DockContents: Query Designer

#Region "Query Designer Controls"

        'section: Designer under projects
#End Region 'Query Designer Controls

#End Region

#Region "Events"

#Region "Form Events"

#End Region

#Region "Menu Events"

#Region "Zoom"


#End Region

#Region "File Menu"

#Region "Add CP3  Items"

#Region "OnMenuFileNewEditorItem"
        ''' <summary>
        ''' Creates a new query editor item in the workspace tree. When the active document is a
        ''' query results form, it first locates that query's item in the tree and scrolls it into
        ''' view. The new item is then created under whatever node is selected in the workspace
        ''' explorer.
        ''' </summary>
        Private Sub OnMenuFileNewEditorItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileNewEditorItem.Click
            Dim QueryResultsForm As FormQueryResultsSource
            Dim DesignerItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
            Dim EditorItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Dim HistoryItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory
            Dim ParameterItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter

            ' With no active document, or an active form with no Tag, nothing is created. The Tag
            ' is the solution object that the type checks below rely on.
            If DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            Else
                Select Case True
                    ' Only a query results form triggers the tree search. For any other document
                    ' type, this Select matches nothing and the code goes straight to creating the
                    ' item under the current selection.
                    Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                        QueryResultsForm = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource)
                        If Not DCWorkspaceExplorer Is Nothing Then
                            If Not DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then
                                ' locates the item of the active query in the workspace tree
                                DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
                                ' The search target depends on the Tag's type. Designer, history
                                ' and parameter tags are searched by their parent Solution, and an
                                ' editor tag is searched as itself. A Tag of any other type leaves
                                ' FindNode cleared, so nothing is scrolled into view.
                                Select Case True
                                    Case DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
                                        DesignerItem = DirectCast(DockingManager.ActiveDocument.DockHandler.Form.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
                                        ' These Exit Sub calls leave the whole handler, not just
                                        ' this Select. A tag with no Solution therefore also stops
                                        ' the new editor item from being created.
                                        If DesignerItem Is Nothing Then Exit Sub
                                        If DesignerItem.Solution Is Nothing Then Exit Sub
                                        DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(DesignerItem.Solution, Nothing, True)
                                    Case DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
                                        EditorItem = DirectCast(DockingManager.ActiveDocument.DockHandler.Form.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
                                        If EditorItem Is Nothing Then Exit Sub
                                        DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(EditorItem, Nothing, True)
                                    Case DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
                                        HistoryItem = DirectCast(DockingManager.ActiveDocument.DockHandler.Form.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
                                        If HistoryItem Is Nothing Then Exit Sub
                                        If HistoryItem.Solution Is Nothing Then Exit Sub
                                        DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(HistoryItem.Solution, Nothing, True)
                                    Case DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
                                        ParameterItem = DirectCast(DockingManager.ActiveDocument.DockHandler.Form.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
                                        If ParameterItem Is Nothing Then Exit Sub
                                        If ParameterItem.Solution Is Nothing Then Exit Sub
                                        DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(ParameterItem.Solution, Nothing, True)
                                End Select
                            End If
                        End If
                        ' FindNode was cleared before the search, so EnsureVisible runs only for a
                        ' node found by this click and not for one left over from an earlier
                        ' search.
                        If Not DCWorkspaceExplorer Is Nothing AndAlso Not DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing AndAlso Not DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()
                End Select

                ' Creating the item needs a selected node with a Tag, because
                ' CreateQueryEditorItem builds the new item under that selection. Without one, the
                ' click does nothing.
                If DCWorkspaceExplorer Is Nothing Then Exit Sub
                If DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then Exit Sub
                If DCWorkspaceExplorer.WorkspaceExplorerControl.SelectedNode Is Nothing Then Exit Sub
                If DCWorkspaceExplorer.WorkspaceExplorerControl.SelectedNode.Tag Is Nothing Then Exit Sub
                ' creates the new editor item under the selected node
                DCWorkspaceExplorer.WorkspaceExplorerControl.CreateQueryEditorItem(True, True)
            End If

        End Sub

#End Region

#End Region

#Region "Open CP3 Items"

#Region "OnMenuFileOpenEditorItem"
        ''' <summary>
        ''' Passes the request to the workspace explorer's AddExistingM4Item with Nothing as its
        ''' argument. No file dialog is shown here, and unlike the handlers around it there is no
        ''' check that the explorer exists.
        ''' </summary>
        Private Sub OnMenuFileOpenEditorItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenEditor.Click

            'call the function to add existing M4 item to project
            DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingM4Item(Nothing)

        End Sub

#End Region

#Region "OnMenuFileOpenDesignerItem"


        ''' <summary>
        ''' Lets the user pick one .designer-cfg file and adds it to the workspace tree. It returns
        ''' early when there is no solution client or workspace explorer to add the file to.
        ''' </summary>
        Private Sub OnMenuFileOpenDesignerItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenDesigner.Click
            Dim FilePath As String = ""
            If MainForm.SolutionClient Is Nothing Then
                Exit Sub
            End If
            If DCWorkspaceExplorer Is Nothing Then
                Exit Sub
            ElseIf DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then
                Exit Sub
            End If

            Dim OpenFileDialogObj As New OpenFileDialog()
            OpenFileDialogObj.Filter = "CubePlayer Designer (.designer-cfg )|*.designer-cfg"
            OpenFileDialogObj.Multiselect = False
            ' The dialog starts in the configured root folder and moves to the designers folder
            ' only if that folder exists on disk. When RootFolder is empty, no InitialDirectory is
            ' set and the dialog uses its own default.
            If Not CPConfiguration.RootFolder.Equals(String.Empty) Then
                OpenFileDialogObj.InitialDirectory = CPConfiguration.RootFolder
                ' geometrically, checks for the filter folder
                If Directory.Exists(CPConfiguration.DesignersDirectory) Then OpenFileDialogObj.InitialDirectory = CPConfiguration.DesignersDirectory
            End If
            If OpenFileDialogObj.ShowDialog(Me) = DialogResult.OK Then
                FilePath = OpenFileDialogObj.FileName
            End If
            ' Cancelling the dialog leaves FilePath as "", so no item is added.
            If FilePath = "" Then Exit Sub
            ' The full path of the chosen file is handed to the workspace explorer, which adds the
            ' existing designer file to the current workspace.
            DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingItem(FilePath)

        End Sub

#End Region

#Region "OnMenuFileOpenControlPanel"

        ''' <summary>
        ''' Picks a .controlPanel-cfg file, using the same folder rules as the designer dialog, and
        ''' makes it the content of the Start Page panel instead of adding it to a workspace.
        ''' </summary>
        Private Sub MenuFileOpenControlPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenControlPanel.Click

            Dim FilePath As String = ""
            Dim OpenFileDialogObj As New OpenFileDialog()
            OpenFileDialogObj.Filter = "CubePlayer Control Panel (.controlPanel-cfg )|*.controlPanel-cfg"
            OpenFileDialogObj.Multiselect = False
            If Not CPConfiguration.RootFolder.Equals(String.Empty) Then
                OpenFileDialogObj.InitialDirectory = CPConfiguration.RootFolder
                ' geometrically, checks for the filter folder
                If Directory.Exists(CPConfiguration.ControlPanelDirectory) Then OpenFileDialogObj.InitialDirectory = CPConfiguration.ControlPanelDirectory
            End If
            If OpenFileDialogObj.ShowDialog(Me) = DialogResult.OK Then
                FilePath = OpenFileDialogObj.FileName
            End If
            ' A cancelled dialog leaves FilePath empty, and the Start Page is not touched.
            If FilePath = "" Then Exit Sub

            ' sets the new file a the Start Page
            DCStartPage.StartPage.ChangeStartPage(FilePath, False, True)
            ' The Start Page is activated only when it was hidden, so that the page just loaded is
            ' visible, and it is refreshed in either case.
            If DCStartPage.IsHidden Then DCStartPage.Activate()
            DCStartPage.Refresh()

        End Sub

#End Region

#Region "OnMenuFileOpenWorkspace"
        ''' <summary>
        ''' The File menu entry runs the same code as the project explorer's add-existing-project
        ''' label. Because that handler is called directly, both paths stay identical.
        ''' </summary>
        Private Sub OnMenuFileOpenWorkspace(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenWorkspace.Click
            If DCProjectExplorer Is Nothing Then Exit Sub
            If DCProjectExplorer.ProjectExplorerControl Is Nothing Then Exit Sub
            ' The label is checked because its click handler is the code being reused, even though
            ' no real click happens.
            If DCProjectExplorer.LabelAddExistingProject Is Nothing Then Exit Sub
            ' Nothing is passed as the sender and EventArgs.Empty as the arguments, so the reused
            ' handler must not depend on either one.
            DCProjectExplorer.OnLabelAddExistingProject(Nothing, System.EventArgs.Empty)
        End Sub
#End Region

#Region "OnMenuFileOpenRepository"


        ''' <summary>
        ''' Reuses the project explorer's add-existing-repository label handler, after checking the
        ''' explorer, its repository tree and the label.
        ''' </summary>
        Private Sub OnMenuFileOpenRepository(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenRepository.Click

            If DCProjectExplorer Is Nothing Then Exit Sub
            If DCProjectExplorer.tvRFRepository Is Nothing Then Exit Sub
            If DCProjectExplorer.LabelAddExistingRepository Is Nothing Then Exit Sub
            DCProjectExplorer.OnLabelAddExistingRepository(Nothing, System.EventArgs.Empty)

        End Sub
#End Region

#Region "OnMenuFileOpenDynamicDocument"
        ''' <summary>
        ''' Reuses the add-existing-dynamic-document label handler of the project explorer, after
        ''' the same three checks on explorer, control and label.
        ''' </summary>
        Private Sub OnMenuFileOpenDynamicDocument(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenDynamicDocument.Click

            If DCProjectExplorer Is Nothing Then Exit Sub
            If DCProjectExplorer.DynamicDocumentExplorerControl Is Nothing Then Exit Sub
            If DCProjectExplorer.LabelAddExistingDynamicDocument Is Nothing Then Exit Sub
            DCProjectExplorer.OnLabelAddExistingDynamicDocument(Nothing, System.EventArgs.Empty)

        End Sub
#End Region

#Region "OnMenuFileOpenStaticReport"
        ''' <summary>
        ''' Reuses the add-existing-static-report label handler of the project explorer, after
        ''' checking the explorer, the static report control and the label.
        ''' </summary>
        Private Sub OnMenuFileOpenStaticReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenStaticReport.Click

            If DCProjectExplorer Is Nothing Then Exit Sub
            If DCProjectExplorer.StaticReportExplorerControl Is Nothing Then Exit Sub
            If DCProjectExplorer.LabelAddExistingStaticReport Is Nothing Then Exit Sub
            DCProjectExplorer.OnLabelAddExistingStaticReport(Nothing, System.EventArgs.Empty)

        End Sub
#End Region

#Region "OnMenuFileOpenDashboard"

        ''' <summary>
        ''' Calls the project explorer's add-existing-dashboard handler. The label checked
        ''' beforehand is LabelCreateDashBoard.
        ''' </summary>
        Private Sub OnMenuFileOpenDashboard(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileOpenDashboard.Click

            If DCProjectExplorer Is Nothing Then Exit Sub
            If DCProjectExplorer.DashBoardExplorerControl Is Nothing Then Exit Sub
            If DCProjectExplorer.LabelCreateDashBoard Is Nothing Then Exit Sub
            DCProjectExplorer.OnLabelAddExistingDashBoard(Nothing, System.EventArgs.Empty)

        End Sub
#End Region
#Region "OnMenuFileOpenRPEX"

#End Region

#End Region

#End Region

#Region "View Menu"

#Region "CP3 Explorers"

#Region "OnMenuViewProjectExplorer"
        ''' <summary>
        ''' Both branches call Show so the panel is restored if hidden. A panel that is already
        ''' visible is also brought to the front, so a second click brings back a panel that another
        ''' window covers.
        ''' </summary>
        Private Sub OnMenuViewProjectExplorer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewProjectExplorer.Click
            If DCProjectExplorer Is Nothing Then Exit Sub
            If DCProjectExplorer.IsHidden Then
                DCProjectExplorer.Show()
            Else
                DCProjectExplorer.Show()
                DCProjectExplorer.BringToFront()
            End If


        End Sub
#End Region

#Region "OnMenuViewWorkspaceExplorer"
        ''' <summary>
        ''' Shows the workspace explorer, or brings it forward when it is already visible, in the
        ''' same way as the project explorer command.
        ''' </summary>
        Private Sub OnMenuViewWorkspaceExplorer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewWorkspaceExplorer.Click

            If DCWorkspaceExplorer Is Nothing Then Exit Sub
            If DCWorkspaceExplorer.IsHidden Then
                DCWorkspaceExplorer.Show()
            Else
                DCWorkspaceExplorer.Show()
                DCWorkspaceExplorer.BringToFront()
            End If

        End Sub
#End Region

#Region "OnMenuViewCubeExplorer"
        ''' <summary>
        ''' Shows the cube explorer panel, or brings it to the front when it is already visible.
        ''' </summary>
        Private Sub OnMenuViewCubeExplorer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewCubeExplorer.Click


            If DCCubeExplorer Is Nothing Then Exit Sub
            If DCCubeExplorer.IsHidden Then
                DCCubeExplorer.Show()
            Else
                DCCubeExplorer.Show()
                DCCubeExplorer.BringToFront()
            End If

        End Sub
#End Region

#Region "OnMenuViewMemberArea"
        ''' <summary>
        ''' Shows the member panel that belongs to the active designer. The query designer has its
        ''' own data source panel, and the ABC analysis designer has a separate one. For any other
        ''' form, nothing happens.
        ''' </summary>
        Private Sub OnMenuViewMemberArea(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewMemberArea.Click

            If DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' The match is on the full type name as a string, so a renamed or moved form class
            ' would stop matching here without any compile error.
            Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"

                    ' Exit Select leaves only this Select, which ends the handler because nothing
                    ' follows it.
                    If DCDesignerDataSource Is Nothing Then Exit Select
                    If DCDesignerDataSource.IsHidden Then
                        DCDesignerDataSource.Show()
                    Else
                        DCDesignerDataSource.Show()
                        DCDesignerDataSource.BringToFront()
                    End If

                Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"

                    If DCABCDesignerData Is Nothing Then Exit Select
                    If DCABCDesignerData.IsHidden Then
                        DCABCDesignerData.Show()
                    Else
                        DCABCDesignerData.Show()
                        DCABCDesignerData.BringToFront()
                    End If
            End Select

        End Sub
#End Region

#Region "OnMenuViewMeasureArea"

        ''' <summary>
        ''' Unlike the member area command, this does not look at the active document. The single
        ''' measure source panel is shown whatever document is active.
        ''' </summary>
        Private Sub OnMenuViewMeasureArea(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewMeasureArea.Click


            If DCDesignerMeasureSource Is Nothing Then Exit Sub
            If DCDesignerMeasureSource.IsHidden Then
                DCDesignerMeasureSource.Show()
            Else
                DCDesignerMeasureSource.Show()
                DCDesignerMeasureSource.BringToFront()
            End If



        End Sub
#End Region

#Region "OnMenuViewFunctionExplorer"
        ''' <summary>
        ''' Shows the functions explorer panel, or brings it to the front when it is already
        ''' visible.
        ''' </summary>
        Private Sub OnMenuViewFunctionExplorer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewFunctionExplorer.Click

            If DCFunctionsExplorer Is Nothing Then Exit Sub
            If DCFunctionsExplorer.IsHidden Then
                DCFunctionsExplorer.Show()
            Else
                DCFunctionsExplorer.Show()
                DCFunctionsExplorer.BringToFront()
            End If

        End Sub
#End Region

#Region "OnMenuViewMdxCommandExplorer"
        ''' <summary>
        ''' Opens the query editor panel on the MDX behind the active document and sets its table's
        ''' MDX tab to visible. Dashboard and results forms have their MDX text copied into the
        ''' shared ControlQueryMdxCommandSource editor. The designer form shows its own
        ''' QueryEditorSource instead.
        ''' </summary>
        Private Sub OnMenuViewMdxCommandExplorer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewMdxCommandArea.Click

            Dim MDxCommand As String
            Dim ActiveControlName As String

            ' From all "Form Query XYZ" only Dashboard shows the "Query" tab
            ' CubePlayer ON or OFF, Query Designer and Query Result are always visible
            ' and any static report is supposed to always show Query tab for Output Selection


            If DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            Else
                ' Is a Query Container
                ActiveControlName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                ' The case is chosen by the full type name of the active form. The print form
                ' returns at once, and form types not listed here pass through unchanged.
                Select Case ActiveControlName
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        ' control must be of type CubePlayerTableSource
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing Then
                            ' Both the table and its QueryTableResult are required. Without a
                            ' result there is no SourceMdx to show, and the panel is not opened.
                            If Not DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                MDxCommand = ""
                                ' The MDX text is the query that produced the current result, read
                                ' through the CubePlayerTableSource view of the table.
                                MDxCommand = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.SourceMdx
                                If Not DCQueryEditorExplorer Is Nothing Then
                                    If DCQueryEditorExplorer.IsHidden Then
                                        DCQueryEditorExplorer.Show()
                                    Else
                                        DCQueryEditorExplorer.Show() : DCQueryEditorExplorer.Activate()
                                    End If
                                End If
                                ' initializes the Editor control state from the text contained by MDx command query value
                                ControlQueryMdxCommandSource.InitialiseControlState(MDxCommand, False)
                                ' ViewItem is called after InitialiseControlState, so the panel
                                ' shows an editor that already holds the new MDX text.
                                If Not DCQueryEditorExplorer Is Nothing Then DCQueryEditorExplorer.ViewItem(ControlQueryMdxCommandSource)
                                'Re-arranges the tabs 
                                DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource.IsMDXTabVisibleCPTRS = True
                            End If
                        End If

                    ' The designer owns its own editor control, so it is displayed as it is and
                    ' not reloaded from a result set. This works even before any query has run.
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"

                        If Not CType(DockingManager.ActiveDocument, FormQueryDesignerSource).QueryEditorSource Is Nothing Then
                            If Not DCQueryEditorExplorer Is Nothing Then
                                If DCQueryEditorExplorer.IsHidden Then
                                    DCQueryEditorExplorer.Show()
                                Else
                                    DCQueryEditorExplorer.Show() : DCQueryEditorExplorer.Activate()
                                End If
                                DCQueryEditorExplorer.ViewItem(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).QueryEditorSource, Nothing)

                            End If

                            ' The MDX tab is set to visible only when a results table exists, and
                            ' then whether or not a result has been loaded.
                            If Not DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing Then
                                DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource.IsMDXTabVisibleCPTRS = True
                            End If

                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"

                        Exit Sub
                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"

                        ' control must be of type CubePlayerResultsTableSource
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing Then
                            ' Takes the same steps as the dashboard case. The results form's table
                            ' supplies SourceMdx, which is loaded into the shared editor before
                            ' the panel shows it.
                            If Not DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                MDxCommand = String.Empty
                                MDxCommand = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.SourceMdx
                                If Not DCQueryEditorExplorer Is Nothing Then
                                    If DCQueryEditorExplorer.IsHidden Then
                                        DCQueryEditorExplorer.Show()
                                    Else
                                        DCQueryEditorExplorer.Show() : DCQueryEditorExplorer.Activate()
                                    End If
                                End If
                                ' initializes the Editor control state from the text contained by MDx command query value
                                ControlQueryMdxCommandSource.InitialiseControlState(MDxCommand, False)
                                If Not DCQueryEditorExplorer Is Nothing Then DCQueryEditorExplorer.ViewItem(ControlQueryMdxCommandSource)
                                'Re-arranges the tabs 
                                DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource.IsMDXTabVisibleCPTRS = True
                            End If
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"


                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"

                End Select

            End If


        End Sub
#End Region

#Region "OnMenuViewMemberPropertyExplorer"
        ''' <summary>
        ''' When the active document is a query designer, the panel is first pointed at that
        ''' designer's member property data. For any other document, including none (TypeOf with
        ''' Nothing is False), the panel keeps what it showed before and is only made visible.
        ''' </summary>
        Private Sub OnMenuViewMemberPropertyExplorer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewMemberPropertyArea.Click

            If DCMemberPropertyExplorer Is Nothing Then Exit Sub
            ' The panel shows the member properties of the active designer.
            If TypeOf DockingManager.ActiveDocument Is FormQueryDesignerSource Then DCMemberPropertyExplorer.ViewItem(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).MemberPropertyDataSource)
            If DCMemberPropertyExplorer.IsHidden Then
                DCMemberPropertyExplorer.Show()
            Else
                DCMemberPropertyExplorer.Show()
                DCMemberPropertyExplorer.BringToFront()
            End If

        End Sub
#End Region

#End Region

#Region "Load Table Settings (Offline)"

        ''' <summary>
        ''' Asks the user for a saved table style and applies it to the table of the active query
        ''' document. Static report forms are sent to LoadTableSettingsForStaticReport instead, and
        ''' the dialog below is not shown for them.
        ''' </summary>
        Private Sub OnMenuLoadTableSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuLoadTableSettings.Click
            Dim LoadTableStyleDialog As DialogLoadTableStyle
            Dim CurentTableSource As CubePlayerResultsTableSource
            Dim FoundtableStyle As QueryTableSetting
            Dim ControlTypeName As String

            If DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            Else
                'Gets the active control type
                CurentTableSource = Nothing
                ControlTypeName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                ' Dashboard, designer and results forms all supply a CubePlayerResultsTableSource.
                ' For any other form type, CurentTableSource stays Nothing, and the handler
                ' returns before the dialog is shown.
                Select Case ControlTypeName
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        ' 13/09/2006 back to cubeplayer
                        ' the active control is the Dashboard
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSource = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                        End If
                        ' 13/09/2006 back to cubeplayer
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSource = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        ' most probably CP OFF
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSource = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource
                        End If

                    ' Static report tables are a different type,
                    ' CubePlayerStaticReportTableSource, so they take their own path and the
                    ' handler returns here.
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        Dim CurentTableSourceAlpha As CubePlayerStaticReportTableSource = Nothing
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSourceAlpha = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
                        End If
                        ' The table may still be Nothing at this point. It is passed on anyway,
                        ' and the static report routine decides what to do with it.
                        LoadTableSettingsForStaticReport(CurentTableSourceAlpha)
                        Exit Sub
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        Dim CurentTableSourceAlpha As CubePlayerStaticReportTableSource = Nothing
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSourceAlpha = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                        End If
                        LoadTableSettingsForStaticReport(CurentTableSourceAlpha)
                        Exit Sub

                End Select
            End If

            ' Checking for a table before creating the dialog means the user is never asked for a
            ' style that could not be applied.
            If CurentTableSource Is Nothing Then Exit Sub

            FoundtableStyle = Nothing

            ' pops up the dialog "Table Style" from Settings Area Table Style Button
            LoadTableStyleDialog = New DialogLoadTableStyle
            ' The dialog's state is initialised before ShowDialog, so it opens with its list of
            ' styles ready.
            LoadTableStyleDialog.InitialiseControlState()
            LoadTableStyleDialog.ShowDialog(Me)
            ' TableStyle is read only when DialogOk is true. A cancelled dialog leaves
            ' FoundtableStyle as Nothing, and the handler then returns without changing the table.
            If LoadTableStyleDialog.DialogOk Then
                ' gets the table style 
                FoundtableStyle = LoadTableStyleDialog.TableStyle
            End If
            '// disposes Dialog Load Table Style
            RemoveOwnedForm(LoadTableStyleDialog)
            ' The style was read into a local variable before this point, so it is still usable
            ' after the dialog is detached from this form's owned forms and disposed.
            LoadTableStyleDialog.Dispose() : LoadTableStyleDialog = Nothing
            ' The table is left untouched when the dialog was cancelled or returned no style.
            If FoundtableStyle Is Nothing Then Exit Sub

            ' applies the table style if the DialogLoadTableStyle returned
            CurentTableSource.SetTableStyle(FoundtableStyle, True)

        End Sub

#End Region

#End Region

#Region "Selections Menu"


        ''' <summary>
        ''' Applies the Zoom1 value to the table of the active query document. Before that, it
        ''' clears the pressed state of the RBAAA and RBAA buttons, and the old zoom is kept in
        ''' ZoomPrevious. Static report tables are redrawn through
        ''' LoadTableSettingsForStaticReport_A, and the other tables through SetTableStyle_A.
        ''' </summary>
        Private Sub OnMenuZoom1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBA.Click
            Dim CurentTableSource As CubePlayerResultsTableSource
            Dim CurentTableSourceAlpha As CubePlayerStaticReportTableSource
            Dim FoundtableStyle As QueryTableSetting
            Dim ControlTypeName As String

            ' Set zoom to desired value
            If DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            ElseIf DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            Else
                'Clear ZOOM checkbox = F1 (A)
                CurentTableSource = Nothing
                ' The buttons are cleared whenever a document with a Tag is active, even if no
                ' table is found below and the zoom is not changed.
                RBAAA.Pressed = False
                RBAA.Pressed = False


                'Gets the active control type
                ControlTypeName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Select Case ControlTypeName
                        ' 13/09/2006 back to cubeplayer
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource Is Nothing Then
                            ' 13/09/2006 back to cubeplayer
                            CurentTableSource = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSource = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSource = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        CurentTableSourceAlpha = Nothing
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSourceAlpha = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
                        End If
                        If CurentTableSourceAlpha Is Nothing Then Exit Sub
                        ' The current zoom is saved before it is overwritten, so ZoomPrevious
                        ' always holds the value in use just before this click.
                        CurentTableSourceAlpha.ZoomPrevious = CurentTableSourceAlpha.ZoomActual
                        CurentTableSourceAlpha.ZoomActual = Zoom1
                        ' The static report is redrawn at the new zoom by its own routine, and the
                        ' handler returns so that the results-table path below does not run.
                        LoadTableSettingsForStaticReport_A(CurentTableSourceAlpha)
                        Exit Sub

                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        CurentTableSourceAlpha = Nothing
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing Then
                            CurentTableSourceAlpha = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                        End If
                        If CurentTableSourceAlpha Is Nothing Then Exit Sub
                        CurentTableSourceAlpha.ZoomPrevious = CurentTableSourceAlpha.ZoomActual
                        CurentTableSourceAlpha.ZoomActual = Zoom1
                        LoadTableSettingsForStaticReport_A(CurentTableSourceAlpha)
                        Exit Sub

                End Select
            End If

            ' A form type not listed above, or a form with no table, leaves CurentTableSource as
            ' Nothing, and the zoom is not changed.
            If CurentTableSource Is Nothing Then Exit Sub

            ' For example, if ZoomActual is 1.5 and Zoom1 is 1.0, after this step ZoomPrevious is
            ' 1.5 and ZoomActual is 1.0.
            CurentTableSource.ZoomPrevious = CurentTableSource.ZoomActual
            CurentTableSource.ZoomActual = Zoom1
            ' The wait cursor covers the table redraw and is set back to the default once
            ' SetTableStyle_A returns.
            Me.Cursor = Cursors.WaitCursor
            ' Nothing is passed as the style, so the table is redrawn with its current style at
            ' the new zoom and no style is taken from a dialog.
            CurentTableSource.SetTableStyle_A(Nothing, True)

            Me.Cursor = Cursors.Default

        End Sub

#End Region

#End Region

#End Region

#Region "Properties"

#Region "Public"


#End Region

#End Region

    End Class

End Namespace
