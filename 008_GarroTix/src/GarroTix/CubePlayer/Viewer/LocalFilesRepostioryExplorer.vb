' A tree-view control that lets the user choose a folder, register it as a local repository, and
' show it as a top-level node. AddLocalRepository and CreateLocalRepository follow the same path.
' Each refuses in the Viewer edition, then asks for a folder. It rejects a cancelled choice, a
' folder at or below SolutionClient.RootFolder (tested by IsAtOrBelowFolder), and a location
' already keyed in CPConfiguration.LocalRepositories. It then adds the repository through
' CPConfiguration and, if one comes back, adds a node tagged with it. Both methods change the main
' form's cursor and status bar around the add.
Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class LocalFilesRepostioryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Built in InitializeComponent with the components container as owner, so Dispose releases it
    ''' together with that container.
    ''' </summary>
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Private WithEvents MenuNewFolder As ToolStripMenuItem
    Private WithEvents MenuDefault As ToolStripMenuItem
    Private WithEvents MenuExecute As ToolStripMenuItem
    Private WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuRefresh As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuExport As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuImport As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuRegister As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuCut As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuCopy As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuPaste As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents MenuExportToMaster As ToolStripMenuItem
    Private WithEvents MenuEdit As ToolStripMenuItem
    Private WithEvents MenuOpenWith As ToolStripMenuItem
    Private WithEvents MenuBrowse As ToolStripMenuItem
    Private WithEvents MenuFileContent As ToolStripMenuItem

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are only released on an explicit dispose, not when called with disposing
        ' False.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs in both cases so the inherited tree view also releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'TreeViewControl
        '
        Me.TreeViewControl.ItemHeight = 18
        Me.TreeViewControl.LineColor = System.Drawing.Color.SteelBlue
        Me.TreeViewControl.Location = New System.Drawing.Point(19, 20)
        Me.TreeViewControl.Size = New System.Drawing.Size(163, 244)
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'LocalFilesRepostioryExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "LocalFilesRepostioryExplorer"
        Me.Controls.SetChildIndex(Me.TreeViewControl, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region " Menu Definitions "

    Private MenuOpenWith_Sep As New ToolStripSeparator

#End Region

#Region " Private Declarations "

    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    Private mvarFindNode As System.Windows.Forms.TreeNode
    Private mvarMouseNode As System.Windows.Forms.TreeNode

#End Region

#Region " Constructor / Destructor "

    ''' <summary>
    ''' InitializeComponent must run first, because the tooltip and the tree settings below depend
    ''' on what it sets up.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Set the Tooltip Object
        mvarTooltip = New GarroTix.Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", True, 1000, True, Drawing.Color.Ivory, Drawing.Color.Black)
        ' Nothing on an enum field gives it the enum's zero value. The next line replaces that
        ' with the main form's selected language.
        mvarLocalisation = Nothing
        LRFLocalisation = FormMain.MainForm.SelectedLanguage
    End Sub

#End Region

#Region " Minor Properties "

    Private mvarLocalisation As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum

    ''' <summary>
    ''' A plain get and set with no side effects. The constructor seeds it from
    ''' FormMain.MainForm.SelectedLanguage.
    ''' </summary>
    Overloads Property LRFLocalisation() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
        Get
            Return mvarLocalisation
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            mvarLocalisation = Value
        End Set
    End Property

#End Region

#Region " Main Methods "

    ''' <summary>
    ''' Registers an existing folder as a local repository and appends its node, with folders, at
    ''' the tree's root level. Every refusal path shows a message or simply returns, and leaves the
    ''' tree and the configuration unchanged.
    ''' </summary>
    Friend Sub AddLocalRepository()
        Dim objLocalRepository As LocalRepository
        Dim l_objFolderDialog As FolderBrowserDialog
        Dim l_objDialogResult As DialogResult
        Dim l_strLocation As String = ""
        Dim l_strMessage As String
        Dim objNode As System.Windows.Forms.TreeNode

        ' Check if application edition permits import
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Viewer Then
            ' The Viewer edition gets the restriction message and never sees the folder dialog.
            FormMain.MainForm.EditionRestrictionMessasge("Import")
            Exit Sub
        Else

            ' Get Location
            l_objFolderDialog = New FolderBrowserDialog
            l_objFolderDialog.Description = My.Resources.CubePlayerLocalization.Z00063_SELECT_LOCATION

            l_objDialogResult = l_objFolderDialog.ShowDialog()
            ' Any result other than OK leaves the location unset, so the empty check below ends
            ' the method with nothing added.
            If l_objDialogResult = System.Windows.Forms.DialogResult.OK Then
                l_strLocation = l_objFolderDialog.SelectedPath
            End If
            ' The dialog is released before any further work, whatever the user chose.
            l_objFolderDialog.Dispose()

            ' Check location
            If l_strLocation = "" Then
                Exit Sub
            End If
            ' Repaints the main form and pumps pending messages, so the area under the closed
            ' dialog is redrawn before the work below runs on the UI thread.
            FormMain.MainForm.Refresh()
            Application.DoEvents()

            ' We are currently checking the location is not below the root (needs checking elsewhere too)
            If IsAtOrBelowFolder(l_strLocation, FormMain.MainForm.SolutionClient.RootFolder) = True Then
                ' Reached when the path is RootFolder or lies below it, ignoring case; e.g. with
                ' root "C:\Sol", "C:\Sol\Data" is refused.
                l_strMessage = ""
                l_strMessage = My.Resources.CubePlayerLocalization.Z00063_INVALID_LOCATION
                MessageBox.Show(l_strMessage, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Check for duplicate key
            If Not IsNothing(FormMain.MainForm.CPConfiguration.LocalRepositories) Then
                If FormMain.MainForm.CPConfiguration.LocalRepositories.Count > 0 Then
                    If Not FormMain.MainForm.CPConfiguration.LocalRepositories.Item(l_strLocation) Is Nothing Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
            End If

            ' Show hourglass
            FormMain.MainForm.Cursor = Cursors.AppStarting

            ' Status Bar
            FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00063_CONNECTING_TO & " '" & l_strLocation & "'")

            ' Add Local Repository
            objLocalRepository = FormMain.MainForm.CPConfiguration.AddLocalRepository(l_strLocation, False)

            ' When AddLocalRepository returns Nothing, no node is added, but the status text and
            ' cursor are still reset below.
            If Not objLocalRepository Is Nothing Then
                ' Add Repository Node to Tree
                objNode = New TreeNode(objLocalRepository.DisplayName, 164, 164)
                ' The repository is kept in Tag so other handlers can reach it from the node.
                objNode.Tag = objLocalRepository
                ' Child folders are filled in before the node enters the tree, so it appears
                ' already populated.
                AddLocalRepositoryFolders(objLocalRepository, objNode)
                TreeViewControl.Nodes.Add(objNode)
            End If

            ' Status Bar
            FormMain.MainForm.SetPanelStatus("")

            ' Show pointer
            FormMain.MainForm.Cursor = Cursors.Default
        End If ' End of 'Check Product Edition'
    End Sub


    ''' <summary>
    ''' Runs the same steps as AddLocalRepository. The only differences are that an invalid location
    ''' is reported through ErrorInvalidLocation and that the status bar is switched off at the end
    ''' instead of cleared.
    ''' </summary>
    Friend Sub CreateLocalRepository()
        Dim objLocalRepository As LocalRepository
        Dim l_objFolderDialog As FolderBrowserDialog
        Dim l_objDialogResult As DialogResult
        Dim l_strLocation As String = ""
        Dim objNode As System.Windows.Forms.TreeNode

        ' Check if application edition permits import
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Viewer Then
            FormMain.MainForm.EditionRestrictionMessasge("Import")
            Exit Sub
        Else

            ' Get Location
            l_objFolderDialog = New FolderBrowserDialog
            l_objFolderDialog.Description = My.Resources.CubePlayerLocalization.Z00063_SELECT_LOCATION

            l_objDialogResult = l_objFolderDialog.ShowDialog()
            ' As in AddLocalRepository, cancelling leaves the location unset and the next check
            ' exits.
            If l_objDialogResult = System.Windows.Forms.DialogResult.OK Then
                l_strLocation = l_objFolderDialog.SelectedPath
            End If
            l_objFolderDialog.Dispose()

            ' Check location
            If l_strLocation = "" Then
                Exit Sub
            End If
            FormMain.MainForm.Refresh()
            Application.DoEvents()

            ' We are currently checking the location is not below the root (needs checking elsewhere too)
            If IsAtOrBelowFolder(l_strLocation, FormMain.MainForm.SolutionClient.RootFolder) = True Then
                ' Same rule as in AddLocalRepository: any path at or below RootFolder is
                ' refused.
                FormMain.MainForm.ErrorInvalidLocation()
                Exit Sub
            End If

            ' Check for duplicate key
            If Not FormMain.MainForm.CPConfiguration.LocalRepositories Is Nothing Then
                If FormMain.MainForm.CPConfiguration.LocalRepositories.Count > 0 Then
                    ' Same rule as in AddLocalRepository: the exact selected path must not already
                    ' be a key.
                    If Not FormMain.MainForm.CPConfiguration.LocalRepositories.Item(l_strLocation) Is Nothing Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
            End If

            ' Show hourglass
            FormMain.MainForm.Cursor = Cursors.AppStarting

            ' Status Bar
            FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00063_CONNECTING_TO & " '" & l_strLocation & "'")

            ' Add Local Repository
            objLocalRepository = FormMain.MainForm.CPConfiguration.AddLocalRepository(l_strLocation, False)

            ' With no repository returned, the tree is left alone, but the status bar and cursor
            ' are still reset.
            If Not objLocalRepository Is Nothing Then
                ' Add Repository Node to Tree
                objNode = New TreeNode(objLocalRepository.DisplayName, 164, 164)
                objNode.Tag = objLocalRepository
                AddLocalRepositoryFolders(objLocalRepository, objNode)
                TreeViewControl.Nodes.Add(objNode)
            End If

            ' Do not show status bar as long as possibele - PEDIDO 68722
            FormMain.MainForm.StatusBarSetPanelStatusOFF()

            ' Show pointer
            FormMain.MainForm.Cursor = Cursors.Default

        End If ' End of 'Check Product Edition'
    End Sub

    ''' <summary>
    ''' Both paths are turned into absolute, normalised paths with DirectoryInfo.FullName, which
    ''' resolves relative paths against the current directory. Trailing separators are then trimmed
    ''' and the paths are compared without regard to case.
    ''' </summary>
    Private Shared Function IsAtOrBelowFolder(ByVal p_strPath As String, ByVal p_strRoot As String) As Boolean
        ' Trimming makes "C:\Sol\" and "C:\Sol" compare equal. A drive root such as "C:\" becomes
        ' "C:", so the prefix test then matches every folder on that drive.
        Dim l_strPath As String = New System.IO.DirectoryInfo(p_strPath).FullName.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
        Dim l_strRoot As String = New System.IO.DirectoryInfo(p_strRoot).FullName.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
        ' The separator is added before StartsWith so that a sibling which only shares letters
        ' does not match. With root "C:\Sol", "C:\Solar" gives False, while "c:\sol\data" gives
        ' True.
        Return l_strPath.Equals(l_strRoot, StringComparison.OrdinalIgnoreCase) OrElse _
            l_strPath.StartsWith(l_strRoot & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

End Class
End Namespace
