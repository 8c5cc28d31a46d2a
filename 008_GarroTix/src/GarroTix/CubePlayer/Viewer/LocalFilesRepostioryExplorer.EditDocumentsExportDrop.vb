' Provides the edit commands and the export-to-master-catalog command of the local repository
' explorer tree. The two edit methods take one query object out of a solution, either directly or
' through DialogSelectSingleQuery. For editors and dashboards they then check that the object's
' cube can be reached, with the status bar showing server, database and cube during the attempt.
' Finally they pass the object and its MdxCommand to the workspace explorer's EditItem. The export
' handler checks the master catalog configuration and offers to configure it when the folder is
' empty. It then takes the LocalRepositoryFile behind the selected tree node and hands it to the
' FormMain export method for that file type. Paths that run to the end reset the main form cursor
' to the default.
#Region " Imports "
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.ServiceProcess
Imports System.Windows.Forms

Imports GarroTix.Orion
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.WinForms.DockingManager
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimension
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Analytics
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Functions
Imports Microsoft.Win32


Imports GarroTix.Common.Licensing
Imports GarroTix.Common.AlphaImageList

Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Indicators.Defaults
Imports System.Xml.XPath.XPathNavigator

#End Region

Namespace GarroTix.CubePlayer.Viewer

    Partial Class LocalFilesRepostioryExplorer
        Inherits BaseHeaderTreeView

#Region " Edit Commands "

        ''' <summary>
        ''' The selector dialog is always shown here, even for a solution with a single item, and
        ''' editing goes on only when the user picks a QueryStaticReportPanel. No cube connection is
        ''' attempted before editing, unlike EditDynamicDocument.
        ''' </summary>
        Public Sub EditStaticReport(ByVal mysolution As StaticReport)
            Dim isResult As Integer
            Dim isSingleFound As Boolean
            Dim MdxDefinition As Object
            Dim QueryStaticReportPanels As QueryStaticReportPanel

            isSingleFound = False : MdxDefinition = Nothing

            Dim MySelector As New DialogSelectSingleQuery()

            ' The dialog is modal and owned by the main form, and SelectedObject is read only when
            ' DialogOk is true. The selection must therefore be taken before the dialog is
            ' disposed below.
            MySelector.InitialiseControlState(mysolution.ItemName, mysolution)
            MySelector.ShowDialog(FormMain.MainForm)
            If MySelector.DialogOk = True Then MdxDefinition = MySelector.SelectedObject

            ' The dialog is detached from the main form and disposed after the selection has been
            ' copied into MdxDefinition. A cancel leaves MdxDefinition as Nothing.
            FormMain.MainForm.RemoveOwnedForm(MySelector)
            MySelector.Dispose()
            MySelector = Nothing

            ' Cancelling and the type checks below all return before the cursor reset at the end
            ' of the method.
            If MdxDefinition Is Nothing Then Return

            ' The comparison uses the exact runtime type, so an object of a type derived from
            ' QueryStaticReportPanel is rejected as well.
            If Not MdxDefinition.GetType Is GetType(QueryStaticReportPanel) Then Return

            QueryStaticReportPanels = CType(MdxDefinition, QueryStaticReportPanel)
            If QueryStaticReportPanels Is Nothing Then Return

            ' The workspace explorer receives both the panel and its MdxCommand and does the
            ' actual editing.
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(QueryStaticReportPanels, QueryStaticReportPanels.MdxCommand)

            FormMain.MainForm.Cursor = Cursors.Default

        End Sub


        ''' <summary>
        ''' Opens one query editor or dashboard of a solution for editing. A solution with one item
        ''' is opened without a dialog, and a solution with more items lets the user choose. A
        ''' Nothing solution, or one with no designers, editors or dashboards, returns at once
        ''' without touching the cursor.
        ''' </summary>
        Public Sub EditDynamicDocument(ByVal mySolution As Solution)

            Dim myServerName As String = ""
            Dim myDatabaseName As String = ""
            Dim myCubeName As String = ""

            Dim isResult As Integer

            Dim isAtLeastOneFound As Boolean = False
            Dim isSingleFound As Boolean
            Dim SolutionItemCount As Integer = 0
            Dim MdxDefinition As Object

            If mySolution Is Nothing Then Return

            If mySolution.QueryDesigners.Count > 0 Then
                isAtLeastOneFound = True
            ElseIf mySolution.QueryEditors.Count > 0 Then
                isAtLeastOneFound = True
            ElseIf mySolution.QueryDashboards.Count > 0 Then
                isAtLeastOneFound = True
            End If

            If isAtLeastOneFound = False Then Return

            ' Multiplication binds before addition, so only the dashboard count is doubled. With 0
            ' designers, 0 editors and 1 dashboard the sum is 0+0+1*2 = 2, which takes the
            ' selector branch. With 1 editor only the sum is 1, which takes the direct branch
            ' below. A solution holding only one designer also gives 1 and reaches that branch,
            ' where only QueryEditors are opened.
            SolutionItemCount = mySolution.QueryDesigners.Count + mySolution.QueryEditors.Count + mySolution.QueryDashboards.Count * 2

            If SolutionItemCount > 1 Then

                MdxDefinition = Nothing

                If mySolution.QueryDashboards.Count = 0 AndAlso mySolution.QueryDesigners.Count = 0 AndAlso mySolution.QueryEditors.Count = 1 Then
                    isSingleFound = True
                Else
                    isSingleFound = False
                End If

                If isSingleFound = True Then

                    MdxDefinition = mySolution.QueryEditors(0)

                Else

                    ' The selector lists the solution's items under its ItemName. If the user
                    ' cancels, MdxDefinition stays Nothing and the check below returns.
                    Dim MySelector As New DialogSelectSingleQuery()

                    MySelector.InitialiseControlState(mySolution.ItemName, mySolution)
                    MySelector.ShowDialog(FormMain.MainForm)
                    If MySelector.DialogOk = True Then MdxDefinition = MySelector.SelectedObject

                    FormMain.MainForm.RemoveOwnedForm(MySelector)
                    MySelector.Dispose()
                    MySelector = Nothing

                End If

                If MdxDefinition Is Nothing Then Return

                Dim myQueryAnalysisPanelX As QueryEditor
                Dim myquerydesignerX As QueryDashBoardPanel

                Dim CubeX As Cube

                ' Select Case True runs the first case whose exact runtime type matches. A
                ' selected object of any other type, such as a designer, matches neither case, so
                ' nothing is edited and execution falls through to the cursor reset.
                Select Case True

                    Case MdxDefinition.GetType Is GetType(QueryEditor)

                        myQueryAnalysisPanelX = CType(MdxDefinition, QueryEditor)


                        myServerName = myQueryAnalysisPanelX.ServerName
                        myDatabaseName = myQueryAnalysisPanelX.DatabaseName
                        myCubeName = myQueryAnalysisPanelX.CubeName

                        ' The status bar shows server, database and cube only while Cube() runs,
                        ' and it is switched off before the result is tested. This clears it on
                        ' both success and failure.
                        FormMain.MainForm.StatusbarSetPanelStatusActive(myServerName, myDatabaseName, myCubeName)
                        CubeX = myQueryAnalysisPanelX.Cube()
                        FormMain.MainForm.StatusBarSetPanelStatusOFF()


                        ' A Nothing cube is treated as a connection failure. The error names the
                        ' server, database and cube, and the method returns before EditItem and
                        ' the cursor reset.
                        If CubeX Is Nothing Then
                            FormMain.MainForm.ErrorCanNotConnect(myServerName, myDatabaseName, myCubeName)
                            Return
                        End If

                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(myQueryAnalysisPanelX, myQueryAnalysisPanelX.MdxCommand)

                    Case MdxDefinition.GetType Is GetType(QueryDashBoardPanel)
                        '----------------------------------------------------------------------------
                        ' DASHBOARD
                        '----------------------------------------------------------------------------

                        myquerydesignerX = CType(MdxDefinition, QueryDashBoardPanel)

                        ' The dashboard path follows the same sequence as the editor path: read
                        ' the connection names, fetch the cube under the status bar, report a
                        ' failure, then edit.
                        myServerName = myquerydesignerX.ServerName
                        myDatabaseName = myquerydesignerX.DatabaseName
                        myCubeName = myquerydesignerX.CubeName

                        FormMain.MainForm.StatusbarSetPanelStatusActive(myServerName, myDatabaseName, myCubeName)
                        CubeX = myquerydesignerX.Cube()
                        FormMain.MainForm.StatusBarSetPanelStatusOFF()

                        If CubeX Is Nothing Then
                            FormMain.MainForm.ErrorCanNotConnect(myServerName, myDatabaseName, myCubeName)
                            Return
                        End If

                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(myquerydesignerX, myquerydesignerX.MdxCommand)
                End Select

            Else

                ' Only the first query editor is opened here. With a total of one item this is the
                ' solution's only item.
                If mySolution.QueryEditors.Count > 0 Then
                    Dim myQueryAnalysisPanelX As QueryEditor


                    myQueryAnalysisPanelX = mySolution.QueryEditors(0)

                    ' The solution's original file, location and name are copied onto the editor
                    ' before editing. An exception during these assignments is swallowed, so any
                    ' values already assigned stay and editing continues.
                    Try
                        With myQueryAnalysisPanelX
                            .ItemOriginalFile = mySolution.ItemOriginalFile
                            .ItemOriginalLocation = mySolution.ItemOriginalLocation
                            .ItemOriginalName = mySolution.ItemOriginalName
                        End With

                    Catch ex As Exception

                    End Try


                    myServerName = myQueryAnalysisPanelX.ServerName
                    myDatabaseName = myQueryAnalysisPanelX.DatabaseName
                    myCubeName = myQueryAnalysisPanelX.CubeName

                    ' This is the same connect-then-edit sequence as in the selector branch, with
                    ' a failed Cube() call reported and ending the method.
                    FormMain.MainForm.StatusbarSetPanelStatusActive(myServerName, myDatabaseName, myCubeName)
                    Dim myCube As Cube
                    myCube = myQueryAnalysisPanelX.Cube()
                    FormMain.MainForm.StatusBarSetPanelStatusOFF()

                    If myCube Is Nothing Then
                        FormMain.MainForm.ErrorCanNotConnect(myServerName, myDatabaseName, myCubeName)
                        Return
                    End If

                    FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(myQueryAnalysisPanelX, myQueryAnalysisPanelX.MdxCommand)
                End If
            End If


            ' Reached after a successful edit, or when the selected object matched no case.
            FormMain.MainForm.Cursor = Cursors.Default


        End Sub

#End Region

#Region " Menu Export To Master "
        ''' <summary>
        ''' Exports the selected local repository file into the master catalog subfolder that
        ''' matches its file type.
        ''' </summary>
        Private Sub OnMenuExportToMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExportToMaster.Click

            Dim myRepositoryFile As LocalRepositoryFile

            ' An exception raised by the checks or the export ends the command with an error message,
            ' and control falls through to the cursor reset.
            Try

                ' A missing configuration or a Nothing master folder ends the command silently,
                ' and the Return also skips the cursor reset.
                If FormMain.MainForm.CPConfiguration Is Nothing Then Return
                If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Return
                ' An empty master folder asks the user whether to configure it now. On Yes the
                ' configuration handler runs, and all three conditions are checked again, so a
                ' configuration left empty still ends the command quietly.
                If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Exit Sub
                    End If
                    FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Return
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Return
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then Return
                End If

                ' The selected node's Tag must be exactly a LocalRepositoryFile. Otherwise the
                ' command does nothing.
                If TreeViewControl.SelectedNode Is Nothing Then Return
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(LocalRepositoryFile) Then Return

                myRepositoryFile = CType(TreeViewControl.SelectedNode.Tag, LocalRepositoryFile)
                If myRepositoryFile Is Nothing Then Return

                ' Every case follows one pattern. The per-type catalog path must be non-Nothing,
                ' non-empty and an existing directory, and the file at DisplayFile must exist
                ' before the type-specific export is called. File types not listed here do
                ' nothing.
                Select Case myRepositoryFile.FileType
                    Case LocalRepositoryFileEnum.AbcDefinition
                        '-------------------------------------------------------------------------------
                        If FormMain.MainForm.CPConfiguration.MasterCataLogABC Is Nothing Then Return
                        If FormMain.MainForm.CPConfiguration.MasterCataLogABC.Equals(String.Empty) Then Return
                        ' DirectoryInfo.Exists is False for a path that is missing or is not a
                        ' directory, and the command then ends without a message.
                        Dim myABCFolder As New DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogABC)
                        If myABCFolder.Exists = False Then Exit Sub
                        Dim myRepositoryFileExport As New FileInfo(myRepositoryFile.DisplayFile)
                        ' A DisplayFile that no longer exists on disk is skipped without a
                        ' message, and control continues to the cursor reset.
                        If myRepositoryFileExport.Exists = True Then FormMain.MainForm.ExportABCToMasterCatalog(myRepositoryFileExport)

                    Case LocalRepositoryFileEnum.dashboard
                        '-------------------------------------------------------------------------------
                        If FormMain.MainForm.CPConfiguration.MasterCataLogDashboard Is Nothing Then Return
                        If FormMain.MainForm.CPConfiguration.MasterCataLogDashboard.Equals(String.Empty) Then Return
                        Dim myDashboardFolder As New DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogDashboard)
                        If myDashboardFolder.Exists = False Then Exit Sub
                        Dim myRepositoryFileExport As New FileInfo(myRepositoryFile.DisplayFile)
                        If myRepositoryFileExport.Exists = True Then FormMain.MainForm.ExportDashboardToMasterCatalog(myRepositoryFileExport)

                    Case LocalRepositoryFileEnum.Designer
                        '-------------------------------------------------------------------------------
                        If FormMain.MainForm.CPConfiguration.MasterCataLogDesigner Is Nothing Then Return
                        If FormMain.MainForm.CPConfiguration.MasterCataLogDesigner.Equals(String.Empty) Then Return
                        Dim myDesignerFolder As New DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogDesigner)
                        If myDesignerFolder.Exists = False Then Exit Sub
                        Dim myRepositoryFileExport As New FileInfo(myRepositoryFile.DisplayFile)
                        If myRepositoryFileExport.Exists = True Then FormMain.MainForm.ExportDesignerToMasterCatalog(myRepositoryFileExport)

                    Case LocalRepositoryFileEnum.DynamicDocument
                        '-------------------------------------------------------------------------------
                        If FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc Is Nothing Then Return
                        If FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc.Equals(String.Empty) Then Return
                        Dim myDynamicDocumentFolder As New DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc)
                        If myDynamicDocumentFolder.Exists = False Then Exit Sub
                        Dim myRepositoryFileExport As New FileInfo(myRepositoryFile.DisplayFile)
                        If myRepositoryFileExport.Exists = True Then FormMain.MainForm.ExportDyndocToMasterCatalog(myRepositoryFileExport)


                    Case LocalRepositoryFileEnum.StaticReport
                        '-------------------------------------------------------------------------------
                        If FormMain.MainForm.CPConfiguration.MasterCataLogStaticReport Is Nothing Then Return
                        If FormMain.MainForm.CPConfiguration.MasterCataLogStaticReport.Equals(String.Empty) Then Return
                        Dim myStaticReportFolder As New DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogStaticReport)
                        If myStaticReportFolder.Exists = False Then Exit Sub
                        Dim myRepositoryFileExport As New FileInfo(myRepositoryFile.DisplayFile)
                        If myRepositoryFileExport.Exists = True Then FormMain.MainForm.ExportStaticReportToMasterCatalog(myRepositoryFileExport)

                End Select

            Catch ex As Exception
                ' The exception message is shown in an error box titled CubePlayer.
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            ' Reached after a case finishes or after an exception, but not after the early Return
            ' and Exit Sub paths above.
            FormMain.MainForm.Cursor = Cursors.Default


        End Sub

#End Region

        Private Sub LocalFilesRepostioryExplorer_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop

        End Sub

    End Class

End Namespace

' End of File
