' Removes query dashboard, solution and static report nodes from the main panel, refreshes the
' localized menu and default node captions, builds the popup menu items and header icons, and
' moves a node within its level. The three RemoveNode overloads share one flow: a read-only check
' that a master licence turns into a warning, a two-level search of MainPanel.SuperLevels that
' matches each node's Tag by exact type and upper-cased name, and then removal, repaint and
' mvarStartPage.SaveReport(True). ResetLocalization depends on RepName, WorName and ConName
' holding the caption last applied, so that a caption still at its default can be recognised and
' replaced. It also sets Text on items that PreparePopupMenu creates, so those items must exist
' before it runs. MoveUpDown swaps a node for its clone at a shifted index and saves the
' collection that matches the node type.
Imports System
Imports System.Drawing
Imports Cydalio.SuperLibrary
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.Connectors.MSOlap80.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.NonGeneratedConstants
Imports System.IO
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Common.Licensing.License
Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage
    Inherits GarroTix.DockingManager.DockContent

#Region " Repository Item events "

    ''' <summary>
    ''' Strips the extension by text replacement on FileInfo.Name, case-sensitive because of
    ''' CompareMethod.Binary. For example, a Name of "Sales.CPR" with an Extension of ".CPR" gives
    ''' "Sales". Because the extension comes from the same name, its case always matches.
    ''' </summary>
    Private Function GetFileNameWithoutExtension(ByVal MyRepositoryFile As Compatibility.RepositoryFile) As String
        'NOTE: Glitch n fec HRFile..GetFileNameWithoutExtension ne vrn ime faja preko extenzije........ 
        'especially if extension is in Caps!!!!!!!!!!!!!
        Dim stRetVal As String = ""
        stRetVal = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "", 1, , CompareMethod.Binary)
        Return stRetVal
    End Function

    ''' <summary>
    ''' Looks for the dashboard among the nodes of the categorical group levels. A node matches when
    ''' its ItemName is equal ignoring case (both sides go through ToUpper) and its Type is equal.
    ''' The first match is removed and the report collection is saved. MyItem is passed ByRef but is
    ''' only read.
    ''' </summary>
    Friend Sub RemoveNode(ByRef MyItem As AdomdInterop.Solutions.QueryDashBoard)
        Dim ItemFound As Boolean
        Dim MySuperLevel As SuperLevel
        Dim MySuperNode As SuperNode

        ' In read-only mode, a master licence only shows MasterWarning and then goes on with the
        ' removal. Any other licence shows ReadOnlyMode and leaves without changing anything.
        If IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False") = True Then
            'rem 2014-08-27 LIC
            If FormMain.MainForm.IsMasterLicence = True Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If

        If MainPanel.SuperLevels Is Nothing Then Exit Sub
        If MainPanel.SuperLevels.Count <= 0 Then Exit Sub

        'Delete the node
        MySuperNode = Nothing
        MySuperLevel = Nothing
        ' Both loop variables are declared outside the loops, so after an Exit For they still hold
        ' the matched level and node. If the loops run to the end, they hold the last items
        ' visited, not Nothing. That is why ItemFound, and not a Nothing check, decides whether a
        ' match was found.
        For Each MySuperLevel In MainPanel.SuperLevels
            ' Only categorical group levels that have at least one node are searched. Nodes in
            ' other level types are never removed here.
            If MySuperLevel.SuperNodes IsNot Nothing AndAlso MySuperLevel.SuperNodes.Count > 0 AndAlso MySuperLevel.LevelType = SuperLevelTypeEnum.CategoricalGroup Then
                For Each MySuperNode In MySuperLevel.SuperNodes
                    'NOTE v ControlPanel Explorer svi nodovi imaju Tag sa cijelim objektom
                    If MySuperNode.Tag IsNot Nothing AndAlso MySuperNode.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryDashBoard) Then
                        If CType(MySuperNode.Tag, AdomdInterop.Solutions.QueryDashBoard).ItemName.ToUpper.Equals(MyItem.ItemName.ToUpper) AndAlso _
                            CType(MySuperNode.Tag, AdomdInterop.Solutions.QueryDashBoard).Type = MyItem.Type Then
                            ItemFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            ' A second Exit For is needed, because the inner Exit For only leaves the node loop.
            If ItemFound Then Exit For
        Next

        'Exit if no Item found
        If ItemFound = False Then Exit Sub

        'Exit if no valid node
        If MySuperNode Is Nothing Then Exit Sub

        'Exit if no valid level
        If MySuperLevel Is Nothing Then Exit Sub

        ' Removal runs after both loops have exited. Any failure while removing, repainting or
        ' saving is handed to Ostalo.E.
        Try

            ' Removal happens after both loops have ended, so the collection is not changed while
            ' For Each is still walking it.
            MySuperLevel.SuperNodes.Remove(MySuperNode)
            Me.Refresh()
            mvarStartPage.SaveReport(True)
        Catch ex As Exception

            Ostalo.E(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the dashboard overload, but a solution matches only when its own ItemName and
    ''' its Project's ItemName are both equal ignoring case. Two solutions with the same name in
    ''' different projects therefore stay apart.
    ''' </summary>
    Friend Sub RemoveNode(ByRef MyItem As AdomdInterop.Solutions.Solution)
        Dim ItemFound As Boolean
        Dim MySuperLevel As SuperLevel
        Dim MySuperNode As SuperNode

        IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False")
        If IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False") = True Then
            'rem 2014-08-27 LIC
            If FormMain.MainForm.IsMasterLicence = True Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If

        ' A missing or empty level list leaves without an error, as in the other overloads.
        If MainPanel.SuperLevels Is Nothing Then Exit Sub
        If MainPanel.SuperLevels.Count <= 0 Then Exit Sub

        'Delete the node
        MySuperLevel = Nothing
        MySuperNode = Nothing
        For Each MySuperLevel In MainPanel.SuperLevels
            If MySuperLevel.SuperNodes IsNot Nothing AndAlso MySuperLevel.SuperNodes.Count > 0 AndAlso MySuperLevel.LevelType = SuperLevelTypeEnum.CategoricalGroup Then
                For Each MySuperNode In MySuperLevel.SuperNodes
                    'NOTE v ControlPanel Explorer svi nodovi imaju Tag sa cijelim objektom
                    If MySuperNode.Tag IsNot Nothing AndAlso MySuperNode.Tag.GetType Is GetType(AdomdInterop.Solutions.Solution) Then
                        ' Project must be set on both the tagged solution and MyItem; a Nothing
                        ' Project throws here, outside the Try, and goes back to the caller.
                        If CType(MySuperNode.Tag, AdomdInterop.Solutions.Solution).ItemName.ToUpper.Equals(MyItem.ItemName.ToUpper) AndAlso _
                            CType(MySuperNode.Tag, AdomdInterop.Solutions.Solution).Project.ItemName.ToUpper.Equals(MyItem.Project.ItemName.ToUpper) Then
                            ItemFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            If ItemFound Then Exit For
        Next

        'Exit if no Item found
        If ItemFound = False Then Exit Sub

        'Exit if no valid node
        If MySuperNode Is Nothing Then Exit Sub

        'Exit if no valid level
        If MySuperLevel Is Nothing Then Exit Sub

        Try

            ' Removing a solution node is also saved through SaveReport, the same call the other
            ' overloads use.
            MySuperLevel.SuperNodes.Remove(MySuperNode)
            Me.Refresh()
            mvarStartPage.SaveReport(True)
        Catch ex As Exception

            Ostalo.E(ex)

        End Try


    End Sub

    ''' <summary>
    ''' A static report matches on ItemName alone, ignoring case. No type or project is compared, so
    ''' the first report with that name in any categorical level is the one removed.
    ''' </summary>
    Friend Sub RemoveNode(ByRef MyItem As AdomdInterop.Solutions.StaticReport)
        Dim ItemFound As Boolean
        Dim MySuperLevel As SuperLevel
        Dim MySuperNode As SuperNode

        If IsControlPanelReadOnly(FormMain.MainForm.CPConfiguration.ControlPanel, Nothing, "False") = True Then
            'rem 2014-08-27 LIC
            If FormMain.MainForm.IsMasterLicence = True Then
                MasterWarning()
            Else
                ReadOnlyMode()
                Exit Sub
            End If
        End If

        If MainPanel.SuperLevels Is Nothing Then Exit Sub
        If MainPanel.SuperLevels.Count <= 0 Then Exit Sub

        'Delete the node
        MySuperLevel = Nothing
        MySuperNode = Nothing
        For Each MySuperLevel In MainPanel.SuperLevels
            If MySuperLevel.SuperNodes IsNot Nothing AndAlso MySuperLevel.SuperNodes.Count > 0 AndAlso MySuperLevel.LevelType = SuperLevelTypeEnum.CategoricalGroup Then
                For Each MySuperNode In MySuperLevel.SuperNodes
                    'NOTE v ControlPanel Explorer svi nodovi imaju Tag sa cijelim objektom
                    If MySuperNode.Tag IsNot Nothing AndAlso MySuperNode.Tag.GetType Is GetType(AdomdInterop.Solutions.StaticReport) Then
                        ' ToUpper on both names makes "sales" and "SALES" count as the same
                        ' report.
                        If CType(MySuperNode.Tag, AdomdInterop.Solutions.StaticReport).ItemName.ToUpper.Equals(MyItem.ItemName.ToUpper) Then
                            ItemFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            If ItemFound Then Exit For
        Next

        'Exit if no Item found
        If ItemFound = False Then Exit Sub

        'Exit if no valid node
        If MySuperNode Is Nothing Then Exit Sub

        'Exit if no valid level
        If MySuperLevel Is Nothing Then Exit Sub

        Try

            MySuperLevel.SuperNodes.Remove(MySuperNode)
            Me.Refresh()
            mvarStartPage.SaveReport(True)
        Catch ex As Exception

            Ostalo.E(ex)

        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Applies the current CubePlayerLocalization resources to the form title, tab text and every
    ''' popup menu item. A default node caption is renamed only when it still reads as the English
    ''' default, the caption stored last time, or the current resource. Captions renamed by the user
    ''' are left alone. Any exception is handed to Ostalo.E and stops the remaining assignments.
    ''' </summary>
    Friend Sub ResetLocalization()
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DOCKING_CONTENT_START_PAGE
            TabText = My.Resources.CubePlayerLocalization.DOCKING_CONTENT_START_PAGE
            MenuConnectToWorkspace.Text = My.Resources.CubePlayerLocalization.MENU_CONNECT_TO_WORKSPACE
            MenuAddNewConnection.Text = My.Resources.CubePlayerLocalization.MENU_NEW_CONNECTION
            MenuAddExistingWorkspace.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_OPEN_PROJECT
            MenuLoadWorkspace.Text = My.Resources.CubePlayerLocalization.MENU_LOAD_IN_WORKSPACE
            MenuExecuteItem.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            MenuRename.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
            MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
            MenuMoveLeft.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_LEFT
            MenuMoveRight.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_RIGHT
            MenuRefresh.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REFRESH
            MenuOptions.Text = My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS
            MenuCopyStyle.Text = My.Resources.CubePlayerLocalization.ELEMENT_COPY_STYLE
            MenuPasteStyle.Text = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_STYLE
            MenuCopy.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_COPY
            MenuPaste.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_PASTE
            MenuNew.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_NEW
            MenuNewGroup.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_NEW_REPORT_GROUP
            MenuNewConnection.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_NEW_CONNECTION
            MenuOptionsBlue.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_BLUE
            MenuOptionsGreen.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_GREEN
            MenuOptionsGrey.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_GREY
            MenuOptionsRed.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_RED
            MenuOptionsViolet.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_VIOLET
            MenuOptionsWhite.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_WHITE
            MenuOptionsMore.Text = My.Resources.CubePlayerLocalization.MENU_CONTROL_PANEL_STYLE_MORE
            MenuOpenWith.Text = My.Resources.CubePlayerLocalization.Z00127_OPEN_WITH
            MenuBrowse.Text = My.Resources.CubePlayerLocalization.Z00128_BROWSE
            ' Example: a caption of "Connections" takes the new resource text, and ConName stores
            ' it. On the next language change, that caption is recognised through ConName even
            ' though it is no longer "Connections".
            If SNDefaultConnection.Caption = "Connections" Or SNDefaultConnection.Caption = ConName Or SNDefaultConnection.Caption = My.Resources.CubePlayerLocalization.Z000027_START_CONNECTIONS Then
                SNDefaultConnection.Caption = My.Resources.CubePlayerLocalization.Z000027_START_CONNECTIONS
                ConName = My.Resources.CubePlayerLocalization.Z000027_START_CONNECTIONS
            End If
            If SNDefaultWorkspace.Caption = "Workspaces" Or SNDefaultWorkspace.Caption = WorName Or SNDefaultWorkspace.Caption = My.Resources.CubePlayerLocalization.Z000027_START_WS Then
                SNDefaultWorkspace.Caption = My.Resources.CubePlayerLocalization.Z000027_START_WS
                WorName = My.Resources.CubePlayerLocalization.Z000027_START_WS
            End If

            ' Only the first node of each categorical group level is checked for the reports
            ' caption. Each such level is expected to have at least one node, because
            ' SuperNodes(0) on an empty level throws into the Catch.
            For Each SuperL As SuperLevel In MainPanel.SuperLevels
                If SuperL.LevelType = SuperLevelTypeEnum.CategoricalGroup Then
                    If SuperL.SuperNodes(0).Caption = "Reports" Or SuperL.SuperNodes(0).Caption = RepName Or SuperL.SuperNodes(0).Caption = My.Resources.CubePlayerLocalization.Z000027_START_REPORTS Then
                        SuperL.SuperNodes(0).Caption = My.Resources.CubePlayerLocalization.Z000027_START_REPORTS
                    End If
                End If
            Next
            ' RepName is updated after the loop whether or not any caption matched. ConName and
            ' WorName change only inside their matching branch.
            RepName = My.Resources.CubePlayerLocalization.Z000027_START_REPORTS
            ' Both editions disable the same two items, New Connection and Connect To Workspace.
            If FormMain.MainForm.ProductEdition = ProductLevelEnum.CPUDM Then
                MenuAddNewConnection.Enabled = False
                MenuConnectToWorkspace.Enabled = False
            ElseIf FormMain.MainForm.ProductEdition = ProductLevelEnum.CPStat Then
                MenuAddNewConnection.Enabled = False
                MenuConnectToWorkspace.Enabled = False
            End If
        Catch ex As Exception

            Ostalo.E(ex)

        End Try
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Gives the same value as RepName, read and written without any extra logic. The other two
    ''' properties do the same for WorName and ConName.
    ''' </summary>
    Private Property mRepName() As String
        Get
            Return RepName
        End Get
        Set(ByVal Value As String)
            RepName = Value
        End Set
    End Property

    Private Property mWorName() As String
        Get
            Return WorName
        End Get
        Set(ByVal Value As String)
            WorName = Value
        End Set
    End Property

    Private Property mConName() As String
        Get
            Return ConName
        End Get
        Set(ByVal Value As String)
            ConName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Creates the context menu items with English placeholder text, which ResetLocalization
    ''' replaces with resources. Images are attached, the colour items are grouped under Options,
    ''' and New Connection is disabled for two editions.
    ''' </summary>
    Private Sub PreparePopupMenu()
        MenuConnectToWorkspace = New Windows.Forms.ToolStripMenuItem("Connect To Workspace")
        MenuAddNewConnection = New Windows.Forms.ToolStripMenuItem("New Connection...")
        MenuAddExistingWorkspace = New Windows.Forms.ToolStripMenuItem("Add Existing Workspace...")
        MenuLoadWorkspace = New Windows.Forms.ToolStripMenuItem("Load in Workspace")
        MenuExecuteItem = New Windows.Forms.ToolStripMenuItem("Run in workspace")
        MenuMoveLeft = New Windows.Forms.ToolStripMenuItem("Move Left")
        MenuMoveRight = New Windows.Forms.ToolStripMenuItem("Move Right")
        MenuDelete = New Windows.Forms.ToolStripMenuItem("Delete")
        MenuRename = New Windows.Forms.ToolStripMenuItem("Rename")
        MenuProperties = New Windows.Forms.ToolStripMenuItem("Properties...")
        MenuRefresh = New Windows.Forms.ToolStripMenuItem("Refresh")
        MenuOptions = New Windows.Forms.ToolStripMenuItem("Options...")
        MenuCopyStyle = New Windows.Forms.ToolStripMenuItem("Copy Style")
        MenuPasteStyle = New Windows.Forms.ToolStripMenuItem("Paste Style")
        MenuCopy = New Windows.Forms.ToolStripMenuItem("Copy")
        MenuPaste = New Windows.Forms.ToolStripMenuItem("Paste")
        MenuOptionsBlue = New Windows.Forms.ToolStripMenuItem("Blue")
        MenuOptionsGreen = New Windows.Forms.ToolStripMenuItem("Green")
        MenuOptionsGrey = New Windows.Forms.ToolStripMenuItem("Grey")
        MenuOptionsRed = New Windows.Forms.ToolStripMenuItem("Red")
        MenuOptionsViolet = New Windows.Forms.ToolStripMenuItem("Violet")
        MenuOptionsWhite = New Windows.Forms.ToolStripMenuItem("White")
        MenuOptionsMore = New Windows.Forms.ToolStripMenuItem("More...")
        MenuOpenWith = New Windows.Forms.ToolStripMenuItem("OpenWith")
        MenuBrowse = New Windows.Forms.ToolStripMenuItem("Browse...")
        MenuEdit = New Windows.Forms.ToolStripMenuItem("Edit...")

        ' Images are taken by position from FormMain.MainForm.ImageList16. The highest index used
        ' is 118, so the list must hold at least 119 images. Copy and Copy Style share an image,
        ' as do Paste and Paste Style.
        MenuAddNewConnection.Image = FormMain.MainForm.ImageList16.Images(110)
        MenuConnectToWorkspace.Image = FormMain.MainForm.ImageList16.Images(109)
        MenuAddExistingWorkspace.Image = FormMain.MainForm.ImageList16.Images(2)
        MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)
        MenuProperties.Image = FormMain.MainForm.ImageList16.Images(30)
        MenuRefresh.Image = FormMain.MainForm.ImageList16.Images(29)
        MenuExecuteItem.Image = FormMain.MainForm.ImageList16.Images(106)
        MenuMoveLeft.Image = FormMain.MainForm.ImageList16.Images(60)
        MenuMoveRight.Image = FormMain.MainForm.ImageList16.Images(61)
        MenuOptions.Image = FormMain.MainForm.ImageList16.Images(40)
        MenuCopyStyle.Image = FormMain.MainForm.ImageList16.Images(24)
        MenuPasteStyle.Image = FormMain.MainForm.ImageList16.Images(25)
        MenuCopy.Image = FormMain.MainForm.ImageList16.Images(24)
        MenuPaste.Image = FormMain.MainForm.ImageList16.Images(25)
        ' MenuNewGroup and MenuNewConnection are not created in this method, so they must already
        ' exist when it runs.
        MenuNewGroup.Image = FormMain.MainForm.ImageList16.Images(118)
        MenuNewConnection.Image = FormMain.MainForm.ImageList16.Images(110)

        ' The Options submenu holds six colour items, a separator and More..., in that order.
        MenuOptions.DropDownItems.Add(MenuOptionsBlue)
        MenuOptions.DropDownItems.Add(MenuOptionsGreen)
        MenuOptions.DropDownItems.Add(MenuOptionsGrey)
        MenuOptions.DropDownItems.Add(MenuOptionsRed)
        MenuOptions.DropDownItems.Add(MenuOptionsViolet)
        MenuOptions.DropDownItems.Add(MenuOptionsWhite)
        MenuOptions.DropDownItems.Add(New Windows.Forms.ToolStripSeparator)
        MenuOptions.DropDownItems.Add(MenuOptionsMore)

        ' Only New Connection is disabled here. ResetLocalization also disables Connect To
        ' Workspace for the same editions.
        If FormMain.MainForm.ProductEdition = ProductLevelEnum.CPUDM Then
            MenuAddNewConnection.Enabled = False
        ElseIf FormMain.MainForm.ProductEdition = ProductLevelEnum.CPStat Then
            MenuAddNewConnection.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Chooses one of three header icons: one when there is no StartPage, one when its ItemLocation
    ''' is read-only, and one otherwise. The same icon is set on the panel header, the form icon and
    ''' the main form's start page tool button.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        If StartPage Is Nothing Then
            ' Bitmap.FromHicon turns the icon's handle into a bitmap, because PanelTop.Image needs
            ' an Image rather than an Icon.
            PanelTop.Image = Bitmap.FromHicon(My.Resources.KontrolniPanelPlavi.Handle)
            Me.Icon = My.Resources.KontrolniPanelPlavi
        ElseIf Me.IsControlPanelReadOnly(StartPage.ItemLocation, Nothing, Nothing) = True Then
            PanelTop.Image = Bitmap.FromHicon(My.Resources.KontrolniPanelCrveni.Handle)
            Me.Icon = My.Resources.KontrolniPanelCrveni
        Else
            PanelTop.Image = Bitmap.FromHicon(My.Resources.KontrolniPanelZeleni.Handle)
            Me.Icon = My.Resources.KontrolniPanelZeleni
        End If
        FormMain.MainForm.ToolButtonStartPage.LargeImage = PanelTop.Image
        ' Refreshing the docking manager repaints the tab and the tool button so the new icon
        ' appears at once.
        FormMain.MainForm.DockingManager.Refresh()
    End Sub

    ''' <summary>
    ''' Moves a node one place by removing it and inserting a clone of it. The index is read before
    ''' the removal. Example: in [A,B,C,D,E], moving C (index 2) down removes it, giving [A,B,D,E],
    ''' and inserts the clone at 3, giving [A,B,D,C,E]. Moving it up inserts at 1, giving
    ''' [A,C,B,D,E]. The first node moved up or the last node moved down gives an index outside the
    ''' collection.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean, ByVal MyNode As SuperNode)
        Dim MyNewNode As SuperNode
        Dim MyNewIndex As Integer

        If MyNode Is Nothing Then Exit Sub
        If MyNode.SuperLevel Is Nothing Then Exit Sub
        If MyNode.SuperLevel.SuperNodes.Count = 0 Then Exit Sub

        'Locate this node in parent collection
        MyNewIndex = MyNode.Index

        'Get new restructured node
        MyNewNode = MyNode.Clone
        ' Removal and insertion go through the clone's SuperLevel, not MyNode's, so the clone must
        ' carry a level that contains MyNode.
        If MyNewNode Is Nothing Then Exit Sub
        If MyNewNode.SuperLevel Is Nothing Then Exit Sub
        If MyNewNode.SuperLevel.SuperNodes.Count = 0 Then Exit Sub

        'Remove from Parent
        MyNewNode.SuperLevel.SuperNodes.Remove(MyNode)

        'Add new node back to parent
        If MoveUp Then
            MyNewNode.SuperLevel.SuperNodes.Insert(MyNewIndex - 1, MyNewNode)
        Else
            MyNewNode.SuperLevel.SuperNodes.Insert(MyNewIndex + 1, MyNewNode)
        End If

        ' Only the collection that matches the node type is saved. Other node types are reordered
        ' on screen but not saved.
        Select Case MyNewNode.SuperNodeType
            Case SuperNodeTypeEnum.Connection
                mvarStartPage.SaveConnection(True)
            Case SuperNodeTypeEnum.StaticReport, SuperNodeTypeEnum.Report
                mvarStartPage.SaveReport(True)
            Case SuperNodeTypeEnum.Workspace
                mvarStartPage.SaveWorkspace(True)
        End Select

        ' Invalidate(True) repaints MainPanel and its child controls so the new order shows.
        Me.MainPanel.Invalidate(True)

    End Sub

End Class
End Namespace
