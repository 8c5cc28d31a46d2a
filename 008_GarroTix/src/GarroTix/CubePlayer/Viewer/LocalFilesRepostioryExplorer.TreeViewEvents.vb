' Builds a lazily loaded tree of two kinds of repository folders and files, local repository items
' and catalog items, and handles renaming them in place and showing hover tooltips. Each folder
' node starts with one placeholder child holding DUMMY_NODE_CAPTION, so the expand glyph shows
' before any content is loaded. On expansion, OnTreeViewBeforeExpand swaps the placeholder for
' real children through AddFolders and then AddFiles. A successful rename empties the affected
' folder's file collection, puts the placeholder back and collapses and re-expands the node, so
' the same lazy-load path rebuilds it. Node kinds are told apart only by the exact runtime type of
' TreeNode.Tag.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports GarroTix.CubePlayer.AnalysisServices

Namespace GarroTix.CubePlayer.Viewer

  Partial Public Class LocalFilesRepostioryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region "Consts"
#End Region '"Consts"



#Region "Business methods"
    ''' <summary>
    ''' Adds one child node per valid sub-folder of the folder stored in the parent's Tag. Each
    ''' child gets its own placeholder so it can be expanded lazily later. The type test uses
    ''' GetType() Is, so a subclass of either folder type matches neither branch and nothing is
    ''' added. A Nothing or empty folder collection simply adds nothing.
    ''' </summary>
    Private Sub AddFolders(MyParentNode As TreeNode)
      If MyParentNode.Tag Is Nothing Then
        Exit Sub
      End If

      Dim myGroupNode As TreeNode
      Dim myDummyNode As TreeNode

      Dim myFlag As Boolean = True
      If myFlag = (MyParentNode.Tag.GetType() Is GetType(LocalRepositoryFolder)) Then
        Dim myLocalRepositoryFolders As LocalRepositoryFolders = DirectCast(MyParentNode.Tag, LocalRepositoryFolder).LocalRepositoryFolders
        If myLocalRepositoryFolders Is Nothing Then
          Exit Sub
        End If
        If myLocalRepositoryFolders.Count <= 0 Then
          Exit Sub
        End If

        For Each myLocalRepositoryFolder As LocalRepositoryFolder In myLocalRepositoryFolders
          If myLocalRepositoryFolder.IsValid Then
            ' Local folders use image 0 when unselected and image 1 when selected. Catalog folders
            ' below use image 0 for both states.
            myGroupNode = New TreeNode(myLocalRepositoryFolder.DisplayName, 0, 1)
            myGroupNode.Tag = myLocalRepositoryFolder
            myDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
            myGroupNode.Nodes.Add(myDummyNode)
            MyParentNode.Nodes.Add(myGroupNode)
          End If
        Next myLocalRepositoryFolder
      ElseIf myFlag = (MyParentNode.Tag.GetType() Is GetType(CPCatalogFolder)) Then
        Dim myCPCatalogFolders As CPCatalogFolders = DirectCast(MyParentNode.Tag, CPCatalogFolder).CPCatalogFolders
        If myCPCatalogFolders Is Nothing Then
          Exit Sub
        End If
        If myCPCatalogFolders.Count <= 0 Then
          Exit Sub
        End If

        Dim myFolderName As String
        For Each myCPCatalogFolder As CPCatalogFolder In myCPCatalogFolders
          If myCPCatalogFolder.IsValid Then
            myGroupNode = New TreeNode(myCPCatalogFolder.DisplayName, 0, 0)
            myGroupNode.Tag = myCPCatalogFolder
            myDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
            myGroupNode.Nodes.Add(myDummyNode)
            ' Only folders that cannot be deleted have their caption replaced by a localized
            ' resource string. The Tag still holds the folder, so later code still reads the real
            ' DisplayName.
            If Not myCPCatalogFolder.IsDeleteable Then
              ' Both sides are upper-cased, so the name match ignores case. For example, a folder
              ' named "dashboards" becomes "DASHBOARDS", equals "Dashboards".ToUpper(), and is
              ' shown with the dashboard resource text.
              myFolderName = myCPCatalogFolder.DisplayName.ToUpper() 'Localization
              If myFolderName = "Dashboards".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00006_TREE_VIEW_DASHBOARD_NODE
              ElseIf myFolderName = "DynamicDocuments".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00005_TREE_VIEW_QUERY_NODE
              ElseIf myFolderName = "StaticReports".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00011_TREE_VIEW_STATIC_REPORT_NODE
              ElseIf myFolderName = "Designers".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00004_TREE_VIEW_DESIGNER_NODE
              ElseIf myFolderName = "ABC".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00009_TREE_VIEW_ABC
              ElseIf myFolderName = "Control Panel".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00010_TREE_VIEW_CONTROL_PANEL_NODE
              ElseIf myFolderName = "LocalSets".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00012_TREE_VIEW_LOCAL_SETS_NODE
              ElseIf myFolderName = "Measures".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00014_TREE_VIEW_MEASURES_NODE
              ElseIf myFolderName = "Members".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00015_TREE_VIEW_MEMBERS_NODE
              ElseIf myFolderName = "NamedSets".ToUpper() Then
                myGroupNode.Text = My.Resources.CubePlayerLocalization.Z00013_TREE_VIEW_NAMED_SETS_NODE
              Else
                ' A non-deletable folder with an unrecognised name keeps its DisplayName as text;
                ' the text is only written to debug output.
                Debug.Print(myGroupNode.Text)
              End If
            End If
            MyParentNode.Nodes.Add(myGroupNode)
          End If
        Next myCPCatalogFolder
      End If
    End Sub

    ''' <summary>
    ''' Adds one leaf node per file of the folder in the parent's Tag. It sets the main form's
    ''' cursor to the wait cursor while working and back to the default at the end. Every file in a
    ''' folder gets the same icon, chosen from the type of the first file only.
    ''' </summary>
    Private Sub AddFiles(MyParentNode As TreeNode)
      If MyParentNode.Tag Is Nothing Then
        Exit Sub
      End If

      Dim myImageIndex As Integer = 0
      Dim myNode As TreeNode
      '
      Dim myFlag As Boolean = True
      FormMain.MainForm.Cursor = Cursors.WaitCursor
      If myFlag = (MyParentNode.Tag.GetType() Is GetType(LocalRepositoryFolder)) Then
        Dim myLocalRepositoryFiles As LocalRepositoryFiles = DirectCast(MyParentNode.Tag, LocalRepositoryFolder).LocalRepositoryFiles
        If myLocalRepositoryFiles Is Nothing Then
          Exit Sub
        End If
        If myLocalRepositoryFiles.Count <= 0 Then
          Exit Sub
        End If

        ' The icon index comes from the first file's type. If that type is Unknown, or is not one
        ' of the listed cases, myImageIndex keeps its initial value 0.
        If myLocalRepositoryFiles(0).FileType <> LocalRepositoryFileEnum.Unknown Then
          Select Case myLocalRepositoryFiles(0).FileType
            Case LocalRepositoryFileEnum.Kpi
              myImageIndex = 114
            Case LocalRepositoryFileEnum.Query
              myImageIndex = 102
            Case LocalRepositoryFileEnum.ABC
              myImageIndex = 112
            Case LocalRepositoryFileEnum.ABCStorage
              myImageIndex = 6
            Case LocalRepositoryFileEnum.Calculation
              myImageIndex = 163
            Case LocalRepositoryFileEnum.Dashboard
              myImageIndex = 120
            Case LocalRepositoryFileEnum.QuickQuery
              myImageIndex = 2
          End Select
        End If

        FormMain.MainForm.Cursor = Cursors.WaitCursor
        For Each myFile As LocalRepositoryFile In myLocalRepositoryFiles
          ' The same index is used for the normal and the selected image, so the icon does not
          ' change on selection.
          myNode = New TreeNode(myFile.DisplayName, myImageIndex, myImageIndex)
          myNode.Tag = myFile
          MyParentNode.Nodes.Add(myNode)
        Next myFile
      ElseIf myFlag = (MyParentNode.Tag.GetType() Is GetType(CPCatalogFolder)) Then
        FormMain.MainForm.Cursor = Cursors.WaitCursor
        Dim myCPCatalogFiles As CPCatalogFiles = DirectCast(MyParentNode.Tag, CPCatalogFolder).CPCatalogFiles
        If myCPCatalogFiles Is Nothing Then
          Exit Sub
        End If
        If myCPCatalogFiles.Count <= 0 Then
          Exit Sub
        End If

        ' This is the catalog version of the icon choice. Some different types share an index; for
        ' example, StandardReport and UserDreport both map to 201, and both workflow types map to
        ' 98.
        If myCPCatalogFiles(0).FileType <> CPCatalogObjectTypeEnum.Unknown Then
          Select Case myCPCatalogFiles(0).FileType
            Case CPCatalogObjectTypeEnum.Kpi
              myImageIndex = 114
            Case CPCatalogObjectTypeEnum.XmlDocument
              myImageIndex = 102
            Case CPCatalogObjectTypeEnum.Abc
              myImageIndex = 112
            Case CPCatalogObjectTypeEnum.Mdx
              myImageIndex = 6
            Case CPCatalogObjectTypeEnum.Calculation
              myImageIndex = 163
            Case CPCatalogObjectTypeEnum.StandardReport
              myImageIndex = 201
            Case CPCatalogObjectTypeEnum.KpiReport
              myImageIndex = 144
            Case CPCatalogObjectTypeEnum.Dreport
              myImageIndex = 146
            Case CPCatalogObjectTypeEnum.UserDreport
              myImageIndex = 201
            Case CPCatalogObjectTypeEnum.KpiTemplate
              myImageIndex = 47
            Case CPCatalogObjectTypeEnum.Workflow
              myImageIndex = 98
            Case CPCatalogObjectTypeEnum.WorkflowScoreboard
              myImageIndex = 98
            Case CPCatalogObjectTypeEnum.IDashboard
              myImageIndex = 120
          End Select
        End If

        FormMain.MainForm.Cursor = Cursors.WaitCursor
        For Each myCPfile As CPCatalogFile In myCPCatalogFiles
          myNode = New TreeNode(myCPfile.DisplayName, myImageIndex, myImageIndex)
          myNode.Tag = myCPfile
          MyParentNode.Nodes.Add(myNode)
        Next myCPfile
      End If
      FormMain.MainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True when the trimmed name contains none of the characters \ / : * ? " &lt; &gt; |,
    ''' which Windows disallows in file names. Otherwise it returns False and, unless MyFireMessage
    ''' is False, shows the main form's invalid-name error. For example, "Q1/Sales" gives IndexOfAny
    ''' = 2, so the result is False.
    ''' </summary>
    Private Function CheckItemName(MyCheckName As String, Optional MyFireMessage As Boolean = True) As Boolean
      Dim myCheck As String = MyCheckName.Trim()
      If myCheck.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
        Return True
      Else
        If MyFireMessage Then
          FormMain.MainForm.ErrorInvalidItemName()
        End If
        Return False
      End If
    End Function
#End Region 'Business methods

#Region "Event Handlers"

    ''' <summary>
    ''' Decides whether an in-place rename may start, using IsDeleteable as the permission. A node
    ''' with no Node or no Tag switches label editing off for the whole tree instead of cancelling
    ''' this edit.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeLabelEdit(sender As Object, e As System.Windows.Forms.NodeLabelEditEventArgs)
      If e.Node Is Nothing Then
        TreeViewControl.LabelEdit = False
        Exit Sub
      End If
      If e.Node.Tag Is Nothing Then
        TreeViewControl.LabelEdit = False
        Exit Sub
      End If

      Dim myFlag As Boolean = True
      If myFlag = (e.Node.Tag.GetType() Is GetType(LocalRepositoryFolder)) Then
        If Not DirectCast(e.Node.Tag, LocalRepositoryFolder).IsDeleteable Then
          e.CancelEdit = True
        End If
      ElseIf myFlag = (e.Node.Tag.GetType() Is GetType(LocalRepositoryFile)) Then

      ElseIf myFlag = (e.Node.Tag.GetType() Is GetType(CPCatalogFolder)) Then
        If Not DirectCast(e.Node.Tag, CPCatalogFolder).IsDeleteable Then
          e.CancelEdit = True
        End If
      ElseIf myFlag = (e.Node.Tag.GetType() Is GetType(CPCatalogFile)) Then
        If Not DirectCast(e.Node.Tag, CPCatalogFile).IsDeleteable Then
          e.CancelEdit = True
        End If
      Else
        e.CancelEdit = True
      End If
    End Sub

    ''' <summary>
    ''' Validates the new label, asks the Tag object to rename itself, and rebuilds the affected
    ''' part of the tree. It then re-selects the renamed item among the siblings of the node that
    ''' was selected when editing began.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs)
      ' A Nothing label means the user cancelled the edit or left the text unchanged, so label
      ' editing is just switched off.
      If e.Label Is Nothing Then
        TreeViewControl.LabelEdit = False
      Else
        ' The parent is captured before any rebuild, because the rebuild below replaces child
        ' nodes and the search at the end works on this parent's children.
        Dim myParentNode As TreeNode = TreeViewControl.SelectedNode.Parent
        ' An empty label shows the error and reopens the editor, so the user stays in edit mode.
        If e.Label.Length <= 0 Then
          e.CancelEdit = True
          FormMain.MainForm.ErrorInvalidItemName()
          e.Node.BeginEdit()
        ElseIf CheckItemName(e.Label) Then
          If e.Label.Length > 0 Then
            ' A label made only of spaces passes CheckItemName because that method trims the name.
            ' The edit is reopened here without an error message.
            If e.Label.Trim().Equals(String.Empty) Then
              e.CancelEdit = True
              e.Node.BeginEdit()
              Exit Sub
            End If
          End If

          Dim myFlag As Boolean = True
          If myFlag = (e.Node.Tag.GetType() Is GetType(LocalRepositoryFolder)) Then
            Dim myLocalRepositoryFolder As LocalRepositoryFolder = DirectCast(e.Node.Tag, LocalRepositoryFolder)
            ' RenameItem returns whether the rename worked. Only then is the folder's file
            ' collection emptied and its children reset to the placeholder; Collapse followed by
            ' Expand triggers OnTreeViewBeforeExpand, which reloads them.
            If myLocalRepositoryFolder.RenameItem(e.Label) Then
              e.Node.Tag = myLocalRepositoryFolder
              e.Node.EndEdit(False)
              myLocalRepositoryFolder.LocalRepositoryFiles.Clear()
              e.Node.Nodes.Clear()
              e.Node.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
              e.Node.Collapse()
              e.Node.Expand()
              TreeViewControl.LabelEdit = False
            Else
              e.CancelEdit = True
              e.Node.BeginEdit()
            End If
          ElseIf myFlag = (e.Node.Tag.GetType() Is GetType(LocalRepositoryFile)) Then
            Dim myLocalRepositoryFile As LocalRepositoryFile = DirectCast(e.Node.Tag, LocalRepositoryFile)
            Dim myLocalRepositoryFolder As LocalRepositoryFolder = Nothing
            Dim myParentNodeLocalFIles As TreeNode = e.Node.Parent
            If myParentNodeLocalFIles IsNot Nothing AndAlso myParentNodeLocalFIles.Tag IsNot Nothing AndAlso myParentNodeLocalFIles.Tag.GetType() Is GetType(LocalRepositoryFolder) Then
              myLocalRepositoryFolder = DirectCast(myParentNodeLocalFIles.Tag, LocalRepositoryFolder)
            End If
            ' RenameItem runs first. The refresh needs both a successful rename and a parent node
            ' tagged as a local folder; otherwise the edit is cancelled and reopened.
            If myLocalRepositoryFile.RenameItem(e.Label) AndAlso myLocalRepositoryFolder IsNot Nothing Then
              ' DisplayFile is read after the rename, so it holds the new name used to find the
              ' rebuilt node below.
              Dim myFileName As String = myLocalRepositoryFile.DisplayFile
              myLocalRepositoryFolder.LocalRepositoryFiles.Clear()
              myParentNodeLocalFIles.Nodes.Clear()
              myParentNodeLocalFIles.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
              myParentNodeLocalFIles.Collapse()
              myParentNodeLocalFIles.Expand()
              TreeViewControl.LabelEdit = False

              ' The rebuilt siblings are searched for the renamed file by case-insensitive
              ' DisplayFile. When it is found, the node is scrolled into view and any node
              ' remembered in mvarSelectedNode gets the tree's own colours back and is forgotten.
              If myParentNodeLocalFIles.Nodes.Count > 0 Then
                For Each myNode As TreeNode In myParentNodeLocalFIles.Nodes
                  If (myNode.Tag IsNot Nothing) AndAlso (myNode.Tag.GetType() Is GetType(LocalRepositoryFile)) Then
                    If DirectCast(myNode.Tag, LocalRepositoryFile).DisplayFile.ToUpper().Equals(myFileName.ToUpper()) Then
                      myNode.EnsureVisible()
                      If mvarSelectedNode IsNot Nothing Then
                        mvarSelectedNode.BackColor = TreeViewControl.BackColor
                        mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                        mvarSelectedNode = Nothing
                      End If
                      Exit For
                    End If
                  End If
                Next myNode
              End If
            Else
              e.CancelEdit = True
              e.Node.BeginEdit()
            End If
          ElseIf myFlag = (e.Node.Tag.GetType() Is GetType(CPCatalogFolder)) Then
            Dim myCPCatalogFolder As CPCatalogFolder = DirectCast(e.Node.Tag, CPCatalogFolder)
            If myCPCatalogFolder.RenameItem(e.Label) Then
              e.Node.Tag = myCPCatalogFolder
              e.Node.EndEdit(False)
              myCPCatalogFolder.CPCatalogFiles.Clear()
              e.Node.Nodes.Clear()
              e.Node.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
              e.Node.Collapse()
              e.Node.Expand()
              TreeViewControl.LabelEdit = False
            Else
              e.CancelEdit = True
              e.Node.BeginEdit()
            End If
          ElseIf myFlag = (e.Node.Tag.GetType() Is GetType(CPCatalogFile)) Then
            Dim myCPCatalogFile As CPCatalogFile = DirectCast(e.Node.Tag, CPCatalogFile)
            Dim myCPCatalogFolder As CPCatalogFolder = Nothing
            Dim myParentNodeCatalogFiles As TreeNode = e.Node.Parent
            If myParentNodeCatalogFiles IsNot Nothing AndAlso myParentNodeCatalogFiles.Tag IsNot Nothing AndAlso myParentNodeCatalogFiles.Tag.GetType() Is GetType(CPCatalogFolder) Then
              myCPCatalogFolder = DirectCast(myParentNodeCatalogFiles.Tag, CPCatalogFolder)
            End If
            ' This is the catalog-file counterpart of the local-file branch. It needs a successful
            ' RenameItem and a parent tagged as a CPCatalogFolder before the parent's files are
            ' reloaded.
            If myCPCatalogFile.RenameItem(e.Label) AndAlso myCPCatalogFolder IsNot Nothing Then
              Dim myFileName As String = myCPCatalogFile.DisplayFile
              myCPCatalogFolder.CPCatalogFiles.Clear()
              myParentNodeCatalogFiles.Nodes.Clear()
              myParentNodeCatalogFiles.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
              myParentNodeCatalogFiles.Collapse()
              myParentNodeCatalogFiles.Expand()
              TreeViewControl.LabelEdit = False

              If myParentNodeCatalogFiles.Nodes.Count > 0 Then
                For Each myNode As TreeNode In myParentNodeCatalogFiles.Nodes
                  If (myNode.Tag IsNot Nothing) AndAlso (myNode.Tag.GetType() Is GetType(CPCatalogFile)) Then
                    If DirectCast(myNode.Tag, CPCatalogFile).DisplayFile.ToUpper().Equals(myFileName.ToUpper()) Then
                      myNode.EnsureVisible()
                      If mvarSelectedNode IsNot Nothing Then
                        mvarSelectedNode.BackColor = TreeViewControl.BackColor
                        mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                        mvarSelectedNode = Nothing
                      End If
                      Exit For
                    End If
                  End If
                Next myNode
              End If
            Else
              e.CancelEdit = True
              e.Node.BeginEdit()
            End If
          End If
        Else
          e.CancelEdit = True
          e.Node.BeginEdit()
        End If

        ' BeginUpdate and EndUpdate bracket the refresh and reselection, so the tree redraws once.
        ' OnMenuRefresh is called with a new argument that carries the edited node and label.
        TreeViewControl.BeginUpdate()
        Dim myEmptyEventArguments As New System.EventArgs()
        Dim myEventArguments As New NodeLabelEditEventArgs(e.Node, e.Label)
        OnMenuRefresh(TreeViewControl, myEventArguments)

        ' Cancelling stops the TreeView from writing e.Label onto the original node after this
        ' handler returns. The shown text comes from the rebuilt nodes instead.
        e.CancelEdit = True

        Dim myFindNode As TreeNode = myEventArguments.Node
        Dim myFindLabel As String = myEventArguments.Label
        Dim myParentName As String = myParentNode.Name
        ' The first sibling whose text matches the new label exactly, including case, becomes the
        ' selected node and the new mvarSelectedNode. The previously remembered node gets the
        ' tree's colours back first.
        For Each myNode As TreeNode In myParentNode.Nodes
          If myNode.Text = myFindLabel Then
            If mvarSelectedNode IsNot Nothing Then
              mvarSelectedNode.BackColor = TreeViewControl.BackColor
              mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            End If
            Try
              mvarSelectedNode = myNode
            Catch ex As Exception

            End Try
            TreeViewControl.SelectedNode = myNode
            Exit For
          End If
        Next myNode

        OnMenuRefresh(TreeViewControl, myEventArguments)

        TreeViewControl.EndUpdate()
      End If
    End Sub

    ''' <summary>
    ''' Clears the tooltip when the pointer leaves the tree.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseLeave(sender As Object, e As System.EventArgs)
      mvarTooltip.ToolTipText = ""
    End Sub
    ''' <summary>
    ''' Shows a tooltip only for nodes whose Tag is exactly a LocalRepository or a CPCatalog. All
    ''' other nodes, and empty space, produce an empty tooltip. Nothing is shown at all when the
    ''' main form's ShowToolTip is off.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
      'Table ToolTip

      If Not FormMain.MainForm.ShowToolTip Then
        mvarTooltip.ToolTipText = ""
        Exit Sub
      End If

      Dim myTooltiptext As String = ""
      Dim myDisplayContent As String = ""
      Dim myNode As TreeNode = TreeViewControl.GetNodeAt(e.X, e.Y)
      ' Every branch leaves mvarMouseNode equal to the node under the pointer, or Nothing when
      ' there is none.
      If mvarMouseNode Is Nothing Then
        mvarMouseNode = myNode
      Else
        If Not (mvarMouseNode Is myNode) Then
          mvarMouseNode = myNode
        End If
      End If
      ' GetNodeAt matches the whole row, so Bounds.Contains limits the tooltip to the node's label
      ' area.
      If mvarMouseNode IsNot Nothing AndAlso mvarMouseNode.Tag IsNot Nothing AndAlso mvarMouseNode.Bounds.Contains(e.X, e.Y) Then
        If mvarMouseNode.Tag.GetType() Is GetType(LocalRepository) Then
          myDisplayContent = DirectCast(mvarMouseNode.Tag, LocalRepository).DisplayName
          myTooltiptext = DirectCast(mvarMouseNode.Tag, LocalRepository).ShortToolTip
        End If
        If mvarMouseNode.Tag.GetType() Is GetType(CPCatalog) Then
          myDisplayContent = DirectCast(mvarMouseNode.Tag, CPCatalog).DisplayName
          myTooltiptext = DirectCast(mvarMouseNode.Tag, CPCatalog).ShortToolTip
        End If
      End If

      ' The tooltip is assigned only when its text changes, so it is not reset on every mouse move
      ' over the same node.
      If Not myTooltiptext.Equals(mvarTooltip.ToolTipText) Then
        mvarTooltip.ToolTipText = myTooltiptext
      End If
    End Sub

    ''' <summary>
    ''' Lazy loading: the node is filled only when its sole child is the placeholder. A node that is
    ''' already loaded keeps its children, and GetNodeCount(False) counts only direct children.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeExpand(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs)
      Dim node As TreeNode = e.Node
      If node Is Nothing Then
        Exit Sub
      End If

      If Not (node.GetNodeCount(False) = 1) OrElse Not (node.Nodes(0).Text = DUMMY_NODE_CAPTION) Then
        Exit Sub
      End If

      ' The placeholder is removed before loading, so it never sits among the real nodes.
      ' Sub-folders are added before files, so they come first in insertion order.
      node.Nodes.Clear()

      FormMain.MainForm.Cursor = Cursors.WaitCursor
      AddFolders(node)
      FormMain.MainForm.Cursor = Cursors.WaitCursor
      AddFiles(node)
      FormMain.MainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' If the node still holds only the placeholder after expanding, it is collapsed again so the
    ''' placeholder is not left showing as content.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterExpand(sender As Object, e As System.Windows.Forms.TreeViewEventArgs)
      Dim node As TreeNode = e.Node
      node = e.Node
      If node Is Nothing Then
        Exit Sub
      End If

      If node.GetNodeCount(False) = 1 AndAlso node.Nodes(0).Text = DUMMY_NODE_CAPTION Then
        node.Collapse()
        Exit Sub
      End If

    End Sub

#End Region 'Event Handlers

  End Class

End Namespace
