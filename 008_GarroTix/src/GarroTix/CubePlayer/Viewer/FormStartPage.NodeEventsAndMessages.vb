Imports Cydalio.SuperLibrary.Controls.DimensionTree

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage

    ''' <summary>
    ''' Tells a master licence that the panel is read-only; the caller goes on with the change.
    ''' </summary>
    Private Sub MasterWarning()
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY & vbCrLf & My.Resources.CubePlayerLocalization.Z00047_CP_RO1, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Tells every other user that the panel is read-only; the caller stops.
    ''' </summary>
    Private Sub ReadOnlyMode()
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00046_CONTROL_PANEL_READ_ONLY & vbCrLf & My.Resources.CubePlayerLocalization.Z00047_CP_RO_RO, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Function QuestionDelete(ByVal MyCaption As String) As DialogResult
        Return MessageBox.Show(MyCaption & vbCrLf & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' An object dropped on a node of the panel (StartPageExplorer's drag and drop) gets its own
    ''' node beside it, in the same level, and the panel is saved.
    ''' </summary>
    Friend Sub InvokeNodePropertyChanged(ByVal MyNode As SuperNode, ByVal MyProperty As SuperTree.PropertyEnum, ByVal MyValue As Object)
        If MyNode Is Nothing OrElse MyValue Is Nothing OrElse MyNode.SuperLevel Is Nothing Then Exit Sub
        If IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False") Then
            If FormMain.MainForm.IsMasterLicence Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If
        Dim NewNode As SuperNode = MyNode.Clone()
        Dim Caption As String
        Try
            ' A workspace (project) has no display name: its node shows its name, as the save writes it.
            If TypeOf MyValue Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project Then Caption = CStr(MyValue.ItemName) Else Caption = CStr(MyValue.DisplayName)
        Catch ex As Exception
            Caption = MyValue.ToString()
        End Try
        NewNode.Caption = Caption
        NewNode.CanBeDeleted = True
        NewNode.Tag = MyValue
        NewNode.SuperNodeType = GarroTix.CubePlayer.Viewer.StartPage.ItemNodeType(MyNode.SuperLevel)
        MyNode.SuperLevel.SuperNodes.Add(NewNode)
        SaveNodeSection(NewNode)
    End Sub

    ''' <summary>
    ''' A click on a node selects it; the right button opens the node menu with the node's object
    ''' (or the node itself when it holds none) for the Delete and Open With commands.
    ''' </summary>
    Friend Sub InvokeNodeMouseUp(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
        mvarSelectedNode = e.SuperNode
        If mvarSelectedNode Is Nothing Then Exit Sub
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim NodeObject As Object = mvarSelectedNode.Tag
        If NodeObject Is Nothing Then NodeObject = mvarSelectedNode
        MenuDelete.Tag = NodeObject
        MenuOpenWith.Tag = NodeObject
        PreparePopupMenu(mvarSelectedNode)
        PopupMenu.Show(Me.MainPanel.SuperTreeContainer, e.Location)
    End Sub

    ''' <summary>
    ''' Fills the popup menu with the commands of the node: its group's add commands on a group
    ''' node, and the run, load, move, delete and file commands of an entry, then the style and
    ''' new-item commands every node has.
    ''' </summary>
    Private Sub PreparePopupMenu(ByVal MyNode As SuperNode)
        PopupMenu.Items.Clear()
        Dim MyItem As Object = MyNode.Tag
        Dim MyLevelType As SuperLevelTypeEnum = SuperLevelTypeEnum.Report
        If MyNode.SuperLevel IsNot Nothing Then MyLevelType = MyNode.SuperLevel.LevelType
        If MyItem Is Nothing Then
            Select Case MyLevelType
                Case SuperLevelTypeEnum.Connection
                    PopupMenu.Items.Add(MenuAddNewConnection)
                Case SuperLevelTypeEnum.Workspace
                    PopupMenu.Items.Add(MenuAddExistingWorkspace)
                Case Else
                    If MyNode.SuperLevel IsNot Nothing AndAlso MyNode.SuperLevel.CanBeDeleted Then PopupMenu.Items.Add(MenuDelete)
            End Select
            PopupMenu.Items.Add(MenuRename)
            If mvarCopyObject IsNot Nothing Then PopupMenu.Items.Add(MenuPaste)
        Else
            Select Case True
                Case TypeOf MyItem Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
                    PopupMenu.Items.Add(MenuConnectToWorkspace)
                Case TypeOf MyItem Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project
                    PopupMenu.Items.Add(MenuLoadWorkspace)
                Case TypeOf MyItem Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
                    PopupMenu.Items.Add(MenuExecuteItem)
                    PopupMenu.Items.Add(MenuLoadWorkspace)
                Case TypeOf MyItem Is CPUnknownObject
                Case Else
                    PopupMenu.Items.Add(MenuExecuteItem)
            End Select
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuMoveLeft)
            PopupMenu.Items.Add(MenuMoveRight)
            MenuMoveLeft.Enabled = MyNode.Index > 1
            MenuMoveRight.Enabled = MyNode.SuperLevel IsNot Nothing AndAlso MyNode.Index < MyNode.SuperLevel.SuperNodes.Count - 1
            PopupMenu.Items.Add(MenuCopy)
            If mvarCopyObject IsNot Nothing Then PopupMenu.Items.Add(MenuPaste)
            PopupMenu.Items.Add(MenuDelete)
            PopupMenu.Items.Add(MenuRename)
            ' Open With and Browse open a file of the entry: a connection or a workspace has none.
            If Not TypeOf MyItem Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection AndAlso Not TypeOf MyItem Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project Then
                PopupMenu.Items.Add(MenuOpenWith)
                PopupMenu.Items.Add(MenuBrowse)
            End If
            PopupMenu.Items.Add(MenuProperties)
        End If
        PopupMenu.Items.Add(New ToolStripSeparator)
        PopupMenu.Items.Add(MenuOptions)
        PopupMenu.Items.Add(MenuCopyStyle)
        If mvarCopyStyle <> "" Then PopupMenu.Items.Add(MenuPasteStyle)
        PopupMenu.Items.Add(New ToolStripSeparator)
        PopupMenu.Items.Add(MenuNew)
        PopupMenu.Items.Add(MenuNewGroup)
    End Sub

End Class
End Namespace
