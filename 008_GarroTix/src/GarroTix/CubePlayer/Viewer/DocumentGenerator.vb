' Shows a list of query editors and dashboards that are gathered into a temporary solution, which
' is registered with the open project, and lets the user run, reorder, rename and delete those
' entries. Each list item's Tag holds the QueryEditor or QueryDashBoard object, and every handler
' decides what to do by checking that Tag's exact runtime type. CreateTempSolution must run before
' anything can be deleted or renamed, because those steps need the solution it stores.
' ClearDocuments deletes the solution's folder and then calls CreateTempSolution again. A
' mouse-down on the list records the clicked item and sets which context-menu commands are
' enabled, and the run, rename, double-click and drag actions then work on that recorded item.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports System.IO
Imports System.Drawing
Imports GarroTix.Common
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.EditorControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdControlBase

Namespace GarroTix.CubePlayer.Viewer
Public Class DocumentGenerator
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

#Region "    Declarations    "

    ''' <summary>
    ''' The temporary solution that owns the listed documents. Only CreateTempSolution sets it, and
    ''' only when the project accepts the registration; it stays Nothing until then.
    ''' </summary>
    Private mvarSolution As Solution
    ''' <summary>
    ''' Goes up by one on each AddDocument call and on each read of DocumentCount. Delete and clear
    ''' never lower it, so it does not track how many items are listed.
    ''' </summary>
    Private mvarDocumentCount As Integer

    ''' <summary>
    ''' The item under the cursor at the last mouse-down, or Nothing if that click missed an item or
    ''' hit one without a Tag. The run, rename and double-click handlers act on this item, not on
    ''' the list's own selection.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem = Nothing
    Private WithEvents MenuMoveUp As ToolStripMenuItem
    Private WithEvents MenuMoveDown As ToolStripMenuItem
    Private WithEvents MenuDelete As ToolStripMenuItem
    Private WithEvents MenuRename As ToolStripMenuItem
    Private WithEvents MenuProperties As ToolStripMenuItem

    Private WithEvents MenuExecuteItem As ToolStripMenuItem

#End Region

#Region "    Events Implementation    "
#End Region

#Region "    Methods    "

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The tooltip is tied to the list view's window handle, so it can only be created after
        ' InitializeComponent has built the list view.
        mvarTooltip = New Tooltips(ListViewControl.Handle.ToInt32, "", True, 1000, True, Color.LightYellow, Color.Black)

    End Sub

    ''' <summary>
    ''' Overwrites the English captions that InitialiseControlState gives the menu items. It must
    ''' run after that method, because the menu items are Nothing until then.
    ''' </summary>
    Friend Sub ResetLocalization()

        Me.MenuExecuteItem.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
        Me.MenuMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
        Me.MenuMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        Me.MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        Me.MenuRename.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
        Me.MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES

    End Sub

    ''' <summary>
    ''' Builds the context menu in its display order: run, then move up/down, then rename/delete,
    ''' then properties, with separators between the groups. All the icons come from the main form's
    ''' 16-pixel image list, which the list rows also use.
    ''' </summary>
    Friend Sub InitialiseControlState()

        ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        ' Single selection keeps the move, rename and delete commands working on one item at a
        ' time.
        ListViewControl.MultiSelect = False

        MenuExecuteItem = New ToolStripMenuItem("Run")
        MenuMoveUp = New ToolStripMenuItem("Move Up")
        MenuMoveDown = New ToolStripMenuItem("Move Down")
        MenuDelete = New ToolStripMenuItem("Delete")
        MenuRename = New ToolStripMenuItem("Rename")
        MenuProperties = New ToolStripMenuItem("Properties...")


        MenuExecuteItem.Image = FormMain.MainForm.ImageList16.Images(106)
        MenuMoveUp.Image = FormMain.MainForm.ImageList16.Images(34)
        MenuMoveDown.Image = FormMain.MainForm.ImageList16.Images(35)
        MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)
        MenuProperties.Image = FormMain.MainForm.ImageList16.Images(30)


        PopupMenu.Items.Add(MenuExecuteItem)
        PopupMenu.Items.Add(New ToolStripSeparator())
        PopupMenu.Items.Add(MenuMoveUp)
        PopupMenu.Items.Add(MenuMoveDown)
        PopupMenu.Items.Add(New ToolStripSeparator())
        PopupMenu.Items.Add(MenuRename)
        PopupMenu.Items.Add(MenuDelete)
        PopupMenu.Items.Add(New ToolStripSeparator())
        PopupMenu.Items.Add(MenuProperties)

    End Sub

    ''' <summary>
    ''' Adds a row for a query editor, shown under its ItemName, and sets the editor's FriendlyName
    ''' to that same name. The row's Tag holds the editor itself, so the handlers below can get back
    ''' to it.
    ''' </summary>
    Friend Sub AddDocument(ByRef MyEditor As QueryEditor, Optional ByVal MyFire As Boolean = True)

        mvarDocumentCount += 1

        MyEditor.FriendlyName = MyEditor.ItemName
        Dim MyItem As ListViewItem = ListViewControl.Items.Add(MyEditor.ItemName)
        MyItem.ImageIndex = 7
        MyItem.Tag = MyEditor

        ' With at least one row now present, this enables the create and clear labels. The
        ' workspace explorer is then brought forward and switched to the tab that holds this list.
        UpdateButtonStatus()
        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
        FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
        FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 1
        If MyFire Then
        End If

    End Sub

    ''' <summary>
    ''' Works the same way as the editor overload, but with a different row icon. When MyFire is
    ''' True it also tells the user with a message box that the object was added.
    ''' </summary>
    Friend Sub AddDocument(ByRef MyDashboard As QueryDashBoard, Optional ByVal MyFire As Boolean = True)

        mvarDocumentCount += 1

        MyDashboard.FriendlyName = MyDashboard.ItemName
        Dim MyItem As ListViewItem = ListViewControl.Items.Add(MyDashboard.ItemName)
        MyItem.ImageIndex = 114
        MyItem.Tag = MyDashboard


        UpdateButtonStatus()
        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
        FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
        FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 1
        If MyFire Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_OBJECT_ADDED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

    ''' <summary>
    ''' Does nothing until a temporary solution exists, and nothing without an open project. Any
    ''' exception is shown in a message, and the button state is still refreshed.
    ''' </summary>
    Friend Sub ClearDocuments()

        Try

            ' Without a solution there is nothing to unregister or delete, so no confirmation is
            ' asked for.
            If mvarSolution Is Nothing Then
                Exit Sub
            End If

            ' The solution's folder is ItemLocation followed by ItemName, which matches the path
            ' CreateTempSolution built from the project location and the generated name.
            Dim mySolutionDirectory As New IO.DirectoryInfo(mvarSolution.ItemLocation & "\" & mvarSolution.ItemName)

            If Not FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then

                Dim myError As ErrorInfo.VirtualErrorInfoBase = Nothing

                ' The user is asked to confirm only when the folder exists and the list has rows.
                ' An empty list is cleared without asking.
                If mySolutionDirectory.Exists AndAlso Not ListViewControl Is Nothing AndAlso ListViewControl.Items.Count > 0 Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00031_CLEAR_GENERATOR_DYNAMIC, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                ' The folder is deleted only after the project agrees to unregister the solution.
                ' If unregistering fails, the list and the folder are both left as they were.
                If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project.UnRegisterSolution(mvarSolution, myError) Then
                    If mySolutionDirectory.Exists Then

                        If Not ListViewControl Is Nothing Then
                            If ListViewControl.Items.Count > 0 Then

                                Cursor = Cursors.WaitCursor
                                ' Deletes the folder recursively, including the Designers, Editors
                                ' and Documents subfolders and anything in them.
                                mySolutionDirectory.Delete(True)

                                Cursor = Cursors.Default
                            End If
                        End If
                    End If

                    ListViewControl.Items.Clear()
                    ' Replaces the cleared solution with a new, empty temporary one. The old
                    ' folder is gone by now, so the name search can pick the base name again.
                    CreateTempSolution()
                End If
            End If
        Catch ex As Exception
            ' Puts the cursor back here because an exception thrown by the delete would skip the
            ' reset that follows it.
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        UpdateButtonStatus()

    End Sub

    ''' <summary>
    ''' Picks a folder name that is not yet used under the project, creates the folder with its
    ''' three subfolders, and registers a new Solution marked as a dynamic document solution.
    ''' Server, database and cube are left empty.
    ''' </summary>
    Friend Sub CreateTempSolution()

        If Not FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then

            Dim mySolutionName As String = GetSolutionName(FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project, 0, 100000)

            Dim mySolutionDirectory As New IO.DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project.ItemLocation & "\" & mySolutionName)
            ' If the chosen folder already exists, no solution is created and mvarSolution keeps
            ' its old value.
            If Not mySolutionDirectory.Exists Then
                mySolutionDirectory.Create()

                mySolutionDirectory.CreateSubdirectory("Designers")
                mySolutionDirectory.CreateSubdirectory("Editors")
                mySolutionDirectory.CreateSubdirectory("Documents")

                Dim mySolution As New Solution(FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project)
                mySolution.ItemName = mySolutionName

                mySolution.DisplayName = ""
                mySolution.ItemDescription = ""
                mySolution.ServerName = ""
                mySolution.DatabaseName = ""
                mySolution.CubeName = ""
                mySolution.IsDynamicDocumentSolution = True

                Dim myError As ErrorInfo.VirtualErrorInfoBase = Nothing


                ' The new solution is kept only if the project accepts it. If registration fails,
                ' the folders created above are left on disk.
                If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project.RegisterSolution(mySolution, myError) Then
                    mvarSolution = mySolution
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first candidate name whose folder is missing under the project's location. The
    ''' candidates are the base name for 0 and the base name with the number appended for later
    ''' numbers. For example, if the base folder and the one ending in 1 both exist, it returns the
    ''' name ending in 2.
    ''' </summary>
    Private Function GetSolutionName(ByRef MyProject As Project, Optional ByVal MyStartPoint As Integer = 0, Optional ByVal MyEndPoint As Integer = 100000) As String

        For I As Integer = MyStartPoint To MyEndPoint
            Dim myName As String

            If I = 0 Then
                myName = "Generator.DD.Solution"
            Else
                myName = "Generator.DD.Solution" & I.ToString
            End If

            Dim mySolutionDirectory As New IO.DirectoryInfo(MyProject.ItemLocation & "\" & myName)
            If Not mySolutionDirectory.Exists Then
                Return myName
            End If
            If I = MyEndPoint Then
                GetSolutionName(MyProject, MyEndPoint, I * 2)
            End If
        Next I

        ' Used when every numbered candidate in the range is already taken, so the result is a
        ' GUID-based name.
        Return "GDDS_" & GuidHelper.GetGUID(False, True)

    End Function

    ''' <summary>
    ''' The create and clear labels are enabled only while the list has at least one row. Each label
    ''' is checked for Nothing because the workspace explorer may not have created it.
    ''' </summary>
    Private Sub UpdateButtonStatus()

        Dim HasSolutionEditorsOrDashBoards As Boolean = (ListViewControl.Items.Count > 0)

        If Not FormMain.MainForm.DCWorkspaceExplorer.LabelCreateDynamicDocument Is Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.LabelCreateDynamicDocument.Enabled = HasSolutionEditorsOrDashBoards
        End If

        If Not FormMain.MainForm.DCWorkspaceExplorer.LabelClearDynamicDocument Is Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.LabelClearDynamicDocument.Enabled = HasSolutionEditorsOrDashBoards
        End If

    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        If ListViewControl Is Nothing Then
            Exit Sub
        ElseIf ListViewControl.Columns.Count = 0 Then
            Exit Sub
        Else
            ' Makes the only column as wide as the list, so item names use the full width.
            ListViewControl.Columns(0).Width = ListViewControl.Width
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected row by one place. It clones the row, removes the original, and inserts
    ''' the clone at the old index minus or plus one. The mouse-down handler disables Move Up on the
    ''' first row and Move Down on the last, which keeps the new index in range when the command
    ''' comes from the menu.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)

        If ListViewControl.SelectedItems.Count = 1 Then
            Dim MyItem As Object = ListViewControl.SelectedItems(0).Clone
            Dim MyIndex As Integer = ListViewControl.SelectedItems(0).Index
            ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))

            If MoveUp Then
                ListViewControl.Items.Insert(MyIndex - 1, CType(MyItem, ListViewItem))
            Else
                ListViewControl.Items.Insert(MyIndex + 1, CType(MyItem, ListViewItem))
            End If


        End If
    End Sub

    Protected Overridable Function CheckItemName(ByVal MyCheckName As String) As Boolean

        Const CONST_ERROR_MESSAGE As String = "Invalid item name." & vbCr & _
                                              "Since item naming is strictly followed." & _
                                              "Item cannot contain any of the following character." & vbCr & _
                                              "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'"

        Const CONST_ERROR_CAPTION As String = "Item Name checking"
        Dim myItemName As String = MyCheckName.Trim
        ' The name is trimmed first, and any one of these nine characters makes it invalid. For
        ' example, "Q1/Q2" is rejected and " Sales " passes.
        If myItemName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            Return True
        Else
            MessageBox.Show(CONST_ERROR_MESSAGE, CONST_ERROR_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

    End Function

    Friend Sub ExecuteItem(ByVal MyItem As QueryEditor)

        ' Both calls load the editor into the workspace. They differ only in the third flag, which
        ' is True when the query has at least one parameter.
        If Not MyItem.QueryParameters Is Nothing Then
            If MyItem.QueryParameters.Count > 0 Then
                FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, True, True, True)
                Exit Sub
            End If
        End If

        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, True, False, True)

    End Sub

    Friend Sub ExecuteItem(ByVal MyItem As QueryDashBoard)

        ' A dashboard is run by reopening it from its saved file through the dashboard explorer,
        ' not from the object in memory.
        Dim myItemFile As New FileInfo(MyItem.ItemFile)
        FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(myItemFile, False, False, True, True)

    End Sub

    ''' <summary>
    ''' Changes the ByRef name to one that no row uses, ignoring case, by adding "_1", "_2" and so
    ''' on. For example, if "Sales" and "sales_1" are listed, the caller gets back "Sales_2". If the
    ''' list is empty, the name is returned unchanged.
    ''' </summary>
    Friend Sub SetItemName(ByRef MyItemName As String)

        If ListViewControl.Items.Count = 0 Then
            Exit Sub
        End If

        Dim mySearchString As String = MyItemName
        Dim aFound As Boolean = False
        For I As Integer = 0 To 100000
            If I > 0 Then
                MyItemName = mySearchString & "_" & I.ToString
            Else
                MyItemName = mySearchString
            End If
            aFound = False
            For Each aItem As ListViewItem In ListViewControl.Items
                If aItem.Text.ToUpper.Equals(MyItemName.ToUpper) Then
                    aFound = True
                End If
            Next

            If Not aFound Then
                Exit For
            End If
        Next I

    End Sub

#End Region

#Region "    Properties    "

    Public ReadOnly Property Solution() As Solution
        Get
            Return Me.mvarSolution
        End Get
    End Property

    ''' <summary>
    ''' Each read adds one to the counter before returning it, so two reads in a row give two
    ''' different numbers.
    ''' </summary>
    Public ReadOnly Property DocumentCount() As Integer
        Get
            mvarDocumentCount = mvarDocumentCount + 1
            Return mvarDocumentCount
        End Get
    End Property

    ''' <summary>
    ''' Returns the list view's own collection, not a copy, so any change a caller makes appears in
    ''' the list at once.
    ''' </summary>
    Friend ReadOnly Property DataItems() As ListView.ListViewItemCollection
        Get
            Return ListViewControl.Items
        End Get
    End Property

#End Region

#Region "    Event Handling Implementation        "

    ''' <summary>
    ''' Starts by clearing the tooltip, the recorded item and every menu command, so a click that
    ''' misses an item leaves the menu fully disabled.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If Not mvarTooltip Is Nothing Then
            mvarTooltip.ToolTipText = ""
        End If

        mvarSelectedListItem = Nothing
        MenuExecuteItem.Enabled = False
        MenuDelete.Enabled = False
        MenuRename.Enabled = False
        MenuProperties.Enabled = False
        MenuMoveUp.Enabled = False
        MenuMoveDown.Enabled = False
        If ListViewControl.Items Is Nothing Then
            Exit Sub
        ElseIf ListViewControl.Items.Count <= 0 Then
            Exit Sub
        Else

            'Retrieve current ListViewItem mouse is pointing at.
            Dim aListItem As ListViewItem
            aListItem = NodeHitTest(e.X, e.Y)

            If aListItem Is Nothing Then
                Exit Sub
            End If

            If aListItem.Tag Is Nothing Then
                Exit Sub
            End If

            MenuExecuteItem.Enabled = True
            MenuDelete.Enabled = True
            MenuRename.Enabled = True
            MenuProperties.Enabled = True
            ' Move Up is enabled only when the row is not the first, and Move Down only when it is
            ' not the last. For example, with three rows, a click on index 2 enables Move Up but
            ' not Move Down.
            MenuMoveUp.Enabled = (aListItem.Index > 0)
            MenuMoveDown.Enabled = (aListItem.Index < ListViewControl.Items.Count - 1)

            mvarSelectedListItem = aListItem
        End If
    End Sub

    Protected Overrides Sub OnListViewMouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        ' When tooltips are turned off on the main form, any text already showing is cleared. This
        ' relies on the constructor having created mvarTooltip.
        If Not FormMain.MainForm.ShowToolTip Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim aToolTipText As String = ""
        Dim aName As String = ""

        'Retrieve current ListViewItem mouse is pointing at.
        Dim aListItem As ListViewItem
        aListItem = NodeHitTest(e.X, e.Y)

        If aListItem Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        If aListItem.Tag Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim mySelect As Boolean = True
        ' Select Case True runs the first branch whose type check is True. The checks use exact
        ' types, so a subclass of either type gets no tooltip text.
        Select Case mySelect
            Case aListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryEditor)
                aName = DirectCast(aListItem.Tag, QueryEditor).ItemName
                aToolTipText = aToolTipText & "Name       : " & DirectCast(aListItem.Tag, QueryEditor).ItemName & vbCrLf
                aToolTipText = aToolTipText & "Server      : " & DirectCast(aListItem.Tag, QueryEditor).ServerName & vbCrLf
                aToolTipText = aToolTipText & "Database : " & DirectCast(aListItem.Tag, QueryEditor).DatabaseName & vbCrLf
                aToolTipText = aToolTipText & "Cube        : " & DirectCast(aListItem.Tag, QueryEditor).CubeName

            Case aListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoard)
                aName = DirectCast(aListItem.Tag, QueryDashBoard).ItemName
                aToolTipText = aToolTipText & "Name       : " & aName & vbCrLf

        End Select

        ' The tooltip is only written when the text changes, so moving within the same row does
        ' not reset it on every mouse move.
        If aToolTipText <> mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = aToolTipText


    End Sub

    Protected Overrides Sub OnListViewMouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ' Shows the context menu at the release point, converted to screen coordinates. Which
        ' commands are enabled was already decided by the mouse-down handler.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim myPoint As New Point(e.X, e.Y)
            PopupMenu.Show(ListViewControl.PointToScreen(myPoint))
        End If
    End Sub

    ''' <summary>
    ''' A left-button drag of an editor or dashboard row starts a copy-only drag. The data is stored
    ''' under the Tag's runtime type, so a drop target has to ask for that type to get the object.
    ''' </summary>
    Protected Overrides Sub OnListViewtemDrag(sender As Object, e As System.Windows.Forms.ItemDragEventArgs)
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        If e.Item.GetType() Is GetType(ListViewItem) Then
            Dim item As ListViewItem = CType(e.Item, ListViewItem)

            If item.Tag Is Nothing Then
                Exit Sub
            End If

            If item.Tag.GetType IsNot GetType(AdomdInterop.Solutions.QueryEditor) And _
               item.Tag.GetType IsNot GetType(AdomdInterop.Solutions.QueryDashBoard) Then
                Exit Sub
            End If

            Dim dataObject As DataObject = New DataObject()
            Dim allowedEffects As DragDropEffects = DragDropEffects.Copy

            'Add the item's tag to the DataObject.
            dataObject.SetData(item.Tag.GetType(), item.Tag)

            'Start a drag-and-drop operation.
            ListViewControl.DoDragDrop(dataObject, allowedEffects)
        End If
    End Sub


    Protected Overrides Sub OnListViewControlDoubleClick(sender As Object, e As System.EventArgs)

        ' Double-click uses the item recorded at mouse-down, which is Nothing if that click missed
        ' a row.
        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If

        If mvarSelectedListItem.Tag Is Nothing Then
            Exit Sub
        End If
        Dim select1 As Boolean = True
        Select Case select1
            Case mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryEditor)
                ExecuteItem(DirectCast(Me.mvarSelectedListItem.Tag, QueryEditor))
            Case mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoard)
                ExecuteItem(DirectCast(Me.mvarSelectedListItem.Tag, QueryDashBoard))
        End Select

    End Sub

    ''' <summary>
    ''' For each selected row, the user confirms first. The object is then unregistered from the
    ''' solution, and its row is removed only if that succeeds. With no solution, or if
    ''' unregistering fails, the row stays.
    ''' </summary>
    Friend Sub MenuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        If ListViewControl.Items Is Nothing Then
            Exit Sub
        ElseIf ListViewControl.Items.Count <= 0 Then
            Exit Sub
        Else

            If ListViewControl.SelectedItems.Count > 0 Then
                For Each MyItem As ListViewItem In ListViewControl.SelectedItems

                    If Not MyItem.Tag Is Nothing Then
                        Dim select1 As Boolean = True

                        Select Case select1
                            Case MyItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryEditor)

                                Dim myEditor As QueryEditor = CType(MyItem.Tag, QueryEditor)

                                If MessageBox.Show("'" & myEditor.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                    If Not mvarSolution Is Nothing Then

                                        Dim myError As ErrorInfo.VirtualErrorInfoBase = Nothing

                                        If mvarSolution.UnRegisterEditorQuery(myEditor, myError) Then
                                            ListViewControl.Items.Remove(MyItem)
                                        End If
                                    End If

                                End If

                            Case MyItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoard)

                                Dim myDashBoard As QueryDashBoard = CType(MyItem.Tag, QueryDashBoard)

                                If MessageBox.Show("'" & myDashBoard.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                    If Not mvarSolution Is Nothing Then
                                        If mvarSolution.UnRegisterQueryDashboard(myDashBoard) Then
                                            ListViewControl.Items.Remove(MyItem)
                                        End If
                                    End If
                                End If

                            Case Else


                        End Select

                    End If

                Next
            End If
            ' After deleting, the list is redrawn and the create and clear labels are updated, so
            ' they turn off once the last row is gone.
            ListViewControl.Refresh()

            UpdateButtonStatus()

        End If
    End Sub

    Private Sub MenuMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveDown.Click
        MoveUpDown(False)
    End Sub

    Private Sub MenuMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveUp.Click
        MoveUpDown(True)
    End Sub

    Private Sub MenuProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuProperties.Click

    End Sub

    ''' <summary>
    ''' Asks for a new name for the recorded item and passes every editor and dashboard name in the
    ''' solution to the dialog.
    ''' </summary>
    Friend Sub MenuRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click

        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If

        If mvarSelectedListItem.Tag Is Nothing Then
            Exit Sub
        End If

        If Solution Is Nothing Then
            Exit Sub
        End If

        Dim sname As String = ""
        Dim myNewItemName As String = ""

        Dim myQueryEditor As QueryEditor = Nothing
        Dim myDashboard As QueryDashBoard = Nothing

        Select Case True
            Case mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryEditor)
                myQueryEditor = DirectCast(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryEditor)
                sname = myQueryEditor.ItemName
            Case mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoard)
                myDashboard = DirectCast(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryDashBoard)
                sname = myDashboard.ItemName
            Case Else
                Exit Sub
        End Select

        ' A row whose object has an empty ItemName cannot be renamed.
        If sname = "" Then Exit Sub
        Dim aName As New StringCollection

        If Solution.QueryEditors.Count > 0 Then
            For I As Integer = 0 To Solution.QueryEditors.Count - 1
                aName.Add(Solution.QueryEditors(I).ItemName)
            Next I
        End If
        If Solution.QueryDashboards.Count > 0 Then
            For I As Integer = 0 To Solution.QueryDashboards.Count - 1
                aName.Add(Solution.QueryDashboards(I).ItemName)
            Next I
        End If

        Dim MyDialog As DialogRenameItem = New DialogRenameItem(sname, aName)
        MyDialog.ShowDialog()
        If MyDialog.DialogOk Then
            myNewItemName = MyDialog.NewName
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        ' Nothing happens if the dialog was cancelled, which leaves the new name as "", or if the
        ' new name matches the old one ignoring case.
        If myNewItemName Is Nothing Then
            Exit Sub
        End If

        If myNewItemName = "" Then
            Exit Sub
        End If

        If myNewItemName.ToUpper.Equals(sname.ToUpper) Then
            Exit Sub
        End If

        If Not myQueryEditor Is Nothing Then
            Dim myError As ErrorInfo.VirtualErrorInfoBase = Nothing

            ' An editor is renamed through its own Solution object, while a dashboard is renamed
            ' through this control's solution. The row text changes only when the rename succeeds.
            If myQueryEditor.Solution.RenameEditorQuery(myQueryEditor, myNewItemName, myError) Then
                mvarSelectedListItem.Text = myNewItemName
                mvarSelectedListItem.Tag = myQueryEditor
            Else
                'failed
            End If
        ElseIf Not myDashboard Is Nothing Then
            If Solution.RenameDashboardQuery(myDashboard, myNewItemName) Then
                mvarSelectedListItem.Text = myNewItemName
                mvarSelectedListItem.Tag = myDashboard
            Else
                'failed...
            End If
        Else
            'failed...
        End If

    End Sub

    ''' <summary>
    ''' The Run command works like a double-click: it dispatches on the exact type of the recorded
    ''' item's Tag and does nothing for any other type.
    ''' </summary>
    Public Sub OnMenuExecuteItem(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExecuteItem.Click

        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If

        If mvarSelectedListItem.Tag Is Nothing Then
            Exit Sub
        End If

        Dim select1 As Boolean = True

        Select Case select1
            Case mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryEditor)
                ExecuteItem(DirectCast(Me.mvarSelectedListItem.Tag, QueryEditor))
            Case mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoard)
                ExecuteItem(DirectCast(Me.mvarSelectedListItem.Tag, QueryDashBoard))
            Case Else

        End Select

    End Sub

#End Region


End Class
End Namespace
