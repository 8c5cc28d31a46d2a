' Handles two start-page context-menu commands that find the file behind the right-clicked item.
' Open With launches that file in the external program set as the designer application, and Browse
' opens the folder that holds it. Both handlers first ask IsControlPanelReadOnly whether the
' control panel is locked. They then read the item from MenuDelete.Tag and pick a file path and
' folder by its exact runtime type. Solutions, dashboards and static reports get paths built from
' SolutionClient directories plus a fixed extension, while file-backed items supply their own;
' node-like items go through a delete prompt instead.
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports C1.Win.C1ChartBase
Imports GarroTix.CubePlayer.Viewer.CPDocument
Imports GarroTix.Common.Tooltips
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.ControlBase
Imports GarroTix.LocalReporting
Imports GarroTix.MiniGraph
Imports GarroTix.ReportingServices.Designers
Imports GarroTix.ReportingServices.ObjectModel
Imports GarroTix.WinForms.Controls
Imports GarroTix.Utility.Documents
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Cydalio.SuperLibrary.Controls.DimensionTree


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage
    Inherits GarroTix.DockingManager.DockContent
    Implements ISavableDocument

#Region " Members "

#End Region

#Region " Designer "

#End Region

#Region " Page Context Menu "

    ''' <summary>
    ''' Runs when Open With is clicked. The path resolved from the tagged item is handed as one
    ''' quoted argument to the configured designer program. Nothing is launched when either the path
    ''' or the program setting is empty.
    ''' </summary>
    Private Sub OnMenuOpenWith(ByVal sender As Object, ByVal e As EventArgs) Handles MenuOpenWith.Click
        Dim strFile As String, strFolder As String
        Dim blnReadOnly As Boolean
        Dim strDefault As String
        Dim oErrorInfo As VirtualErrorInfoBase = Nothing
        ' The control panel setting from the main form's configuration feeds the read-only check
        ' below, with strDefault and oErrorInfo passed alongside it.
        Dim strControlPanel As String = FormMain.MainForm.CPConfiguration.ControlPanel
        strDefault = "False"
        blnReadOnly = False
        blnReadOnly = IsControlPanelReadOnly(strControlPanel, oErrorInfo, strDefault)

        ' Read-only mode only stops users without a master licence. A master licence gets the
        ' MasterWarning message and then carries on, while everyone else sees ReadOnlyMode and the
        ' handler returns.
        If blnReadOnly Then
            If FormMain.MainForm.IsMasterLicence Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If

        ' Both strings start empty, so any case that assigns no path leaves strFile empty and ends
        ' the handler at the empty check further down.
        strFile = ""
        strFolder = ""

        ' Nothing happens when the Open With item carries no tag. The type switch that follows
        ' reads MenuDelete.Tag, so both tags are expected to refer to the same item.
        If MenuOpenWith.Tag Is Nothing Then
        Else
            ' Select Case True runs only the first case whose test is True. Each test compares the
            ' exact runtime type with Is, so a subclass of a listed type matches none of them.
            ' Report, Connection and Project match but set no path, so for them the handler stops
            ' at the empty check.
            Select Case True
                Case MenuDelete.Tag.GetType Is GetType(Report)
                    Dim oReport As Report = CType(MenuDelete.Tag, Report)
                Case MenuDelete.Tag.GetType Is GetType(Connection)
                Case MenuDelete.Tag.GetType Is GetType(Project)
                Case MenuDelete.Tag.GetType Is GetType(Solution)
                    Dim oSolution As Solution = CType(MenuDelete.Tag, Solution)
                    If oSolution Is Nothing Then
                        Exit Sub
                    End If
                    ' The path is built from the dynamic project folder and the item name. For
                    ' example, ItemLocation D:\Dyn with ItemName Sales gives
                    ' D:\Dyn\Sales.dyndoc-cfg, and the folder is D:\Dyn.
                    strFile = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation & "\" & oSolution.ItemName & ".dyndoc-cfg"
                    strFolder = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
                Case MenuDelete.Tag.GetType Is GetType(QueryDashBoard)
                    Dim oDashBoard As QueryDashBoard = CType(MenuDelete.Tag, QueryDashBoard)
                    If oDashBoard Is Nothing Then
                        Exit Sub
                    End If
                    ' This follows the same pattern, using the dashboard directory and the
                    ' .dashboard-cfg extension.
                    strFile = FormMain.MainForm.SolutionClient.DashBoardDirectory & "\" & oDashBoard.ItemName & ".dashboard-cfg"
                    strFolder = FormMain.MainForm.SolutionClient.DashBoardDirectory
                Case MenuDelete.Tag.GetType Is GetType(StaticReport)
                    Dim oStaticReport As StaticReport = CType(MenuDelete.Tag, StaticReport)
                    If oStaticReport Is Nothing Then
                        Exit Sub
                    End If
                    ' This follows the same pattern, using the static report directory and the
                    ' .sreport-cfg extension.
                    strFile = FormMain.MainForm.SolutionClient.StaticReportDirectory & "\" & oStaticReport.ItemName & ".sreport-cfg"
                    strFolder = FormMain.MainForm.SolutionClient.StaticReportDirectory
                Case MenuDelete.Tag.GetType Is GetType(CPExistingFile)
                    Dim oExistingFile As CPExistingFile = CType(MenuDelete.Tag, CPExistingFile)
                    If oExistingFile Is Nothing Then
                        Exit Sub
                    End If
                    ' File-backed items carry their own full path, and the folder is taken from
                    ' the directory of their FileInfo.
                    strFile = oExistingFile.ItemFile
                    strFolder = oExistingFile.FileInfo.DirectoryName
                Case MenuDelete.Tag.GetType Is GetType(CPRepositoryFile)
                    Dim oRepositoryFile As CPRepositoryFile = CType(MenuDelete.Tag, CPRepositoryFile)
                    If oRepositoryFile Is Nothing Then
                        Exit Sub
                    End If
                    strFile = oRepositoryFile.ItemFile
                    strFolder = oRepositoryFile.FileInfo.DirectoryName
                Case MenuDelete.Tag.GetType Is GetType(LocalRepositoryFile)
                    Dim oLocalFile As LocalRepositoryFile = CType(MenuDelete.Tag, LocalRepositoryFile)
                    If oLocalFile Is Nothing Then
                        Exit Sub
                    End If
                    ' Local repository and catalog files use their display path and display
                    ' location as given.
                    strFile = oLocalFile.DisplayFile
                    strFolder = oLocalFile.DisplayLocation
                Case MenuDelete.Tag.GetType Is GetType(CPCatalogFile)
                    Dim oCatalogFile As CPCatalogFile = CType(MenuDelete.Tag, CPCatalogFile)
                    If oCatalogFile Is Nothing Then
                        Exit Sub
                    End If
                    strFile = oCatalogFile.DisplayFile
                    strFolder = oCatalogFile.DisplayLocation
                ' Node items take a different route. After a Yes in QuestionDelete, the node's
                ' whole SuperLevel is removed from MainPanel, the form repaints and the start page
                ' is saved. No path is set, so the handler then exits at the empty check.
                Case MenuDelete.Tag.GetType Is GetType(SuperNode)
                    Dim oNode As SuperNode = CType(MenuDelete.Tag, SuperNode)
                    Dim oResult As DialogResult = QuestionDelete(oNode.Caption)
                    If oResult = DialogResult.Yes Then
                        If Not oNode.SuperLevel Is Nothing Then
                            MainPanel.SuperLevels.Remove(oNode.SuperLevel)
                            Me.Refresh()
                            mvarStartPage.SaveReport(True)
                        End If
                    End If
                ' The prompt shows the unknown object's display name, but the node removed is
                ' mvarSelectedNode, taken out of its own level's SuperNodes before saving.
                Case MenuDelete.Tag.GetType Is GetType(CPUnknownObject)
                    Dim oUnknown As CPUnknownObject = CType(MenuDelete.Tag, CPUnknownObject)
                    Dim oResult As DialogResult = QuestionDelete(oUnknown.DisplayName)
                    If oResult = DialogResult.Yes Then
                        If Not mvarSelectedNode Is Nothing Then
                            mvarSelectedNode.SuperLevel.SuperNodes.Remove(mvarSelectedNode)
                            Me.Refresh()
                            mvarStartPage.SaveReport(True)
                        End If
                    End If
                ' A plain string tag depends on mvarSelectedNode and returns at once when no node
                ' is selected.
                Case MenuDelete.Tag.GetType Is GetType(String)
                    If mvarSelectedNode Is Nothing Then
                        Exit Sub
                    End If
                    Dim oResult As DialogResult = QuestionDelete(mvarSelectedNode.Caption)
                    If oResult = DialogResult.Yes Then
                        If Not mvarSelectedNode Is Nothing Then
                            mvarSelectedNode.SuperLevel.SuperNodes.Remove(mvarSelectedNode)
                            Me.Refresh()
                            mvarStartPage.SaveReport(True)
                        End If
                    End If
            End Select

            ' Reaching here with an empty path means the matched case set none, so there is
            ' nothing to open.
            If String.IsNullOrEmpty(strFile) Then
                Exit Sub
            End If

            Try
                Dim strApplication As String = ""
                ' The configured program path is trimmed, so a value of only spaces counts as not
                ' configured and shows the warning instead of launching anything.
                strApplication = FormMain.MainForm.CPConfiguration.Designer.SX4.Trim()
                If String.IsNullOrEmpty(strApplication) Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z00128_APP_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' The file path is wrapped in double quotes so that a path with spaces reaches the
                ' program as a single argument, for example "D:\My Files\Sales.dyndoc-cfg".
                Process.Start(strApplication, """" & strFile & """")
            Catch ex As Exception
                ' Any exception from starting the program, such as a missing executable, is shown
                ' with its message after a blank line, and the handler then ends normally.
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP_ERR & "." & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs when Browse is clicked. It resolves the item the same way Open With does but opens the
    ''' containing folder rather than the file.
    ''' </summary>
    Private Sub OnMenuBrowse(ByVal sender As Object, ByVal e As EventArgs) Handles MenuBrowse.Click
        Dim strFile As String, strFolder As String
        Dim blnReadOnly As Boolean
        Dim strDefault As String
        Dim oErrorInfo As VirtualErrorInfoBase = Nothing
        Dim strControlPanel As String = FormMain.MainForm.CPConfiguration.ControlPanel
        strDefault = "False"
        blnReadOnly = False
        ' This is the same read-only gate as in Open With: a master licence warns and continues,
        ' and all other users are stopped.
        blnReadOnly = IsControlPanelReadOnly(strControlPanel, oErrorInfo, strDefault)

        If blnReadOnly Then
            If FormMain.MainForm.IsMasterLicence Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If

        strFile = ""
        strFolder = ""

        If MenuOpenWith.Tag Is Nothing Then
        Else
            ' This is the same exact-type switch as in OnMenuOpenWith, so any change to how paths
            ' are resolved has to be made in both handlers. Only strFolder is used after it.
            Select Case True
                Case MenuDelete.Tag.GetType Is GetType(Report)
                    Dim oReport As Report = CType(MenuDelete.Tag, Report)
                Case MenuDelete.Tag.GetType Is GetType(Connection)
                Case MenuDelete.Tag.GetType Is GetType(Project)
                Case MenuDelete.Tag.GetType Is GetType(Solution)
                    Dim oSolution As Solution = CType(MenuDelete.Tag, Solution)
                    If oSolution Is Nothing Then
                        Exit Sub
                    End If
                    strFile = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation & "\" & oSolution.ItemName & ".dyndoc-cfg"
                    strFolder = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
                Case MenuDelete.Tag.GetType Is GetType(QueryDashBoard)
                    Dim oDashBoard As QueryDashBoard = CType(MenuDelete.Tag, QueryDashBoard)
                    If oDashBoard Is Nothing Then
                        Exit Sub
                    End If
                    strFile = FormMain.MainForm.SolutionClient.DashBoardDirectory & "\" & oDashBoard.ItemName & ".dashboard-cfg"
                    strFolder = FormMain.MainForm.SolutionClient.DashBoardDirectory
                Case MenuDelete.Tag.GetType Is GetType(StaticReport)
                    Dim oStaticReport As StaticReport = CType(MenuDelete.Tag, StaticReport)
                    If oStaticReport Is Nothing Then
                        Exit Sub
                    End If
                    strFile = FormMain.MainForm.SolutionClient.StaticReportDirectory & "\" & oStaticReport.ItemName & ".sreport-cfg"
                    strFolder = FormMain.MainForm.SolutionClient.StaticReportDirectory
                Case MenuDelete.Tag.GetType Is GetType(CPExistingFile)
                    Dim oExistingFile As CPExistingFile = CType(MenuDelete.Tag, CPExistingFile)
                    If oExistingFile Is Nothing Then
                        Exit Sub
                    End If
                    strFile = oExistingFile.ItemFile
                    strFolder = oExistingFile.FileInfo.DirectoryName
                Case MenuDelete.Tag.GetType Is GetType(CPRepositoryFile)
                    Dim oRepositoryFile As CPRepositoryFile = CType(MenuDelete.Tag, CPRepositoryFile)
                    If oRepositoryFile Is Nothing Then
                        Exit Sub
                    End If
                    strFile = oRepositoryFile.ItemFile
                    strFolder = oRepositoryFile.FileInfo.DirectoryName
                Case MenuDelete.Tag.GetType Is GetType(LocalRepositoryFile)
                    Dim oLocalFile As LocalRepositoryFile = CType(MenuDelete.Tag, LocalRepositoryFile)
                    If oLocalFile Is Nothing Then
                        Exit Sub
                    End If
                    strFile = oLocalFile.DisplayFile
                    strFolder = oLocalFile.DisplayLocation
                Case MenuDelete.Tag.GetType Is GetType(CPCatalogFile)
                    Dim oCatalogFile As CPCatalogFile = CType(MenuDelete.Tag, CPCatalogFile)
                    If oCatalogFile Is Nothing Then
                        Exit Sub
                    End If
                    strFile = oCatalogFile.DisplayFile
                    strFolder = oCatalogFile.DisplayLocation
                Case MenuDelete.Tag.GetType Is GetType(SuperNode)
                    Dim oNode As SuperNode = CType(MenuDelete.Tag, SuperNode)
                    Dim oResult As DialogResult = QuestionDelete(oNode.Caption)
                    If oResult = DialogResult.Yes Then
                        If Not oNode.SuperLevel Is Nothing Then
                            MainPanel.SuperLevels.Remove(oNode.SuperLevel)
                            Me.Refresh()
                            mvarStartPage.SaveReport(True)
                        End If
                    End If
                Case MenuDelete.Tag.GetType Is GetType(CPUnknownObject)
                    Dim oUnknown As CPUnknownObject = CType(MenuDelete.Tag, CPUnknownObject)
                    Dim oResult As DialogResult = QuestionDelete(oUnknown.DisplayName)
                    If oResult = DialogResult.Yes Then
                        If Not mvarSelectedNode Is Nothing Then
                            mvarSelectedNode.SuperLevel.SuperNodes.Remove(mvarSelectedNode)
                            Me.Refresh()
                            mvarStartPage.SaveReport(True)
                        End If
                    End If
                Case MenuDelete.Tag.GetType Is GetType(String)
                    If mvarSelectedNode Is Nothing Then
                        Exit Sub
                    End If
                    Dim oResult As DialogResult = QuestionDelete(mvarSelectedNode.Caption)
                    If oResult = DialogResult.Yes Then
                        If Not mvarSelectedNode Is Nothing Then
                            mvarSelectedNode.SuperLevel.SuperNodes.Remove(mvarSelectedNode)
                            Me.Refresh()
                            mvarStartPage.SaveReport(True)
                        End If
                    End If
            End Select

            ' Report, Connection and Project, and the node, unknown-object and string cases, leave
            ' strFolder empty and end here.
            If String.IsNullOrEmpty(strFolder) Then
                Exit Sub
            End If

            Try
                Dim strApplication As String = ""
                strApplication = FormMain.MainForm.CPConfiguration.Designer.SX4.Trim()
                ' The folder path, wrapped in double quotes, is passed to Process.Start as the
                ' only argument, so the operating system chooses what opens it.
                Process.Start("""" & strFolder & """")
            Catch ex As Exception
                ' A failure to open the folder shows the same error text as Open With, followed by
                ' the exception message.
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP_ERR & "." & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
