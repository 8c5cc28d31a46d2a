' Button handlers for a two-page dialog that moves query items, dashboards, dynamic documents,
' static reports, file trees and a server-side connection list from one server, database and cube
' to another. The user first fills the find and replace boxes, either by typing or through a
' DialogPopupSelectConnection popup opened under the pressed button. Scan checks that each find
' value has a matching replace value and the other way round, then switches to the second page and
' fills the candidate lists. OK walks every checked category with the Find and Replace values,
' sets mvarDialogOk and hides the form. Cancel only clears the flag and hides, so the caller reads
' mvarDialogOk after the form is hidden.
Imports My.Resources
Imports GarroTix.Common.Tooltips
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Repositories
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.StaticReports
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DynamicDocuments
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.MDXEditorControl
Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " clickButton "

    ''' <summary>
    ''' Each item category below runs in its own Try, so a failure in one category does not stop the
    ''' later ones. Each error is shown in a message before the next category is tried.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        'Close Connection
        Dim myItem As ListViewItem

        ' In the workspace pass all three item kinds get empty strings in place of the find
        ' values. For a QueryDesigner or QueryEditor, the owning Solution is captured before the
        ' item is changed and is then switched itself. A QueryDashBoardPanel leaves mySolution as
        ' Nothing.
        Try
            If CheckBoxWorkspace.Checked AndAlso ListViewWorkspaces.Items.Count > 0 Then
                For Each myItem In ListViewWorkspaces.Items
                    If myItem.Checked AndAlso Not myItem.Tag Is Nothing Then
                        Dim mySolution As Solution
                        mySolution = Nothing

                        ' Select Case True runs the first Case whose test is true. Because each
                        ' test compares exact types with GetType, a subclass of these types
                        ' matches no Case, and the item is skipped.
                        Select Case True
                            Case myItem.Tag.GetType Is GetType(QueryDesigner)
                                Dim me2 As QueryDesigner = CType(myItem.Tag, QueryDesigner)
                                mySolution = me2.Solution
                                me2.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, "", "", "")
                            Case myItem.Tag.GetType Is GetType(QueryEditor)
                                Dim me2 As QueryEditor = CType(myItem.Tag, QueryEditor)
                                mySolution = me2.Solution
                                me2.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, "", "", "")
                            Case myItem.Tag.GetType Is GetType(QueryDashBoardPanel)
                                Dim me2 As QueryDashBoardPanel = CType(myItem.Tag, QueryDashBoardPanel)
                                me2.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, "", "", "")
                                'Connection ist gar nicht dabei 
                        End Select
                        ' Only designers and editors reach this call. Their solution is switched
                        ' after the item, with the replace values only.
                        If Not mySolution Is Nothing Then
                            mySolution.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube)
                        End If


                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' Unlike the workspace pass, dashboard panels receive the find values as well as the
            ' replace values.
            If CheckBoxDashboard.Checked AndAlso ListViewDashboards.Items.Count > 0 Then
                For Each myItem In ListViewDashboards.Items
                    If myItem.Checked AndAlso Not myItem.Tag Is Nothing Then
                        If myItem.Tag.GetType Is GetType(QueryDashBoardPanel) Then
                            Dim d As QueryDashBoardPanel = CType(myItem.Tag, QueryDashBoardPanel)
                            d.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, FindServer, FindDatabase, FindCube)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            If CheckBoxDynamicDocuments.Checked AndAlso ListViewDynamicDocuments.Items.Count > 0 Then
                For Each myItem In ListViewDynamicDocuments.Items
                    If myItem.Checked AndAlso Not myItem.Tag Is Nothing Then
                        ' These locals are declared inside the loop and reset for each checked
                        ' item. A panel entry therefore never carries over the solution, name or
                        ' XML of an earlier editor.
                        Dim myDynamicDocument As QueryDynamicDocument = Nothing
                        Dim mySolution As Solution = Nothing
                        Dim myItemName As String = String.Empty
                        Dim myInnerXml As String = String.Empty

                        Select Case True
                            Case myItem.Tag.GetType Is GetType(QueryEditor)
                                Dim me2 As QueryEditor = CType(myItem.Tag, QueryEditor)
                                mySolution = me2.Solution
                                myItemName = me2.ItemName
                                ' GetInnerXML is read after ChangeConnection. The dynamic document
                                ' therefore receives the editor's content as it is after the
                                ' change.
                                me2.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, FindServer, FindDatabase, FindCube)
                                myInnerXml = me2.GetInnerXML
                            Case myItem.Tag.GetType Is GetType(QueryDashBoardPanel)
                                Dim me2 As QueryDashBoardPanel = CType(myItem.Tag, QueryDashBoardPanel)
                                me2.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, FindServer, FindDatabase, FindCube)
                        End Select
                        ' Only the QueryEditor case sets mySolution, so a dashboard panel in this
                        ' list changes only itself and no document is looked up. The document is
                        ' found by the solution's ItemName, and a Nothing result skips the update.
                        If Not mySolution Is Nothing Then
                            myDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(mySolution.ItemName)
                            If Not myDynamicDocument Is Nothing Then
                                myDynamicDocument.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube, myItemName, myInnerXml)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
      
        Try
            If CheckBoxStaticReports.Checked Then
                If ListViewStaticReports.Items.Count > 0 Then
                    For Each myItem In ListViewStaticReports.Items
                        ' AndAlso short-circuits, so GetType is only called on a Tag already known
                        ' not to be Nothing. Tags of any other type are skipped silently.
                        If myItem.Checked AndAlso Not myItem.Tag Is Nothing AndAlso myItem.Tag.GetType Is GetType(QueryStaticReportPanel) Then
                            Dim d As QueryStaticReportPanel = CType(myItem.Tag, QueryStaticReportPanel)
                            d.ChangeConnection(ReplaceServer, ReplaceDatabase, ReplaceCube)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' GetNodeCount(False) counts root nodes only, so the pass runs when the tree holds at
            ' least one root. ChangeLocalFiles receives Nothing as its node argument.
            If CheckBoxLocalFiles.Checked AndAlso TreeViewLocal.GetNodeCount(False) <> 0 Then
                ChangeLocalFiles(Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' Same root-node test as for local files, applied to the folders the user added
            ' through the folder browser.
            If CheckBoxSelectedFolders.Checked AndAlso TreeViewSelected.GetNodeCount(False) <> 0 Then
                ChangeSelectedlFiles(Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' Same root-node test, applied to the ABC analysis tree.
            If CheckBoxABCAnalysis.Checked AndAlso TreeViewABC.GetNodeCount(False) <> 0 Then
                ChangeABCAnalysisFiles(Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' This call takes the find values first and the replace values second, the reverse of
            ' the item calls above. A True result only shows the restart notice, and nothing else
            ' in the dialog changes.
            If CheckBoxUserdefined.Checked AndAlso Not FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then
                Dim myChangeToGo As Boolean
                myChangeToGo = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.ChangeConnection(FindServer, FindDatabase, FindCube, ReplaceServer, ReplaceDatabase, ReplaceCube)
                If myChangeToGo Then
                    MessageBox.Show(CubePlayerLocalization.Z00052_RESTART_APPLICATION, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Reached after every category, even when some of them showed an error. The dialog
        ' therefore reports OK whenever this button was pressed.
        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hides instead of closing, so the form and its lists stay available to the caller, which
    ''' reads the flag.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        'Hilfe zeigen
        Try
            ' Any exception from the help call is ignored, and the dialog stays open unchanged.
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CubePlayerViewerSettings, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Change Connection "

    Private Sub ButtonFindConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFindConnection.Click
        'Select Connections
        Dim myOffset As Integer = 0

        ' If reading PanelAreaRect fails, the offset stays 0 and the popup opens that much higher.
        Try
            myOffset = tabMain.PanelAreaRect.Top
        Catch ex As Exception
        End Try
        ' Example: group box Left 10, button Left 5, tabMain.Top 20, offset 25, group box Top 30
        ' and button Bottom 40 give the client point (15, 115). PointToScreen turns it into screen
        ' coordinates, so with Manual start position the popup's top-left corner sits at the
        ' button's bottom-left.
        Dim myPosition As Point = PointToScreen(New Point(GroupBoxFind.Left + ButtonFindConnection.Left, tabMain.Top + myOffset + GroupBoxFind.Top + ButtonFindConnection.Bottom))
        Dim myDialog As DialogPopupSelectConnection
        Dim myConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection = Nothing

        myDialog = New DialogPopupSelectConnection
        myDialog.StartPosition = FormStartPosition.Manual
        myDialog.Location = myPosition
        ' Called before ShowDialog, while the popup is not yet shown.
        myDialog.InitailiseConnectionsState()
        myDialog.ShowDialog()

        ' The connection is read before Dispose. A cancelled popup leaves myConnection as Nothing,
        ' and the text boxes stay unchanged.
        If myDialog.DialogOk Then
            myConnection = myDialog.Connection
        End If

        ' Dispose runs before the text boxes are written, so only the captured Connection object
        ' is used afterwards.
        myDialog.Dispose()
        myDialog = Nothing

        If myConnection Is Nothing Then Return

        ' Server, database and cube are all overwritten together, so the find boxes always
        ' describe one connection after a pick.
        TextBoxFindServer.Text = myConnection.ServerName
        TextBoxFindDatabase.Text = myConnection.DatabaseName
        TextBoxFindCube.Text = myConnection.CubeName
    End Sub

    ''' <summary>
    ''' Same flow as the find button, but the popup opens under the replace button and fills the
    ''' replace text boxes. A cancelled popup again leaves the boxes unchanged.
    ''' </summary>
    Private Sub ButtonReplaceConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReplaceConnection.Click
        'Select Connections
        Dim myOffset As Integer = 0

        Try
            myOffset = tabMain.PanelAreaRect.Top
        Catch ex As Exception
        End Try
        Dim myPosition As Point = PointToScreen(New Point(GroupBoxReplace.Left + ButtonReplaceConnection.Left, tabMain.Top + myOffset + GroupBoxReplace.Top + ButtonReplaceConnection.Bottom))
        Dim myDialog As DialogPopupSelectConnection
        Dim myConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection = Nothing

        myDialog = New DialogPopupSelectConnection
        myDialog.StartPosition = FormStartPosition.Manual
        myDialog.Location = myPosition
        myDialog.InitailiseConnectionsState()
        myDialog.ShowDialog()

        If myDialog.DialogOk Then
            myConnection = myDialog.Connection
        End If

        myDialog.Dispose()
        myDialog = Nothing

        If myConnection Is Nothing Then Return

        TextBoxReplaceServer.Text = myConnection.ServerName
        TextBoxReplaceDatabase.Text = myConnection.DatabaseName
        TextBoxReplaceCube.Text = myConnection.CubeName
    End Sub

#End Region

#Region " scan files "

    ''' <summary>
    ''' For each of server, database and cube, the find and replace values must be either both empty
    ''' or both filled; Trim makes a value of only spaces count as empty. The first mismatch shows a
    ''' warning and returns before the page changes or any list is filled. Example: find server "A"
    ''' with an empty replace server stops at the first check. All six empty passes every check.
    ''' </summary>
    Private Sub ButtonScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonScan.Click
        'Scan -> Kontrolle der Vorgabewerte
        If TextBoxFindServer.Text.Trim.Length > 0 Then
            If TextBoxReplaceServer.Text.Trim.Length <= 0 Then
                MessageBox.Show("Enter the replace server name", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If
        If TextBoxReplaceServer.Text.Trim.Length > 0 Then
            If TextBoxFindServer.Text.Trim.Length <= 0 Then
                MessageBox.Show("Enter the find server name", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If
        If TextBoxFindDatabase.Text.Trim.Length > 0 Then
            If TextBoxReplaceDatabase.Text.Trim.Length <= 0 Then
                MessageBox.Show("Enter the replace database name", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If
        If TextBoxReplaceDatabase.Text.Trim.Length > 0 Then
            If TextBoxFindDatabase.Text.Trim.Length <= 0 Then
                MessageBox.Show("Enter the find database name", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If
        If TextBoxFindCube.Text.Trim.Length > 0 Then
            If TextBoxReplaceCube.Text.Trim.Length <= 0 Then
                MessageBox.Show("Enter the replace cube name", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If
        If TextBoxReplaceCube.Text.Trim.Length > 0 Then
            If TextBoxFindCube.Text.Trim.Length <= 0 Then
                MessageBox.Show("Enter the find cube name", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        'Scan file information
        tabMain.SelectedPageIndex = 1

        'fill available workspaces
        FillWorkspaces()

        'fill available dashboards
        FillDashboards()

        'fill available dynamicdocument documents
        FillDynamicDocuments()

        'fill available static reports
        FillStaticReports()

        'fill available local repositories 
        AddLocalRepositories()

        'fill available abcAnalysis repositories 
        FillABCAnalysis()

    End Sub

    ''' <summary>
    ''' Returns to the first page without clearing the filled lists or the find and replace boxes.
    ''' </summary>
    Private Sub ButtonBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click
        tabMain.SelectedPageIndex = 0
    End Sub

#End Region

#Region " treeview selected folder admin "

    ''' <summary>
    ''' Adds one root node for the chosen folder to TreeViewSelected, holding its files and, when
    ''' the subfolder box is checked, its whole subfolder tree. Choosing the same folder twice adds
    ''' a second root with the same content.
    ''' </summary>
    Private Sub OnButtonSelectFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectFolder.Click
        Dim myFolderToUse As String = ""
        Dim myBrowserFolder As New FolderBrowserDialog
        myBrowserFolder.Description = "Select the location to include."
        If myBrowserFolder.ShowDialog() = DialogResult.OK Then
            myFolderToUse = myBrowserFolder.SelectedPath
        End If
        myBrowserFolder.Dispose()
        ' An empty path means the browser was cancelled, or it returned no selection.
        If myFolderToUse = "" Then Return
        ' The shared image list is assigned only when the tree has none, so image indexes 0 and 1
        ' used for the nodes refer to its images.
        If TreeViewSelected.ImageList Is Nothing Then
            TreeViewSelected.ImageList = FormMain.MainForm.ImageList16
        End If

        Try
            Dim myLocalDirectory As New DirectoryInfo(myFolderToUse)
            ' If the folder does not exist, nothing is added. The root node is added only after
            ' its children are built, and any exception here is ignored without a message.
            If myLocalDirectory.Exists Then
                Dim myDriveNode As New TreeNode(myFolderToUse)
                myDriveNode.ImageIndex = 0
                AddSelectedFiles(myFolderToUse, myDriveNode)
                If CheckBoxIncludeSubDirectories.Checked Then
                    AddSelectedFolders(myFolderToUse, myDriveNode)
                End If
                TreeViewSelected.Nodes.Add(myDriveNode)
                myDriveNode.ExpandAll()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub FillSelectedFolder(ByRef MyLocation As String)
        'Fill Folder for Files
    End Sub

    ''' <summary>
    ''' Mirrors the directory tree under MyLocation recursively: each subfolder gets a node with
    ''' image 0 and selected image 1, filled first with its own subfolders, then with its files. The
    ''' recursion goes as deep as the folders do.
    ''' </summary>
    Private Sub AddSelectedFolders(ByVal MyLocation As String, ByVal MyParentNode As TreeNode)
        Try
            ' An empty location adds nothing. An exception, such as denied access, is swallowed
            ' and ends only this call's remaining loop; sibling nodes already added stay in place.
            If Not MyLocation.Equals(String.Empty) Then
                Dim myLocalDirectory As New DirectoryInfo(MyLocation)
                If myLocalDirectory.Exists Then
                    Dim myFolders As DirectoryInfo() = myLocalDirectory.GetDirectories
                    If Not myFolders Is Nothing Then
                        If myFolders.Length > 0 Then
                            Dim myIdx As Integer
                            ' The bounds come from the array itself, which for GetDirectories runs
                            ' from 0 to Length - 1.
                            For myIdx = myFolders.GetLowerBound(0) To myFolders.GetUpperBound(0)
                                'Lokal
                                Dim myLocalFolderNode As New TreeNode(myFolders(myIdx).Name, 0, 1)
                                ' The node is attached before recursing, so a failure deeper down
                                ' still keeps this folder's node, with whatever children were
                                ' added before it.
                                MyParentNode.Nodes.Add(myLocalFolderNode)
                                AddSelectedFolders(myFolders(myIdx).FullName, myLocalFolderNode)
                                AddSelectedFiles(myFolders(myIdx).FullName, myLocalFolderNode)
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region


End Class
End Namespace
