' Keeps a list of static report definitions in a list view and opens each one in a docked result
' window. Each list item carries a QueryStaticReport object in its Tag, and every handler reads
' the Tag back to act on it. The report files sit in a working folder under the project location,
' which CreateStaticReportFolder sets up; GetStaticReportName relies on that folder. A context
' menu lets the user move, rename or delete entries. ExecuteItem counts the report's panels and
' picks a single-source or multi-source window, then syncs the main form's status bar, menus and
' toolbars to it.
Imports System.IO
Imports System.Security.Permissions
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' A list view control whose list, popup menu and mouse hooks come from the base class. This class
''' fills the menu and handles the list's events.
''' </summary>
Public Class StaticReportGenerator
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

    ''' <summary>
    ''' Set only by CreateStaticReportFolder, so GetStaticReportName and StaticReportDirectoryInfo
    ''' depend on that method having run first.
    ''' </summary>
    Private mvarStaticReportDirectoryInfo As DirectoryInfo
    ''' <summary>
    ''' The entry last hit by a mouse press, or Nothing when the press missed. MenuRename_Click acts
    ''' on this entry rather than on the list's current selection.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below wire the Click handlers as soon as
    ''' InitialiseControlState assigns the items.
    ''' </summary>
    Private WithEvents MenuMoveUp As ToolStripMenuItem
    Private WithEvents MenuMoveDown As ToolStripMenuItem
    Private WithEvents MenuDelete As ToolStripMenuItem
    Private WithEvents MenuRename As ToolStripMenuItem
    Private WithEvents MenuProperties As ToolStripMenuItem

    Private WithEvents MenuExecuteItem As ToolStripMenuItem

    ''' <summary>
    ''' The tooltip is bound to the list view's window handle, so the handle must exist here. The
    ''' mouse-move handler later sets its text.
    ''' </summary>
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Initialise Control State
        mvarSelectedListItem = Nothing

        'Add any initialization after the InitializeComponent() call.
        mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32, "", True, 1000, True, Color.Honeydew, Color.Black)
    End Sub

#Region "Control Initialisation"

    ''' <summary>
    ''' Replaces the English default menu texts with the localized resource strings. It must run
    ''' after InitialiseControlState, because the menu items are created there and are Nothing until
    ''' then.
    ''' </summary>
    Friend Sub ResetLocalization()
        MenuExecuteItem.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
        MenuMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
        MenuMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        MenuRename.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
        MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
    End Sub

    ''' <summary>
    ''' Creates the menu items, gives them icons from the main form's shared 16-pixel image list,
    ''' and turns off multi-select. With at most one item selected, the move and rename logic only
    ''' ever deals with a single entry.
    ''' </summary>
    Friend Sub InitialiseControlState()
        Me.ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        Me.ListViewControl.MultiSelect = False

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
        ' The popup order is Move Up, Move Down, separator, Rename, Delete, separator, Properties.
        Me.PopupMenu.Items.Add(MenuMoveUp)
        Me.PopupMenu.Items.Add(MenuMoveDown)
        Me.PopupMenu.Items.Add(New ToolStripSeparator())
        Me.PopupMenu.Items.Add(MenuRename)
        Me.PopupMenu.Items.Add(MenuDelete)
        Me.PopupMenu.Items.Add(New ToolStripSeparator())
        Me.PopupMenu.Items.Add(MenuProperties)
    End Sub
#End Region

    ''' <summary>
    ''' Sets the working folder to the project's ItemLocation followed by "\StaticReport.Generator".
    ''' It always starts the folder empty.
    ''' </summary>
    Friend Sub CreateStaticReportFolder()
        Dim myFolderName As String = "StaticReport.Generator"

        mvarStaticReportDirectoryInfo = New DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project.ItemLocation & "\" & myFolderName)
        ' The recursive delete removes every report file left in the folder before it is created
        ' again.
        If mvarStaticReportDirectoryInfo.Exists Then 'If Subfolder is Already Exists, then delete
            mvarStaticReportDirectoryInfo.Delete(True)
        End If
        mvarStaticReportDirectoryInfo.Create()

    End Sub

    ''' <summary>
    ''' Adds the report under its ItemName with a fixed icon. It refreshes the two explorer labels
    ''' and then brings the workspace explorer to the front on its first tab, so the new entry is
    ''' visible.
    ''' </summary>
    Friend Sub AddStaticReport(ByVal MyReport As QueryStaticReport, Optional ByVal MyFireEvent As Boolean = True)
        Dim myFileName As String = ""
        Dim MyItem = Me.ListViewControl.Items.Add(MyReport.ItemName)
        MyItem.ImageIndex = 111
        ' The Tag holds the report object itself. Execution, renaming, deleting, dragging and
        ' tooltips all cast it back from here.
        MyItem.Tag = MyReport

        UpdateButtonStatus()
        FormMain.MainForm.SetPanelStatus("")

        'Refresh and set the focus on static report node

        FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
        ' IsHidden is cleared and page 0 is selected so the explorer shows the list even if it was
        ' hidden or on another tab.
        FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
        FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 0

        If MyFireEvent Then
        End If
    End Sub

    ''' <summary>
    ''' Clears the list only when there is something to clear and the user confirms. Both the folder
    ''' reset and the list clear run inside the Try, so an error only shows its message.
    ''' </summary>
    Friend Sub ClearStaticReports()
        Try
            If Not Me.ListViewControl Is Nothing Then
                If Me.ListViewControl.Items.Count > 0 Then
                    ' Answering No leaves both the files and the list untouched.
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00031_CLEAR_GENERATOR_STATIC, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

                    ' The folder is recreated before the list is cleared, so a failure leaves the
                    ' list as it was.
                    Me.Cursor = Cursors.WaitCursor
                    'First delete all the file
                    CreateStaticReportFolder()
                    'Clear / delete all Query
                    Me.ListViewControl.Items.Clear()

                    UpdateButtonStatus()
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            ' The wait cursor is reset here as well, so an exception from the folder reset does
            ' not leave it showing.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a report name not yet used by a file in the working folder, and passes back that
    ''' file's full path through myFileName. For example, if StaticReport.staticReport-cfg and
    ''' StaticReport_1.staticReport-cfg already exist, the call returns StaticReport_2 and
    ''' myFileName ends in "\StaticReport_2.staticReport-cfg".
    ''' </summary>
    Friend Function GetStaticReportName(ByRef myFileName As String, Optional ByVal MyObjectName As String = "StaticReport") As String
        Dim MyNewObjectName As String = String.Empty
        Dim mvarCount As Integer = 0

        ' Pass 0 tries the bare name and each later pass tries the name with a "_n" suffix, up to
        ' n = 100000. The first name with no file returns at once.
        For mvarCount = 0 To 100000
            If mvarCount > 0 Then
                MyNewObjectName = MyObjectName & "_" & mvarCount.ToString
            Else
                MyNewObjectName = MyObjectName
            End If

            myFileName = mvarStaticReportDirectoryInfo.FullName & "\" & MyNewObjectName & ".staticReport-cfg"
            If File.Exists(myFileName) Then
                'Topic Already Exists, do nothing
            Else
                Return MyNewObjectName
            End If
            If mvarCount = 100000 Then
                MyNewObjectName = MyObjectName & "." & GuidHelper.GetGUID(False, False)
            End If
        Next
        ' Reached only when all 100001 candidates exist. It then falls back to the base name plus
        ' a dot and a GUID from GuidHelper.
        Return MyObjectName & "." & GuidHelper.GetGUID(False, False)

    End Function
    ''' <summary>
    ''' Looks for an open single-source document whose Tag is a panel with the same ObjectID as the
    ''' given panel, so the same panel does not get two windows. It returns Nothing when there are
    ''' no documents or no match.
    ''' </summary>
    Friend Function CheckObjectExists(ByRef MyItem As QueryStaticReportPanel) As FormQueryStaticReportSingleSource
        'Check if panel file already in the docking manager
        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then Return Nothing

        Dim mvarControl As GarroTix.DockingManager.DockContent

        Dim mvarPanelID As String

        ' Documents of any other form type, or with a differently typed Tag, leave mvarPanelID
        ' empty for that pass.
        For Each mvarControl In FormMain.MainForm.DockingManager.Documents
            mvarPanelID = ""
            If mvarControl.GetType Is GetType(FormQueryStaticReportSingleSource) Then
                If mvarControl.Tag.GetType Is GetType(QueryStaticReportPanel) Then mvarPanelID = CType(mvarControl.Tag, QueryStaticReportPanel).ObjectID
            End If

            If MyItem.ObjectID.Equals(mvarPanelID) Then
                Return CType(mvarControl, FormQueryStaticReportSingleSource)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The same search as the overload above, for multi-source documents tagged with a whole
    ''' QueryStaticReport.
    ''' </summary>
    Friend Function CheckObjectExists(ByRef MyItem As QueryStaticReport) As FormQueryStaticReportMultiSource
        'Check if panel file already in the docking manager
        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then Return Nothing

        Dim mvarControl As GarroTix.DockingManager.DockContent

        Dim mvarPanelID As String

        For Each mvarControl In FormMain.MainForm.DockingManager.Documents
            mvarPanelID = ""
            If mvarControl.GetType Is GetType(FormQueryStaticReportMultiSource) Then
                If mvarControl.Tag.GetType Is GetType(QueryStaticReport) Then mvarPanelID = CType(mvarControl.Tag, QueryStaticReport).ObjectID
            End If

            If MyItem.ObjectID.Equals(mvarPanelID) Then
                Return CType(mvarControl, FormQueryStaticReportMultiSource)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Both explorer labels are enabled only while the list holds at least one report. Each label
    ''' is skipped if it is Nothing.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        If Not FormMain.MainForm.DCWorkspaceExplorer.LabelCreateStaticReport Is Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.LabelCreateStaticReport.Enabled = Me.ListViewControl.Items.Count > 0
        End If
        If Not FormMain.MainForm.DCWorkspaceExplorer.LabelClearStaticReport Is Nothing Then
            FormMain.MainForm.DCWorkspaceExplorer.LabelClearStaticReport.Enabled = Me.ListViewControl.Items.Count > 0
        End If
    End Sub

    ''' <summary>
    ''' After the base recalculation, the first column is stretched to the list view's full width,
    ''' so item names use the whole control.
    ''' </summary>
    Protected Overloads Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(Me.mvarShowHeaders)

        If Not Me.ListViewControl Is Nothing AndAlso Me.ListViewControl.Columns.Count > 0 Then
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width
        End If
    End Sub

    ''' <summary>
    ''' Runs only with exactly one selected item. It moves that item one place by removing it and
    ''' inserting a clone at index minus one or plus one. For example, the item at index 2 moving up
    ''' is removed and its clone goes in at index 1.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        If Me.ListViewControl.SelectedItems.Count = 1 Then
            ' The clone is taken before the removal and keeps the item's text, image index and
            ' Tag, so the report object moves with it.
            Dim MyNode = Me.ListViewControl.SelectedItems(0).Clone
            Dim iIndex As Integer = Me.ListViewControl.SelectedItems(0).Index
            Me.ListViewControl.Items.Remove(Me.ListViewControl.SelectedItems(0))
            If MoveUp Then
                Me.ListViewControl.Items.Insert(iIndex - 1, CType(MyNode, ListViewItem))
            Else
                Me.ListViewControl.Items.Insert(iIndex + 1, CType(MyNode, ListViewItem))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims the name and rejects it if it contains any of \ / : * ? " &lt; &gt; |, because the
    ''' name becomes part of a file name. On rejection it shows a message and returns False.
    ''' </summary>
    Protected Overridable Function CheckItemName(ByVal MyCheckName As String) As Boolean
        Dim MyName As String = MyCheckName.Trim
        Dim MyInvalidChars() As Char = {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}

        If MyName.IndexOfAny(MyInvalidChars) = -1 Then
            Return True
        Else
            MessageBox.Show("Invalid item name." & vbCr & "Since item naming is strictly followed.Item cannot contain any of the following character." & vbCr & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens a report in a docked window. Reports with one panel use the single-source form and
    ''' reports with more use the multi-source form. An already open window is only brought forward,
    ''' and the query runs only for a newly created one.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As QueryStaticReport)
        Dim mvarIsNewSingle As Boolean
        Dim mvarIsNewMulti As Boolean
        Dim mvarPanelCount As Integer = 0
        Dim mvarGroup As QueryStaticReportGroup
        Dim mvarPanel As QueryStaticReportPanel = Nothing
        Dim mvarFormSingle As FormQueryStaticReportSingleSource
        Dim mvarFormMulti As FormQueryStaticReportMultiSource

        ' Panels are counted only when the document is valid, so an invalid report ends with a
        ' count of 0 and nothing opens. Groups with no panel collection are skipped.
        If MyItem.IsValidDocument Then
            For Each mvarGroup In MyItem.QueryStaticReportGroups
                If Not mvarGroup.QueryStaticReportPanels Is Nothing Then
                    If mvarGroup.QueryStaticReportPanels.Count > 0 Then
                        ' After the loop, mvarPanel still refers to the last panel visited. When
                        ' the count is 1, that is the report's only panel, and Case 1 uses it.
                        For Each mvarPanel In mvarGroup.QueryStaticReportPanels
                            mvarPanelCount += 1
                        Next
                    End If
                End If
            Next
        End If

        ' The count picks the branch. For example, two groups with one panel each gives 2 and the
        ' multi-source path, while one group with one panel gives 1.
        Select Case mvarPanelCount
            Case 0
            Case 1
                ' This guard relies on mvarPanel having been set by the counting loop.
                If mvarPanel Is Nothing Then Exit Sub

                mvarFormSingle = CheckObjectExists(mvarPanel)
                If mvarFormSingle Is Nothing Then
                    mvarIsNewSingle = True
                    mvarFormSingle = New FormQueryStaticReportSingleSource(mvarPanel)
                    ' IsTabChecking stays True while the window is built and shown. It is reset
                    ' only after HideAllDockingContents, so the main form's tab handling does not
                    ' react to those steps.
                    FormMain.MainForm.IsTabChecking = True
                    ' Tab captions are limited to 35 characters plus "...". A 40-character name
                    ' becomes its first 35 characters followed by "...", 38 in all.
                    If MyItem.ItemName.Length > 35 Then
                        mvarFormSingle.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                    Else
                        mvarFormSingle.Text = MyItem.ItemName
                    End If
                    mvarFormSingle.TabText = mvarFormSingle.Text
                    mvarFormSingle.DockAreas = GarroTix.DockingManager.DockAreas.Document
                    mvarFormSingle.DockPadding.All = 0
                    mvarFormSingle.CloseButton = True
                    mvarFormSingle.HideOnClose = False
                    mvarFormSingle.DockPanel = FormMain.MainForm.DockingManager
                    mvarFormSingle.Tag = mvarPanel
                    mvarFormSingle.Show()
                Else
                    mvarFormSingle.Show(FormMain.MainForm.DockingManager)
                    mvarFormSingle.BringToFront()
                End If

                ' The status bar shows the server, database and cube of the single panel, whether
                ' the window is new or reused.
                FormMain.MainForm.SBPanelServer.Text = mvarPanel.ServerName
                FormMain.MainForm.SBPanelDatabase.Text = mvarPanel.DatabaseName
                FormMain.MainForm.SBPanelCube.Text = mvarPanel.CubeName
                FormMain.MainForm.HideAllDockingContents()
                FormMain.MainForm.IsTabChecking = False

                ' The form is refreshed and pending messages are processed before the query, so
                ' the new window is drawn before the wait cursor appears.
                If mvarIsNewSingle Then
                    FormMain.MainForm.Refresh()
                    Application.DoEvents()
                    FormMain.MainForm.Cursor = Cursors.WaitCursor
                    mvarFormSingle.ExecuteQuery(mvarPanel)
                    FormMain.MainForm.Cursor = Cursors.Default
                    ' The menus follow the report's table (its window was shown while IsTabChecking
                    ' kept them from refreshing), so Print and the graph's menu below are enabled.
                    FormMain.MainForm.InitialiseMenuState()
                    ' Any exception from the refresh or the automatic 2D graph is ignored, so the
                    ' report window stays open either way. The graph opens only when its menu is
                    ' enabled and the panel asks for it.
                    Try
                        FormMain.MainForm.Refresh()
                        Application.DoEvents()
                        If FormMain.MainForm.MenuGraph2DDisplay.Enabled AndAlso mvarPanel.Show2DGraph Then FormMain.MainForm.OnMenuGraph2DDisplay(Nothing, EventArgs.Empty)
                    Catch ex As Exception
                    End Try
                End If

            ' Here IsTabChecking is set before the lookup, so it covers both opening a new window
            ' and showing an existing one.
            Case Is > 1
                If MyItem Is Nothing Then Exit Sub

                mvarFormMulti = CheckObjectExists(MyItem)
                FormMain.MainForm.IsTabChecking = True
                If mvarFormMulti Is Nothing Then
                    mvarIsNewMulti = True
                    mvarFormMulti = New FormQueryStaticReportMultiSource(MyItem)
                    If MyItem.ItemName.Length > 35 Then
                        mvarFormMulti.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                    Else
                        mvarFormMulti.Text = MyItem.ItemName
                    End If
                    mvarFormMulti.TabText = mvarFormMulti.Text
                    mvarFormMulti.DockAreas = GarroTix.DockingManager.DockAreas.Document
                    mvarFormMulti.DockPadding.All = 0
                    mvarFormMulti.CloseButton = True
                    mvarFormMulti.HideOnClose = False
                    mvarFormMulti.DockPanel = FormMain.MainForm.DockingManager
                    mvarFormMulti.Tag = MyItem
                    mvarFormMulti.Show()
                Else
                    mvarFormMulti.Show(FormMain.MainForm.DockingManager)
                    mvarFormMulti.BringToFront()
                End If

                FormMain.MainForm.HideAllDockingContents()
                FormMain.MainForm.IsTabChecking = False
                FormMain.MainForm.SBPanelServer.Text = ""
                FormMain.MainForm.SBPanelDatabase.Text = ""
                FormMain.MainForm.SBPanelCube.Text = ""
                FormMain.MainForm.SetPanelStatus("")

                ' Only a newly created multi-source window runs its query. A reused window keeps
                ' its earlier results.
                If mvarIsNewMulti Then
                    FormMain.MainForm.Refresh()
                    Application.DoEvents()
                    FormMain.MainForm.Cursor = Cursors.WaitCursor
                    mvarFormMulti.ExecuteQuery()
                    FormMain.MainForm.Cursor = Cursors.Default
                End If

                ' The status bar is cleared first and then filled from the window's current panel
                ' source, if it has one. This covers both new and reused windows.
                If Not mvarFormMulti.CurrentPanelSource Is Nothing Then
                    If Not mvarFormMulti.CurrentPanelSource.QueryStaticReportPanel Is Nothing Then
                        FormMain.MainForm.SBPanelServer.Text = mvarFormMulti.CurrentPanelSource.QueryStaticReportPanel.ServerName
                        FormMain.MainForm.SBPanelDatabase.Text = mvarFormMulti.CurrentPanelSource.QueryStaticReportPanel.DatabaseName
                        FormMain.MainForm.SBPanelCube.Text = mvarFormMulti.CurrentPanelSource.QueryStaticReportPanel.CubeName
                        If mvarFormMulti.IsTableDisplayEnabled Then
                            ' Builds the progress text from the table source's row count, column
                            ' count and data array length. For example, 10 rows and 4 columns with
                            ' 40 cells produces the rows, columns and cells labels followed by 10,
                            ' 4 and 40.
                            FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & CType(mvarFormMulti.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.RowCount.ToString & " ,"
                            FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_COLUMNS & CType(mvarFormMulti.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.ColumnCount.ToString & " ,"
                            FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_CELLS & CType(mvarFormMulti.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.DataArray.Length.ToString
                        End If
                    End If
                End If

                ' Menus and toolbars follow the window shown, as for a single-panel report.
                FormMain.MainForm.InitialiseMenuState()
                FormMain.MainForm.InitialiseGeneralToolbar()
                FormMain.MainForm.InitialiseApplicationToolbar()
        End Select
    End Sub

    ''' <summary>
    ''' Gives direct access to the list's item collection, so callers add and remove entries on the
    ''' live list.
    ''' </summary>
    Friend ReadOnly Property DataItems() As ListView.ListViewItemCollection
        Get
            Return Me.ListViewControl.Items
        End Get
    End Property

    ''' <summary>
    ''' Holds Nothing until CreateStaticReportFolder has run.
    ''' </summary>
    Friend ReadOnly Property StaticReportDirectoryInfo() As DirectoryInfo
        Get
            Return mvarStaticReportDirectoryInfo
        End Get
    End Property

    ''' <summary>
    ''' Every mouse press first disables all menu items and forgets the last hit entry. Only a press
    ''' on an entry that has a Tag turns them back on, so a right-click on empty space shows a fully
    ''' disabled menu.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim MyItem As ListViewItem

        If Not mvarTooltip Is Nothing Then mvarTooltip.ToolTipText = ""
        mvarSelectedListItem = Nothing

        MenuExecuteItem.Enabled = False
        MenuDelete.Enabled = False
        MenuRename.Enabled = False
        MenuProperties.Enabled = False
        MenuMoveUp.Enabled = False
        MenuMoveDown.Enabled = False

        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        ' The hit test uses the press position, so the menu reflects the entry under the pointer
        ' rather than an older selection.
        MyItem = NodeHitTest(e.X, e.Y)
        If MyItem Is Nothing Then Exit Sub
        If MyItem.Tag Is Nothing Then Exit Sub

        MenuExecuteItem.Enabled = True
        MenuDelete.Enabled = True
        MenuRename.Enabled = True
        MenuProperties.Enabled = True
        ' Move Up is off for the first entry and Move Down is off for the last. With three
        ' entries, the one at index 2 can only move up.
        MenuMoveUp.Enabled = MyItem.Index > 0
        MenuMoveDown.Enabled = MyItem.Index < Me.ListViewControl.Items.Count - 1
        mvarSelectedListItem = MyItem
    End Sub

    ''' <summary>
    ''' When tooltips are turned off in the main form, the text is cleared. Otherwise the text comes
    ''' from the QueryStaticReport under the pointer. Tagged items of any other type get an empty
    ''' tooltip.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim MyItem As ListViewItem
        Dim MyTooltip As String
        Dim MyName As String

        If Not FormMain.MainForm.ShowToolTip Then
            mvarTooltip.ToolTipText = ""
        Else
            MyTooltip = ""
            MyName = ""
            MyItem = NodeHitTest(e.X, e.Y)
            If MyItem Is Nothing Then
                mvarTooltip.ToolTipText = ""
            ElseIf MyItem.Tag Is Nothing Then
                mvarTooltip.ToolTipText = ""
            Else
                If MyItem.Tag.GetType Is GetType(QueryStaticReport) Then
                    MyName = CType(MyItem.Tag, QueryStaticReport).ItemName
                    MyTooltip = CType(MyItem.Tag, QueryStaticReport).ShortTooltip
                End If
                ' The text is assigned only when it differs from the current one, so moving within
                ' the same item does not reset the tooltip on every mouse move.
                If MyTooltip <> mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = MyTooltip
            End If
        End If
    End Sub

    ''' <summary>
    ''' The popup opens on button release at the pointer. The position is converted from list view
    ''' coordinates to screen coordinates.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            PopupMenu.Show(Me.ListViewControl.PointToScreen(New Point(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' Starts a copy drag for a left-button drag of an item that carries a QueryStaticReport. Any
    ''' other button or Tag does nothing.
    ''' </summary>
    Protected Overrides Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs)
        Dim MyData As DataObject
        Dim MyEffect As DragDropEffects
        Dim MyItem As ListViewItem

        If e.Button <> MouseButtons.Left Then Exit Sub

        If e.Item.GetType Is GetType(ListViewItem) Then
            MyItem = CType(e.Item, ListViewItem)
            If MyItem.Tag Is Nothing Then Exit Sub
            If Not MyItem.Tag.GetType Is GetType(QueryStaticReport) Then Exit Sub

            MyData = New DataObject
            MyEffect = DragDropEffects.Copy
            ' The data is stored under the Tag's runtime type, so a drop target retrieves it by
            ' asking for the QueryStaticReport type.
            MyData.SetData(MyItem.Tag.GetType, MyItem.Tag)
            Me.ListViewControl.DoDragDrop(MyData, MyEffect)
        End If
    End Sub

    Protected Overrides Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Asks for confirmation for each selected report, deletes its file, and removes the entry only
    ''' when the file existed. If the file is already gone, the entry stays listed. Any exception
    ''' ends the loop silently, and the list refresh and label update below still run.
    ''' </summary>
    Friend Sub MenuDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuDelete.Click
        Dim MyItem As ListViewItem
        Dim MyFileName As String
        Dim MyReport As QueryStaticReport

        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        Try
            If Me.ListViewControl.SelectedItems.Count > 0 Then
                For Each MyItem In Me.ListViewControl.SelectedItems
                    If Not MyItem.Tag Is Nothing Then
                        If MyItem.Tag.GetType Is GetType(QueryStaticReport) Then
                            MyReport = CType(MyItem.Tag, QueryStaticReport)
                            MyFileName = MyReport.ItemFile
                            If MessageBox.Show("'" & MyReport.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_DELETE_PERMANENTLY, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                If File.Exists(MyFileName) Then
                                    File.Delete(MyFileName)
                                    Me.ListViewControl.Items.Remove(MyItem)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        ' This runs after the Try, so the explorer labels follow the new item count even if a
        ' deletion failed.
        Me.ListViewControl.Refresh()
        UpdateButtonStatus()
    End Sub

    Private Sub MenuMoveDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveDown.Click
        MoveUpDown(False)
    End Sub

    Private Sub MenuMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveUp.Click
        MoveUpDown(True)
    End Sub

    Private Sub MenuProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuProperties.Click
    End Sub

    ''' <summary>
    ''' Renames both the report's file and the report object through the rename dialog. If the
    ''' object rename fails, the file rename is undone so the two stay matched.
    ''' </summary>
    Friend Sub MenuRename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRename.Click
        Dim MyErrorInfo As VirtualErrorInfoBase
        Dim MyDialog As DialogRenameItem
        Dim MyItem As ListViewItem
        Dim MyMessage As String
        Dim MyNames As StringCollection
        Dim MyNewFile As String
        Dim MyNewName As String
        Dim MyOldFile As String
        Dim MyOldName As String
        Dim MyReport As QueryStaticReport

        ' The rename acts on the entry recorded by the last mouse press. With no such entry, the
        ' menu click does nothing.
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub

        MyOldName = ""
        MyNewName = ""
        MyMessage = ""
        MyOldFile = ""
        MyNewFile = ""

        If Not mvarSelectedListItem.Tag.GetType Is GetType(QueryStaticReport) Then Exit Sub

        MyReport = CType(mvarSelectedListItem.Tag, QueryStaticReport)
        MyOldName = MyReport.ItemName

        ' All current report names are collected for the dialog, which receives them along with
        ' the old name.
        MyNames = New StringCollection
        If Me.ListViewControl.Items.Count > 0 Then
            For Each MyItem In Me.ListViewControl.Items
                If Not MyItem.Tag Is Nothing Then
                    If MyItem.Tag.GetType Is GetType(QueryStaticReport) Then MyNames.Add(CType(MyItem.Tag, QueryStaticReport).ItemName)
                End If
            Next
        End If

        If MyOldName = "" Then Exit Sub

        MyDialog = New DialogRenameItem(MyOldName, MyNames)
        MyDialog.ShowDialog()
        If MyDialog.DialogOk Then MyNewName = MyDialog.NewName
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing

        If MyNewName Is Nothing Then Exit Sub
        If MyNewName = "" Then Exit Sub
        ' Case is ignored here, so changing only the letter case, such as Sales to SALES, is
        ' treated as no change and nothing is renamed.
        If MyNewName.ToUpper.Equals(MyOldName.ToUpper) Then Exit Sub

        ' Any exception within this block ends the rename without a message.
        Try
            If Not MyReport Is Nothing Then
                MyOldFile = MyReport.ItemFile
                ' The new file is placed in the report's own ItemLocation with the
                ' .staticReport-cfg extension, the same naming GetStaticReportName uses.
                MyNewFile = MyReport.ItemLocation & "\"
                MyNewFile &= MyNewName
                MyNewFile &= ".staticReport-cfg"
                If File.Exists(MyOldFile) Then
                    ' An existing target file stops the rename before anything is moved.
                    If File.Exists(MyNewFile) Then
                        MyMessage = "Static Report " & vbCrLf
                        MyMessage = MyMessage & "'" & MyNewFile & "'" & vbCrLf
                        MyMessage &= "already exists. " & vbCrLf
                        MyMessage &= "Cannot rename the query."
                        MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    ' The file is moved and ItemFile updated before MyReport.Rename runs, so that
                    ' method sees the new path.
                    Rename(MyOldFile, MyNewFile)
                    MyReport.ItemFile = MyNewFile
                    MyErrorInfo = Nothing
                    If MyReport.Rename(MyNewName, MyErrorInfo) Then
                        mvarSelectedListItem.Text = MyNewName
                        mvarSelectedListItem.Tag = MyReport
                    Else
                        ' On failure the file is moved back and ItemFile is restored, which
                        ' returns both to their state before the rename.
                        Rename(MyNewFile, MyOldFile)
                        MyReport.ItemFile = MyOldFile
                        MyMessage = "Cannot rename the query."
                        MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    MyMessage = "Query " & vbCrLf
                    MyMessage = MyMessage & "'" & MyOldFile & "'" & vbCrLf
                    MyMessage &= "doesn't exists. " & vbCrLf
                    MyMessage &= "Cannot rename the query."
                    MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnMenuExecuteItem(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExecuteItem.Click
    End Sub

End Class
End Namespace
