' Every command here acts on mvarSelectedNode and on mvarStartPage. Commands that change the panel
' first pass CanChangePanel, then write the changed section through SaveNodeSection or SaveReport.
' Style copy and paste move a node's look as the string from BuildString, kept in mvarCopyStyle.
' Object copy and paste keep the node's Tag in mvarCopyObject and hand it back through
' InvokeNodePropertyChanged. The F2, F5 and Delete keys run the same handlers as the menus, so
' both paths behave alike.
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.ReportingServices.ObjectModel

' The start page's node commands (the popup menu of InvokeNodeMouseUp), its style menus and keys.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage

    ''' <summary>The object the node command Copy took, which Paste adds beside another node.</summary>
    Private mvarCopyObject As Object

    ''' <summary>
    ''' As the other commands of the panel: a read-only panel only warns a master licence, and
    ''' stops everyone else.
    ''' </summary>
    Private Function CanChangePanel() As Boolean
        ' A read-only panel under a master licence only shows the warning and falls through to
        ' True. Without that licence, the read-only notice is shown and the change is refused.
        If IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False") Then
            If FormMain.MainForm.IsMasterLicence Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>Saves the section (connections, workspaces or reports) that holds MyNode.</summary>
    Private Sub SaveNodeSection(ByVal MyNode As SuperNode)
        ' The form is repainted before the section is written, so the node's change is already on
        ' screen.
        Me.Refresh()
        ' A missing node, or a node without a level, is saved as the reports section. So is any
        ' level type other than Connection and Workspace.
        Select Case If(MyNode Is Nothing OrElse MyNode.SuperLevel Is Nothing, SuperLevelTypeEnum.Report, MyNode.SuperLevel.LevelType)
            Case SuperLevelTypeEnum.Connection
                mvarStartPage.SaveConnection(True)
            Case SuperLevelTypeEnum.Workspace
                mvarStartPage.SaveWorkspace(True)
            Case Else
                mvarStartPage.SaveReport(True)
        End Select
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                Try
                    ' Help errors are ignored, so a key press never ends in an error message.
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpContents(Me.Handle, FormMain.MainForm.SelectedLanguage)
                Catch ex As Exception
                End Try
            Case Keys.F2
                ' F2 and F5 call the menu handlers with Me as sender. Those handlers act on
                ' mvarSelectedNode and do not look at the sender.
                MenuRename_Click(Me, EventArgs.Empty)
            Case Keys.F5
                MenuExecuteItem_Click(Me, EventArgs.Empty)
            Case Keys.Delete
                If mvarSelectedNode Is Nothing Then Exit Sub
                ' MenuDelete_Click decides by MenuDelete.Tag, so the key sets it as the popup menu
                ' would. A node whose Tag is Nothing is passed as the node itself. That sends it
                ' to the SuperNode case, which removes the node's whole level when the level can
                ' be deleted.
                MenuDelete.Tag = If(mvarSelectedNode.Tag, CObj(mvarSelectedNode))
                MenuDelete_Click(Me, EventArgs.Empty)
        End Select
    End Sub

#Region " Styles "

    ''' <summary>
    ''' Each of the first six colours is reached from both the panel's style menu and the node's
    ''' options menu. Either way, the whole panel's style changes.
    ''' </summary>
    Private Sub MenuCPStyleBlue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleBlue.Click, MenuOptionsBlue.Click
        If CanChangePanel() Then mvarStartPage.SetAsBlue()
    End Sub

    Private Sub MenuCPStyleGreen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleGreen.Click, MenuOptionsGreen.Click
        If CanChangePanel() Then mvarStartPage.SetAsGreen()
    End Sub

    Private Sub MenuCPStyleGrey_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleGrey.Click, MenuOptionsGrey.Click
        If CanChangePanel() Then mvarStartPage.SetAsGrey()
    End Sub

    Private Sub MenuCPStyleRed_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleRed.Click, MenuOptionsRed.Click
        If CanChangePanel() Then mvarStartPage.SetAsRed()
    End Sub

    Private Sub MenuCPStyleViolet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleViolet.Click, MenuOptionsViolet.Click
        If CanChangePanel() Then mvarStartPage.SetAsViolet()
    End Sub

    Private Sub MenuCPStyleWhite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleWhite.Click, MenuOptionsWhite.Click
        If CanChangePanel() Then mvarStartPage.SetAsWhite()
    End Sub

    ''' <summary>
    ''' The last four colours are offered only in the panel's style menu.
    ''' </summary>
    Private Sub MenuCPStyleBrown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleBrown.Click
        If CanChangePanel() Then mvarStartPage.SetAsBrown()
    End Sub

    Private Sub MenuCPStyleOliveGreen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleOliveGreen.Click
        If CanChangePanel() Then mvarStartPage.SetAsOliveGreen()
    End Sub

    Private Sub MenuCPStyleSilver_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleSilver.Click
        If CanChangePanel() Then mvarStartPage.SetAsSilver()
    End Sub

    Private Sub MenuCPStyleYellow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleYellow.Click
        If CanChangePanel() Then mvarStartPage.SetAsYellow()
    End Sub

    ''' <summary>
    ''' More styles of the panel: the main form's control panel options (the default style).
    ''' </summary>
    Private Sub MenuCPStyleMore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCPStyleMore.Click
        ' The same sender and arguments go on to the main form's control panel options.
        If CanChangePanel() Then FormMain.MainForm.OnMenuConfigControlPanel(sender, e)
    End Sub

    ''' <summary>
    ''' More options of one node: its font, colours and gradient, chosen in the node option dialog.
    ''' </summary>
    Private Sub MenuOptionsMore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuOptionsMore.Click
        ' The selection is checked first, so a read-only warning appears only when there is a node
        ' to change.
        If mvarSelectedNode Is Nothing OrElse Not CanChangePanel() Then Exit Sub
        Dim MyDialog As New DialogSuperNodeOption(mvarSelectedNode)
        ' A colour box shows an unset colour as its own background, and the gradient list shows no
        ' None: only what is chosen anew is taken back, so what is unchanged stays as it was.
        Dim MyShown() As Color = {MyDialog.TextBoxBackColor1.BackColor, MyDialog.TextBoxBackColor2.BackColor, MyDialog.TextBoxForeColor.BackColor, MyDialog.TextBoxBorderColor.BackColor}
        ' The gradient is taken before the dialog opens, so it can be compared once the dialog
        ' closes.
        Dim MyGradient As SuperLinearGradientMode = MyDialog.Gradient
        MyDialog.ShowDialog(Me)
        If MyDialog.DialogOk Then
            ' The font is always taken back, unlike the colours and the gradient.
            mvarSelectedNode.Font = MyDialog.TextBoxFont.Font
            ' If a box showed White before the dialog and still shows White, BackColor1 is not
            ' written, so a colour the node never had stays unset.
            If MyDialog.TextBoxBackColor1.BackColor <> MyShown(0) Then mvarSelectedNode.BackColor1 = MyDialog.TextBoxBackColor1.BackColor
            If MyDialog.TextBoxBackColor2.BackColor <> MyShown(1) Then mvarSelectedNode.BackColor2 = MyDialog.TextBoxBackColor2.BackColor
            If MyDialog.TextBoxForeColor.BackColor <> MyShown(2) Then mvarSelectedNode.ForeColor = MyDialog.TextBoxForeColor.BackColor
            If MyDialog.TextBoxBorderColor.BackColor <> MyShown(3) Then mvarSelectedNode.BorderColor = MyDialog.TextBoxBorderColor.BackColor
            If MyDialog.Gradient <> MyGradient Then mvarSelectedNode.GradientMode = MyDialog.Gradient
            ' The section is written only on OK. A cancelled dialog changes nothing.
            SaveNodeSection(mvarSelectedNode)
        End If
        ' The dialog is released on both OK and cancel.
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Dispose()
    End Sub

    Private Sub MenuCopyStyle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCopyStyle.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        ' Copying changes nothing, so it needs no CanChangePanel check. The string stays until the
        ' next copy and can be pasted onto any number of nodes.
        mvarCopyStyle = mvarSelectedNode.BuildString()
    End Sub

    Private Sub MenuPasteStyle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPasteStyle.Click
        ' An empty mvarCopyStyle means nothing has been copied yet, so paste does nothing.
        If mvarSelectedNode Is Nothing OrElse mvarCopyStyle = "" OrElse Not CanChangePanel() Then Exit Sub
        mvarSelectedNode.ParseString(mvarCopyStyle)
        SaveNodeSection(mvarSelectedNode)
    End Sub

#End Region

#Region " Node commands "

    Private Sub MenuClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuClear.Click
        If Not CanChangePanel() Then Exit Sub
        ' Any answer but Yes leaves the panel as it is.
        If QuestionDelete(mvarStartPage.Caption) <> DialogResult.Yes Then Exit Sub
        mvarStartPage.ClearControlPanel(True)
    End Sub

    ''' <summary>
    ''' A new control panel file: the dialog names it, and the panel starts empty in it.
    ''' </summary>
    Private Sub MenuAddNewControlP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddNewControlP.Click
        Dim MyDialog As New DialogCreateFile()
        MyDialog.ItemLocation = FormMain.MainForm.CPConfiguration.ControlPanelDirectory
        MyDialog.ItemExtension = ".controlPanel-cfg"
        MyDialog.ShowDialog(Me)
        Dim MyFile As String = ""
        ' A cancelled dialog leaves MyFile as "", and the handler exits once the dialog is
        ' released.
        If MyDialog.DialogOk Then MyFile = MyDialog.ItemFile
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Dispose()
        If MyFile = "" Then Exit Sub
        ' The panel is emptied only when the new file was written, so a failed save keeps the
        ' current contents.
        If mvarStartPage.SaveControlPanel(MyFile, True, True) Then mvarStartPage.ClearControlPanel(True)
    End Sub

    Private Sub MenuConnectToWorkspace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuConnectToWorkspace.Click
        ' Only a node holding a connection reaches the workspace explorer. Other nodes do nothing.
        If mvarSelectedNode Is Nothing OrElse Not TypeOf mvarSelectedNode.Tag Is Connection Then Exit Sub
        FormMain.MainForm.DCWorkspaceExplorer.ConnectToWorkspace(CType(mvarSelectedNode.Tag, Connection), True, False)
    End Sub

    Private Sub MenuLoadWorkspace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuLoadWorkspace.Click
        If mvarSelectedNode Is Nothing OrElse mvarSelectedNode.Tag Is Nothing Then Exit Sub
        ' Select Case True runs the first case whose type test holds. Tags other than a project or
        ' a solution do nothing.
        Select Case True
            Case TypeOf mvarSelectedNode.Tag Is Project
                FormMain.MainForm.DCProjectExplorer.ProjectExplorerControl.LoadItemInWorkspace(CType(mvarSelectedNode.Tag, Project))
            Case TypeOf mvarSelectedNode.Tag Is Solution
                FormMain.MainForm.DCProjectExplorer.ProjectExplorerControl.LoadItemInWorkspace(CType(mvarSelectedNode.Tag, Solution))
        End Select
    End Sub

    ''' <summary>
    ''' Runs the node's report, document, dashboard or file as its own explorer runs it.
    ''' </summary>
    Private Sub MenuExecuteItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExecuteItem.Click
        If mvarSelectedNode Is Nothing OrElse mvarSelectedNode.Tag Is Nothing Then Exit Sub
        Dim MyItem As Object = mvarSelectedNode.Tag
        ' The first matching type wins, so this order decides for an object that matches more than
        ' one test. A project or connection goes to the handlers above, which check the selected
        ' node again.
        Select Case True
            Case TypeOf MyItem Is Solution
                FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.ExecuteItem(CType(MyItem, Solution))
            Case TypeOf MyItem Is QueryDashBoard
                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.ExecuteItem(CType(MyItem, QueryDashBoard), Nothing)
            Case TypeOf MyItem Is StaticReport
                FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.ExecuteItem(CType(MyItem, StaticReport))
            Case TypeOf MyItem Is Report
                FormMain.MainForm.DCProjectExplorer.RSExplorer.ExecuteEX(CType(MyItem, Report))
            Case TypeOf MyItem Is CPExistingFile
                FormMain.MainForm.ExternalCall(New String() {CType(MyItem, CPExistingFile).ItemFile})
            Case TypeOf MyItem Is CPRepositoryFile
                FormMain.MainForm.ExternalCall(New String() {CType(MyItem, CPRepositoryFile).ItemFile})
            Case TypeOf MyItem Is LocalRepositoryFile
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.OnROExecute(CType(MyItem, LocalRepositoryFile).DisplayFile)
            Case TypeOf MyItem Is CPCatalogFile
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.OnROExecute(CType(MyItem, CPCatalogFile).DisplayFile)
            Case TypeOf MyItem Is Project
                MenuLoadWorkspace_Click(sender, e)
            Case TypeOf MyItem Is Connection
                MenuConnectToWorkspace_Click(sender, e)
        End Select
    End Sub

    ''' <summary>
    ''' Removes the node of MenuDelete's tag: a connection or workspace node, saving its section, a
    ''' deletable report group with its level, any other entry from its group.
    ''' </summary>
    Private Sub MenuDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuDelete.Click
        ' MenuDelete.Tag is filled by the popup menu or by the Delete key. Without it, or without
        ' a selected node, nothing is removed.
        If MenuDelete.Tag Is Nothing OrElse mvarSelectedNode Is Nothing OrElse Not CanChangePanel() Then Exit Sub
        Select Case True
            Case TypeOf MenuDelete.Tag Is Connection OrElse TypeOf MenuDelete.Tag Is Project
                ' The node pressed, not the first of its copies (StartPage.RemoveConnection takes the
                ' first node of an equal connection, for a connection deleted from its explorer).
                If QuestionDelete(mvarSelectedNode.Caption) = DialogResult.Yes Then
                    ' The first node left in the level stands for that level when SaveNodeSection
                    ' picks the section to write.
                    Dim MyLevel As SuperLevel = mvarSelectedNode.SuperLevel
                    MyLevel.SuperNodes.Remove(mvarSelectedNode)
                    SaveNodeSection(MyLevel.SuperNodes(0))
                End If
            Case TypeOf MenuDelete.Tag Is SuperNode
                Dim MyNode As SuperNode = CType(MenuDelete.Tag, SuperNode)
                ' A group that cannot be deleted, or that has no level, is skipped without a
                ' prompt.
                If MyNode.SuperLevel Is Nothing OrElse Not MyNode.SuperLevel.CanBeDeleted Then Exit Sub
                If QuestionDelete(MyNode.Caption) = DialogResult.Yes Then
                    ' The whole level leaves the main panel, and the reports section is written
                    ' whatever the level was.
                    MainPanel.SuperLevels.Remove(MyNode.SuperLevel)
                    Me.Refresh()
                    mvarStartPage.SaveReport(True)
                End If
            Case Else
                ' Any other entry is removed from its own level, and the reports section is
                ' written.
                If mvarSelectedNode.SuperLevel Is Nothing Then Exit Sub
                If QuestionDelete(mvarSelectedNode.Caption) = DialogResult.Yes Then
                    mvarSelectedNode.SuperLevel.SuperNodes.Remove(mvarSelectedNode)
                    Me.Refresh()
                    mvarStartPage.SaveReport(True)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A connection, workspace or document node shows its object's name (the panel's saves set the
    ''' caption from it), so that object itself is renamed; a group or unknown node, its caption.
    ''' </summary>
    Private Sub MenuRename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRename.Click
        If mvarSelectedNode Is Nothing OrElse mvarSelectedNode.SuperLevel Is Nothing OrElse Not CanChangePanel() Then Exit Sub
        ' MyNames holds the captions of the other nodes in the same level, leaving out the node's
        ' own, for the dialog to weigh the new name against.
        Dim MyNames As New List(Of String)
        For Each MyNode As SuperNode In mvarSelectedNode.SuperLevel.SuperNodes
            If MyNode IsNot mvarSelectedNode Then MyNames.Add(MyNode.Caption)
        Next
        Dim MyDialog As New DialogRenameItem(mvarSelectedNode.Caption, MyNames)
        MyDialog.ShowDialog(Me)
        If MyDialog.DialogOk AndAlso MyDialog.NewName <> "" Then
            Dim MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            ' MyRenamed starts True, so a group node, an unknown object or an untagged node only
            ' has its caption changed.
            Dim MyRenamed As Boolean = True
            If TypeOf mvarSelectedNode.Tag Is Connection Then
                MyRenamed = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(CType(mvarSelectedNode.Tag, Connection), MyDialog.NewName, MyErrorInfo)
                ' The connections explorer is refreshed only after a successful rename. The
                ' projects explorer below follows the same rule.
                If MyRenamed Then FormMain.MainForm.DCProjectExplorer.ConnectionsExplorerControl.InitailiseConnectionsState()
            ElseIf TypeOf mvarSelectedNode.Tag Is Project Then
                MyRenamed = FormMain.MainForm.SolutionClient.RenameProject(CType(mvarSelectedNode.Tag, Project), MyDialog.NewName, MyErrorInfo)
                If MyRenamed Then FormMain.MainForm.DCProjectExplorer.ProjectExplorerControl.InitailiseControlState()
            ElseIf mvarSelectedNode.Tag IsNot Nothing AndAlso Not TypeOf mvarSelectedNode.Tag Is CPUnknownObject Then
                ' The node's Tag is passed ByRef, so the object RenameDocument ends with is
                ' written back into the Tag.
                MyRenamed = RenameDocument(mvarSelectedNode.Tag, MyDialog.NewName, MyErrorInfo)
            End If
            ' When the rename fails, the caption and the saved panel stay as they were, and
            ' MyErrorInfo is left to the caller.
            If MyRenamed Then
                mvarSelectedNode.Caption = MyDialog.NewName
                SaveNodeSection(mvarSelectedNode)
            End If
        End If
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Dispose()
    End Sub

    ''' <summary>
    ''' A document's node shows the name of the object it holds (SaveReport writes that name, and the
    ''' panel's reader finds the object by it), so the object itself is renamed, as Registered
    ''' Objects' Rename does; the client hands back its registered object, which this node and the
    ''' one there then hold. False for an object without a rename there.
    ''' </summary>
    Private Function RenameDocument(ByRef MyItem As Object, ByVal MyName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        Dim MyClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client = FormMain.MainForm.SolutionClient
        Dim MyExplorers As DockContentRegisteredObjects = FormMain.MainForm.DCProjectExplorer
        Dim MyNode As TreeNode = Nothing
        Select Case True
            Case TypeOf MyItem Is QueryDashBoard
                Dim MyDashBoard As QueryDashBoard = CType(MyItem, QueryDashBoard)
                ' Its node is found by its file, which the rename moves.
                MyExplorers.DashBoardExplorerControl.FindNode = Nothing
                MyExplorers.DashBoardExplorerControl.FindTreeNode(MyDashBoard, Nothing, False)
                MyNode = MyExplorers.DashBoardExplorerControl.FindNode
                If Not MyClient.RenameDashBoard(MyDashBoard, MyName, MyErrorInfo) Then Return False
                MyItem = MyDashBoard
            Case TypeOf MyItem Is StaticReport
                Dim MyReport As StaticReport = CType(MyItem, StaticReport)
                MyExplorers.StaticReportExplorerControl.FindNode = Nothing
                MyExplorers.StaticReportExplorerControl.FindTreeNode(MyReport, Nothing, False)
                MyNode = MyExplorers.StaticReportExplorerControl.FindNode
                If Not MyClient.RenameStaticReport(MyReport, MyName, MyErrorInfo) Then Return False
                MyItem = MyReport
            Case TypeOf MyItem Is Solution
                Dim MySolution As Solution = CType(MyItem, Solution)
                MyExplorers.DynamicDocumentExplorerControl.FindNode = Nothing
                MyExplorers.DynamicDocumentExplorerControl.FindTreeNode(MySolution, Nothing, False)
                MyNode = MyExplorers.DynamicDocumentExplorerControl.FindNode
                ' The dynamic document with the solution's name is renamed too, if there is one.
                ' The result then rests only on the solution's own rename.
                Dim MyDocument As QueryDynamicDocument = MyClient.QueryDynamicDocuments(MySolution.ItemName)
                If MyDocument IsNot Nothing Then MyClient.RenameQueryDynamicDocument(MyDocument, MyName, MyErrorInfo)
                If Not MySolution.Project.RenameSolution(MySolution, MyName, MyErrorInfo) Then Return False
            Case TypeOf MyItem Is LocalRepositoryFile
                ' Repository and catalog files rename themselves and return at once, with no
                ' explorer node to update.
                Return CType(MyItem, LocalRepositoryFile).RenameItem(MyName)
            Case TypeOf MyItem Is CPCatalogFile
                Return CType(MyItem, CPCatalogFile).RenameItem(MyName)
            Case Else
                Return False
        End Select
        ' The explorer node found before the rename gets the new name and holds the object that
        ' was renamed.
        If MyNode IsNot Nothing Then
            MyNode.Text = MyName
            MyNode.Tag = MyItem
        End If
        Return True
    End Function

    Private Sub MenuProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuProperties.Click
        If mvarSelectedNode Is Nothing OrElse mvarSelectedNode.Tag Is Nothing Then Exit Sub
        Dim MyItem As Object = mvarSelectedNode.Tag
        Select Case True
            ' Each listed type opens its own property view. Any other Tag shows nothing.
            Case TypeOf MyItem Is Connection : ShowProperties.ShowProperty(CType(MyItem, Connection))
            Case TypeOf MyItem Is Project : ShowProperties.ShowProperty(CType(MyItem, Project))
            Case TypeOf MyItem Is Solution : ShowProperties.ShowProperty(CType(MyItem, Solution))
            Case TypeOf MyItem Is QueryDashBoard : ShowProperties.ShowProperty(CType(MyItem, QueryDashBoard))
            Case TypeOf MyItem Is StaticReport : ShowProperties.ShowProperty(CType(MyItem, StaticReport))
            Case TypeOf MyItem Is CPExistingFile : ShowProperties.ShowProperty(CType(MyItem, CPExistingFile))
            Case TypeOf MyItem Is CPRepositoryFile : ShowProperties.ShowProperty(CType(MyItem, CPRepositoryFile))
            Case TypeOf MyItem Is LocalRepositoryFile : ShowProperties.ShowProperty(CType(MyItem, LocalRepositoryFile))
            Case TypeOf MyItem Is CPCatalogFile : ShowProperties.ShowProperty(CType(MyItem, CPCatalogFile))
        End Select
    End Sub

    Private Sub MenuCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCopy.Click
        If mvarSelectedNode Is Nothing OrElse mvarSelectedNode.Tag Is Nothing Then Exit Sub
        ' Copy keeps the Tag until the next Copy, so one object can be pasted beside several
        ' nodes.
        mvarCopyObject = mvarSelectedNode.Tag
    End Sub

    ''' <summary>
    ''' The copied object gets its own node beside the selected one, as a dropped object does.
    ''' </summary>
    Private Sub MenuPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPaste.Click
        If mvarSelectedNode Is Nothing OrElse mvarCopyObject Is Nothing Then Exit Sub
        ' UNDEFINED with the copied object takes the same path as an object dropped on the
        ' selected node, so the new node is built there.
        InvokeNodePropertyChanged(mvarSelectedNode, SuperTree.PropertyEnum.UNDEFINED, mvarCopyObject)
    End Sub

#End Region

End Class
End Namespace
