' Builds the context menu and the repository tree for this local-files explorer, and keeps both in
' line with the product edition and the UI language; it is compiled only when TARGET_DB is not
' "SS2K". InitialiseControlState creates the menu items and their popup order once, then fills the
' tree. InitialiseControlStateAfterInit fills the tree alone, and ResetLocalization uses it after
' clearing the nodes when the language changes. Each repository becomes a root node tagged with
' its LocalRepository, and each valid folder becomes a child carrying a placeholder node. Every
' path ends in SetEditionRestrictionsLR, so menu visibility always reflects the current edition.
Option Strict On
Option Explicit On

#If TARGET_DB <> "SS2K" Then

Imports GarroTix.SP.CP.Connector
Imports GarroTix.Common

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class LocalFilesRepostioryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region " >>> Variables "




#End Region

#Region " >>> Methods "

    ''' <summary>
    ''' First-time setup: the menu items must exist before SetEditionRestrictionsLR and
    ''' ResetLocalization touch them, and most of them are used there without null checks.
    ''' </summary>
    Friend Sub InitialiseControlState()
        ' The tree shares the main form's 16-pixel image list, so every image index used for nodes
        ' and menu images below refers to that list.
        Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16

        ' Captions start in English. ResetLocalization later overwrites them with resource text,
        ' including the "F5", "Del", "F2" and "F3" prefixes.
        Me.MenuDelete = New System.Windows.Forms.ToolStripMenuItem("Delete")
        Me.MenuExecute = New System.Windows.Forms.ToolStripMenuItem("Run")
        Me.MenuRefresh = New System.Windows.Forms.ToolStripMenuItem("Refresh")
        Me.MenuDefault = New System.Windows.Forms.ToolStripMenuItem("Set as default")
        Me.MenuNewFolder = New System.Windows.Forms.ToolStripMenuItem("New Folder")
        Me.MenuExport = New System.Windows.Forms.ToolStripMenuItem("Export to Catalog...")
        Me.MenuImport = New System.Windows.Forms.ToolStripMenuItem("Import...")
        Me.MenuRegister = New System.Windows.Forms.ToolStripMenuItem("Register...")
        Me.MenuCut = New System.Windows.Forms.ToolStripMenuItem("Cut")
        Me.MenuCopy = New System.Windows.Forms.ToolStripMenuItem("Copy")
        Me.MenuPaste = New System.Windows.Forms.ToolStripMenuItem("Paste")
        Me.MenuRename = New System.Windows.Forms.ToolStripMenuItem("Rename")
        Me.MenuExportToMaster = New System.Windows.Forms.ToolStripMenuItem("Export to Master Catalog...")
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem("Edit...")
        Me.MenuOpenWith = New System.Windows.Forms.ToolStripMenuItem("OpenWith...")
        Me.MenuBrowse = New System.Windows.Forms.ToolStripMenuItem("Browse...")
        Me.MenuFileContent = New System.Windows.Forms.ToolStripMenuItem("FileContent...")

        ' Only some items get an image. Default, Edit, Open With, Browse and File Content have
        ' none, and Export and Export to Master share the same index.
        MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        MenuExecute.Image = FormMain.MainForm.ImageList16.Images(106)
        MenuRefresh.Image = FormMain.MainForm.ImageList16.Images(29)

        MenuNewFolder.Image = FormMain.MainForm.ImageList16.Images(0)
        MenuExport.Image = FormMain.MainForm.ImageList16.Images(174)
        MenuImport.Image = FormMain.MainForm.ImageList16.Images(175)
        MenuRegister.Image = FormMain.MainForm.ImageList16.Images(4)

        MenuCut.Image = FormMain.MainForm.ImageList16.Images(23)
        MenuCopy.Image = FormMain.MainForm.ImageList16.Images(24)
        MenuPaste.Image = FormMain.MainForm.ImageList16.Images(25)
        MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)
        MenuExportToMaster.Image = FormMain.MainForm.ImageList16.Images(174)


        ' These items start disabled. Of them, only Open With is enabled again in this file, in
        ' the last branch of SetEditionRestrictionsLR.
        MenuDelete.Enabled = False
        MenuExecute.Enabled = False
        MenuRefresh.Enabled = False
        MenuDefault.Enabled = False
        MenuNewFolder.Enabled = False
        MenuOpenWith.Enabled = False

        ' The order of Add calls is the visible menu order. Separators are new objects each time
        ' because a ToolStripItem can belong to only one collection.
        PopupMenu.Items.Add(MenuDefault)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuNewFolder)
        PopupMenu.Items.Add(MenuExecute)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuExport)
        PopupMenu.Items.Add(MenuExportToMaster)
        PopupMenu.Items.Add(MenuImport)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuCopy)
        PopupMenu.Items.Add(MenuPaste)
        ' The LIGHT, ENTERPRISE and MASTER branches are empty, so this separator is added only for
        ' any other edition value. The same pattern appears again after File Content.
        If FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.LIGHT Then
        ElseIf FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.ENTERPRISE Then
        ElseIf FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.MASTER Then
        Else
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        End If

        PopupMenu.Items.Add(MenuEdit)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuRename)
        PopupMenu.Items.Add(MenuDelete)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuRegister)
        ' MenuOpenWith_Sep is added as it is, because this method does not create it.
        ' SetEditionRestrictionsLR later sets its Visible property directly.
        PopupMenu.Items.Add(MenuOpenWith_Sep)
        PopupMenu.Items.Add(MenuOpenWith)
        PopupMenu.Items.Add(MenuBrowse)
        PopupMenu.Items.Add(MenuFileContent)
        If FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.LIGHT Then
        ElseIf FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.ENTERPRISE Then
        ElseIf FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.MASTER Then
        Else
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        End If
        ' Refresh is always the last entry, whatever the edition.
        PopupMenu.Items.Add(MenuRefresh)

        ' Any exception while building the repository roots is caught and ignored. Nodes added
        ' before the failure stay in the tree, and the master catalog and edition steps below
        ' still run.
        Try
            If Not FormMain.MainForm.CPConfiguration Is Nothing Then
                If Not FormMain.MainForm.CPConfiguration.LocalRepositories Is Nothing Then
                    If FormMain.MainForm.CPConfiguration.LocalRepositories.Count > 0 Then
                        ' ENTERPRISE shows a single repository; every other edition shows all
                        ' configured repositories, in collection order.
                        If FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.ENTERPRISE Then
                            Dim item As LocalRepository
                            Dim RootNode As System.Windows.Forms.TreeNode

                            ' The loop stops at the first repository whose DisplayName equals
                            ' "LocalRepository". If none matches, no local root is added at all.
                            For Each item In FormMain.MainForm.CPConfiguration.LocalRepositories
                                ' Display only the LocalRepository folder
                                If item.DisplayName = "LocalRepository" Then
                                    ' The same image index is given for the unselected and
                                    ' selected states, so the root icon does not change when the
                                    ' node is selected.
                                    RootNode = New System.Windows.Forms.TreeNode(item.DisplayName, 164, 164)
                                    RootNode.Tag = item

                                    ' This underlines the repository whose location is the
                                    ' configured root folder, comparing case-insensitively. A
                                    ' missing DisplayLocation or RootFolder counts as no match,
                                    ' so the node is shown with the regular font.
                                    If Not item.DisplayLocation Is Nothing AndAlso String.Equals(item.DisplayLocation, FormMain.MainForm.CPConfiguration.RootFolder, System.StringComparison.CurrentCultureIgnoreCase) Then
                                        ' A new Font is derived from the tree's font for every
                                        ' node, so each root carries its own font instance.
                                        RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Underline)
                                    Else
                                        RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Regular)
                                    End If

                                    ' Folders are attached before the root joins the tree, so the
                                    ' whole branch appears in one Add.
                                    AddLocalRepositoryFolders(item, RootNode)

                                    TreeViewControl.Nodes.Add(RootNode)
                                    ' Exit For ensures that a second repository with the same name
                                    ' is never shown.
                                    Exit For
                                End If
                            Next

                        Else
                            Dim item As LocalRepository
                            Dim RootNode As System.Windows.Forms.TreeNode

                            ' Every repository gets a root, including any whose DisplayName is
                            ' "LocalRepository". Duplicates in the collection produce duplicate
                            ' roots.
                            For Each item In FormMain.MainForm.CPConfiguration.LocalRepositories
                                RootNode = New System.Windows.Forms.TreeNode(item.DisplayName, 164, 164)
                                RootNode.Tag = item

                                ' Example: a DisplayLocation of "C:\Data" and a RootFolder of
                                ' "c:\data" compare equal under CurrentCultureIgnoreCase, so that
                                ' root is underlined.
                                If Not item.DisplayLocation Is Nothing AndAlso String.Equals(item.DisplayLocation, FormMain.MainForm.CPConfiguration.RootFolder, System.StringComparison.CurrentCultureIgnoreCase) Then
                                    RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Underline)
                                Else
                                    RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Regular)
                                End If

                                AddLocalRepositoryFolders(item, RootNode)

                                TreeViewControl.Nodes.Add(RootNode)
                            Next
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        ' The master catalog part of the tree is built after the local roots, and any failure in
        ' it is ignored.
        Try
            Me.InitialiseMasterCatalog(False)
        Catch ex As Exception
        End Try

        ' This runs last because it changes Visible and Enabled on items that must already have
        ' been created and added above.
        Me.SetEditionRestrictionsLR()

    End Sub

    ''' <summary>
    ''' Hides or shows menu items by edition. It only ever changes Visible and Enabled, never adds
    ''' or removes items, so it can be called again after every rebuild or language change.
    ''' </summary>
    Private Sub SetEditionRestrictionsLR()
        ' LIGHT and ENTERPRISE hide Register, Open With, Import, Export to Master and Edit, and
        ' keep Browse visible. MASTER does the same but leaves Register as it is.
        If FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.LIGHT Then
            If Not Me.MenuRegister Is Nothing Then
                Me.MenuRegister.Enabled = False
                Me.MenuRegister.Visible = False
            End If
            If Not Me.MenuOpenWith Is Nothing Then
                Me.MenuOpenWith.Enabled = False
                Me.MenuOpenWith.Visible = False
                Me.MenuOpenWith_Sep.Visible = False
            End If
            If Not Me.MenuImport Is Nothing Then
                Me.MenuImport.Enabled = False
                Me.MenuImport.Visible = False
            End If
            If Not Me.MenuBrowse Is Nothing Then
                ' The separator is shown again whenever Browse exists, so after the Open With
                ' block above it ends up visible with Browse beneath it.
                Me.MenuOpenWith_Sep.Visible = True
                Me.MenuBrowse.Enabled = True
                Me.MenuBrowse.Visible = True
            End If

            ' These lines have no null checks, so this method must not run before
            ' InitialiseControlState has created the items.
            Me.MenuExportToMaster.Enabled = False
            Me.MenuExportToMaster.Visible = False
            Me.MenuEdit.Enabled = False
            Me.MenuEdit.Visible = False

        ElseIf FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.ENTERPRISE Then
            If Not Me.MenuRegister Is Nothing Then
                Me.MenuRegister.Enabled = False
                Me.MenuRegister.Visible = False
            End If
            If Not Me.MenuOpenWith Is Nothing Then
                Me.MenuOpenWith.Enabled = False
                Me.MenuOpenWith.Visible = False
                Me.MenuOpenWith_Sep.Visible = False
            End If
            If Not Me.MenuBrowse Is Nothing Then
                Me.MenuOpenWith_Sep.Visible = True
                Me.MenuBrowse.Enabled = True
                Me.MenuBrowse.Visible = True
            End If
            If Not Me.MenuImport Is Nothing Then
                Me.MenuImport.Enabled = False
                Me.MenuImport.Visible = False
            End If
            Me.MenuExportToMaster.Enabled = False
            Me.MenuExportToMaster.Visible = False
            Me.MenuEdit.Enabled = False
            Me.MenuEdit.Visible = False
        ElseIf FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.MASTER Then
            ' MASTER leaves Register untouched, so its visibility stays as set when it was added.
            If Not Me.MenuImport Is Nothing Then
                Me.MenuImport.Enabled = False
                Me.MenuImport.Visible = False
            End If
            If Not Me.MenuOpenWith Is Nothing Then
                Me.MenuOpenWith.Enabled = False
                Me.MenuOpenWith.Visible = False
                Me.MenuOpenWith_Sep.Visible = False
            End If
            If Not Me.MenuBrowse Is Nothing Then
                Me.MenuOpenWith_Sep.Visible = True
                Me.MenuBrowse.Enabled = True
                Me.MenuBrowse.Visible = True
            End If
            Me.MenuExportToMaster.Enabled = False
            Me.MenuExportToMaster.Visible = False
            Me.MenuEdit.Enabled = False
            Me.MenuEdit.Visible = False
        Else
            '...v3.5 just Cube Player
            If Not FormMain.MainForm.IsMasterLicence Then
                ' For other editions this block applies only without a master licence. With a
                ' master licence the whole method changes nothing.
                If Not Me.MenuOpenWith Is Nothing Then
                    Me.MenuOpenWith.Enabled = False
                    Me.MenuOpenWith.Visible = False
                    Me.MenuOpenWith_Sep.Visible = False
                End If
                If Not Me.MenuBrowse Is Nothing Then
                    Me.MenuOpenWith.Enabled = True
                    Me.MenuBrowse.Enabled = True
                    Me.MenuBrowse.Visible = True
                End If
                Me.MenuExportToMaster.Enabled = False
                Me.MenuExportToMaster.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tree only and creates no menu items, so it relies on InitialiseControlState
    ''' having run first. It does not clear existing nodes, so callers must clear the tree first or
    ''' the roots are added twice.
    ''' </summary>
    Friend Sub InitialiseControlStateAfterInit()
        ' The image list is reassigned on every rebuild.
        Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16

        ' This uses the same build rules as InitialiseControlState: ENTERPRISE shows only the
        ' "LocalRepository" root, other editions show every repository, and any exception is
        ' ignored.
        Try
            If Not FormMain.MainForm.CPConfiguration Is Nothing Then
                If Not FormMain.MainForm.CPConfiguration.LocalRepositories Is Nothing Then
                    If FormMain.MainForm.CPConfiguration.LocalRepositories.Count > 0 Then
                        If FormMain.MainForm.ProductEdition = Licensing.License.ProductLevelEnum.ENTERPRISE Then
                            Dim item As LocalRepository
                            Dim RootNode As System.Windows.Forms.TreeNode

                            ' The same first-match rule applies: only one "LocalRepository" root
                            ' is added, and none at all if no name matches.
                            For Each item In FormMain.MainForm.CPConfiguration.LocalRepositories
                                ' Display only the LocalRepository folder
                                If item.DisplayName = "LocalRepository" Then
                                    RootNode = New System.Windows.Forms.TreeNode(item.DisplayName, 164, 164)
                                    RootNode.Tag = item

                                    If Not item.DisplayLocation Is Nothing AndAlso String.Equals(item.DisplayLocation, FormMain.MainForm.CPConfiguration.RootFolder, System.StringComparison.CurrentCultureIgnoreCase) Then
                                        RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Underline)
                                    Else
                                        RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Regular)
                                    End If

                                    AddLocalRepositoryFolders(item, RootNode)

                                    TreeViewControl.Nodes.Add(RootNode)
                                    Exit For
                                End If
                            Next

                        Else
                            Dim item As LocalRepository
                            Dim RootNode As System.Windows.Forms.TreeNode

                            ' Roots are added in collection order, so the tree order follows the
                            ' configuration order.
                            For Each item In FormMain.MainForm.CPConfiguration.LocalRepositories
                                RootNode = New System.Windows.Forms.TreeNode(item.DisplayName, 164, 164)
                                RootNode.Tag = item

                                If Not item.DisplayLocation Is Nothing AndAlso String.Equals(item.DisplayLocation, FormMain.MainForm.CPConfiguration.RootFolder, System.StringComparison.CurrentCultureIgnoreCase) Then
                                    RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Underline)
                                Else
                                    RootNode.NodeFont = New System.Drawing.Font(TreeViewControl.Font, Drawing.FontStyle.Regular)
                                End If

                                AddLocalRepositoryFolders(item, RootNode)

                                TreeViewControl.Nodes.Add(RootNode)
                            Next
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' The master catalog is rebuilt here as well, because the caller clears every node,
            ' including the catalog ones.
            Me.InitialiseMasterCatalog(False)
        Catch ex As Exception
        End Try

        ' Restrictions are reapplied after the rebuild so menu visibility stays consistent with
        ' the edition.
        Me.SetEditionRestrictionsLR()
    End Sub

    ''' <summary>
    ''' Adds one child node for each valid folder of the repository under the given root; the root
    ''' is not yet in the tree when this is called. Nothing is added when the folder list is Nothing
    ''' or empty.
    ''' </summary>
    Private Sub AddLocalRepositoryFolders(ByRef MyRepository As LocalRepository, ByVal MyRootNode As System.Windows.Forms.TreeNode)
        If Not MyRepository.LocalRepositoryFolders Is Nothing Then
            If MyRepository.LocalRepositoryFolders.Count > 0 Then
                Dim FolderNode As System.Windows.Forms.TreeNode
                Dim DummyNode As System.Windows.Forms.TreeNode
                Dim lrf As LocalRepositoryFolder
                ' add all LocalRepositoryFolders
                For Each lrf In MyRepository.LocalRepositoryFolders
                    ' Folders whose IsValid is False are skipped entirely, so they never appear in
                    ' the tree.
                    If lrf.IsValid Then
                        ' Unlike the root, a folder uses different image indices for its
                        ' unselected and selected states.
                        FolderNode = New System.Windows.Forms.TreeNode(lrf.DisplayName, 0, 1)
                        FolderNode.Tag = lrf
                        ' Only non-deletable folders get localized captions. Deletable folders
                        ' always show their DisplayName unchanged.
                        If Not lrf.IsDeleteable Then
                            ' Both sides are upper-cased, so the match ignores case. Example: a
                            ' folder named "graph settings" becomes "GRAPH SETTINGS" and matches
                            ' "Graph Settings".ToUpper, including the space.
                            Dim lrfName As String = lrf.DisplayName.ToUpper
                            If lrfName = "QueryDashboards".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00006_TREE_VIEW_DASHBOARD_NODE
                            ElseIf lrfName = "QueryDynamicdocuments".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00005_TREE_VIEW_QUERY_NODE
                            ElseIf lrfName = "QueryStaticreports".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00011_TREE_VIEW_STATIC_REPORT_NODE
                            ElseIf lrfName = "Designers".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00004_TREE_VIEW_DESIGNER_NODE
                            ElseIf lrfName = "ABCAnalysis".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00009_TREE_VIEW_ABC
                            ElseIf lrfName = "ControlPanel".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00010_TREE_VIEW_CONTROL_PANEL_NODE
                            ElseIf lrfName = "Graph Settings".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00016_TREE_VIEW_GRAPH_SETTINGS_NODE
                            ElseIf lrfName = "Graph Styles".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00017_TREE_VIEW_GRAPH_STYLES_NODE
                            ElseIf lrfName = "Table Styles".ToUpper Then
                                FolderNode.Text = My.Resources.CubePlayerLocalization.Z00018_TREE_VIEW_TABLE_STYLES_NODE
                            Else
                                ' A non-deletable folder with an unknown name keeps its
                                ' DisplayName as its text, which is only printed to the debug
                                ' output.
                                Debug.Print(FolderNode.Text)
                            End If

                        End If

                        ' The placeholder child makes the tree draw the folder as expandable. The
                        ' folder's real contents are not loaded here.
                        DummyNode = New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                        FolderNode.Nodes.Add(DummyNode)

                        ' The folder is added to the root only after its text and placeholder are
                        ' set.
                        MyRootNode.Nodes.Add(FolderNode)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used when the language changes, because folder captions are localized only when the nodes
    ''' are built.
    ''' </summary>
    Private Sub ResetLocalRepositoryAndMastercatalogFoldersLocalization()
        Try
            ' Clearing first is required because InitialiseControlStateAfterInit only adds nodes.
            ' Errors while clearing are ignored, and the rebuild still runs.
            TreeViewControl.Nodes.Clear()
            TreeViewControl.Refresh()
        Catch ex As Exception
        End Try
        ' This rebuilds both the local roots and the master catalog, then reapplies the edition
        ' restrictions.
        Me.InitialiseControlStateAfterInit()
    End Sub

    ''' <summary>
    ''' Refreshes all menu captions from the resources, rebuilds the tree only when the language has
    ''' changed, and always reapplies the edition restrictions afterwards.
    ''' </summary>
    Friend Sub ResetLocalization()
        Try
            ' Shortcut prefixes are joined to the resource text. For example, if
            ' MAIN_MENU_FILE_RUN is "Run", the caption becomes "F5 - Run".
            MenuExecute.Text = "F5" & " - " & My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            MenuDelete.Text = "Del" & " - " & My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            MenuRefresh.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REFRESH
            MenuDefault.Text = My.Resources.CubePlayerLocalization.ELEMENT_SET_AS_DEFAULT
            MenuNewFolder.Text = My.Resources.CubePlayerLocalization.ELEMENT_NEW_FOLDER
            MenuCut.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_CUT
            MenuCopy.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_COPY
            MenuPaste.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_PASTE
            MenuRename.Text = "F2" & " - " & My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
            MenuExport.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_CATALOG
            MenuImport.Text = My.Resources.CubePlayerLocalization.MENU_IMPORT_FROM_MASTER_CATALOG
            MenuRegister.Text = My.Resources.CubePlayerLocalization.MENU_REGISTER
            MenuExportToMaster.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_MASTER_CATALOG
            ' " ..." is appended to the Open With resource text, while Browse and File Content use
            ' their resource text as it is.
            MenuOpenWith.Text = My.Resources.CubePlayerLocalization.Z00127_OPEN_WITH & " ..."
            MenuBrowse.Text = My.Resources.CubePlayerLocalization.Z00128_BROWSE
            MenuEdit.Text = "F3" & " - " & My.Resources.CubePlayerLocalization.MENU_VIEW_EDITOR
            MenuFileContent.Text = My.Resources.CubePlayerLocalization.Z00128_CONTENT

            ' The tree is rebuilt only when the selected language differs from the stored one, so
            ' repeated calls with the same language keep the existing nodes.
            If Not FormMain.MainForm.SelectedLanguage = mvarLocalisation Then
                Me.ResetLocalRepositoryAndMastercatalogFoldersLocalization()
                ' The new language is recorded only after the rebuild. If a caption assignment
                ' above throws, the rest of the try block, including this rebuild, is skipped.
                Me.LRFLocalisation = FormMain.MainForm.SelectedLanguage
            End If

        Catch ex As Exception
        End Try
        ' This runs outside the try, so restrictions are applied even when caption updates fail.
        Me.SetEditionRestrictionsLR()
    End Sub

#End Region

End Class
End Namespace
#End If
