' Builds and drives the explorer tree. Query designer, editor and dashboard objects become child
' nodes whose Tag holds the object, and every handler decides what to do from the exact runtime
' type of that Tag. Mouse-down records the clicked node in mvarSelectedNode, also makes it the
' control's SelectedNode, and enables the context menu items for its type. Double-click, the popup
' menu and delete then act on that same node. Renames go through a before/after label-edit pair:
' the first decides which nodes may be edited, and the second validates the text and updates both
' the dynamic document and the solution or project.
Option Explicit On
Option Strict On

Imports GarroTix.Viewer.Common

Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DocumentExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region "Definitions / Declarations"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Adds one child node per designer under MyObjectsNode, using image index 6 for both the
    ''' normal and selected states. Each node is tagged with its QueryDesigner so the type checks in
    ''' the handlers can recognise it. A Nothing or empty collection adds no nodes.
    ''' </summary>
    Private Sub AddQueryDesignersItems(ByRef MyQueryDesigners As QueryDesigners, ByVal MyObjectsNode As TreeNode)
        Dim Dv As QueryDesigner
        Dim NewItemNode As TreeNode

        ' is there any thing
        If MyQueryDesigners Is Nothing Then Exit Sub
        If MyQueryDesigners.Count <= 0 Then Exit Sub

        ' process them
        For Each Dv In MyQueryDesigners
            NewItemNode = New TreeNode(Dv.ItemName, 6, 6)
            NewItemNode.Tag = Dv
            MyObjectsNode.Nodes.Add(NewItemNode)
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as the designers, with image index 7. The QueryEditor tag is the type that the
    ''' rename, delete, drag, double-click and tooltip handlers act on.
    ''' </summary>
    Private Sub AddQueryEditorsItems(ByRef MyQueryDesigners As QueryEditors, ByVal MyObjectsNode As TreeNode)
        Dim Dv As QueryEditor
        Dim NewItemNode As TreeNode

        ' is there any thing
        If MyQueryDesigners Is Nothing Then Exit Sub
        If MyQueryDesigners.Count <= 0 Then Exit Sub

        ' process them
        For Each Dv In MyQueryDesigners
            NewItemNode = New TreeNode(Dv.ItemName, 7, 7)
            NewItemNode.Tag = Dv
            MyObjectsNode.Nodes.Add(NewItemNode)
        Next
    End Sub

    ''' <summary>
    ''' Dashboard nodes use image index 114. Among the handlers in this file, only double-click does
    ''' anything with a QueryDashBoard tag.
    ''' </summary>
    Private Sub AddQueryDashboardsItems(ByRef MyQueryDashboards As QueryDashBoards, ByVal MyObjectsNode As TreeNode)
        Dim Dv As QueryDashBoard
        Dim NewItemNode As TreeNode

        ' is there any thing
        If MyQueryDashboards Is Nothing Then Exit Sub
        If MyQueryDashboards.Count <= 0 Then Exit Sub

        ' process them
        For Each Dv In MyQueryDashboards
            NewItemNode = New TreeNode(Dv.ItemName, 114, 114)
            NewItemNode.Tag = Dv
            MyObjectsNode.Nodes.Add(NewItemNode)
        Next
    End Sub


    ''' <summary>
    ''' Checks run in a fixed order: Nothing, then empty, then CheckItemName, then whitespace-only.
    ''' Each rejection sets CancelEdit and calls BeginEdit, so the old label stays and the user is
    ''' put straight back into editing.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        Dim DynamicDocument As QueryDynamicDocument
        Dim ErrorInfo As VirtualErrorInfoBase
        Dim ReturnValue As Boolean
        Dim MySolution As Solution
        Dim MyQuery As QueryEditor

        ' nothing to do
        If e.Label Is Nothing Then
            ' WinForms passes a Nothing label when the edit was cancelled or the text was left
            ' unchanged, so no rename is attempted and label editing is switched off on the
            ' control.
            TreeViewControl.LabelEdit = False
            Exit Sub
        End If

        ' if cancel clicked then not process it
        If e.Label.Length <= 0 Then
            e.CancelEdit = True
            MessageBox.Show("Invalid name." & vbCr & "The name cannot be blank", "Node Label Edit")
            e.Node.BeginEdit()
            Exit Sub
        End If
        ' control name against our rules
        If Not Me.CheckItemName(e.Label) Then
            e.CancelEdit = True
            e.Node.BeginEdit()
            Exit Sub
        End If
        If e.Label.Length > 0 Then
            ' A label such as "   " has a length of 3 and gets past the earlier checks, so it is
            ' caught here and rejected without a message.
            If e.Label.Trim.Equals(String.Empty) Then
                e.CancelEdit = True
                e.Node.BeginEdit()
                Exit Sub
            End If
        End If

        ' The match is on the exact type, so a subclass of Solution or QueryEditor would not
        ' match. A tag of any other type keeps the new label and nothing else is renamed.
        Select Case e.Node.Tag.GetType
            Case GetType(Solution)
                MySolution = CType(e.Node.Tag, Solution)
                If MySolution IsNot Nothing Then
                    ' get dynamic document name
                    DynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(MySolution.ItemName)
                    If DynamicDocument IsNot Nothing Then
                        ErrorInfo = Nothing
                        FormMain.MainForm.SolutionClient.RenameQueryDynamicDocument(DynamicDocument, e.Label, ErrorInfo)
                    End If

                    ErrorInfo = Nothing
                    ' Only the result of RenameSolution decides the outcome. The ErrorInfo from
                    ' the dynamic document rename above is not checked.
                    ReturnValue = MySolution.Project.RenameSolution(MySolution, e.Label, ErrorInfo)
                    If ReturnValue Then
                        ' The start page is saved only after a successful solution rename.
                        FormMain.MainForm.DCStartPage.StartPage.SaveReport(True)
                        e.Node.EndEdit(False)
                        Exit Sub
                    Else
                        If DynamicDocument IsNot Nothing Then
                            ErrorInfo = Nothing
                            ' If the solution rename failed, the dynamic document is renamed back
                            ' to MySolution.ItemName, which undoes the earlier rename so the two
                            ' names stay in step.
                            FormMain.MainForm.SolutionClient.RenameQueryDynamicDocument(DynamicDocument, MySolution.ItemName, ErrorInfo)
                        End If
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                        Exit Sub
                    End If
                End If

            Case GetType(QueryEditor)
                MyQuery = CType(e.Node.Tag, QueryEditor)
                If MyQuery IsNot Nothing Then
                    ' get dynamic document name
                    DynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(MyQuery.Solution.ItemName)
                    If DynamicDocument IsNot Nothing Then
                        ErrorInfo = Nothing
                        DynamicDocument.RenameEditorQuery(MyQuery, e.Label, ErrorInfo)
                    End If

                    ErrorInfo = Nothing
                    ' The dynamic document copy was renamed first. Whether the new label is kept
                    ' depends only on the solution's RenameEditorQuery result, and the dynamic
                    ' document rename is not rolled back here.
                    ReturnValue = MyQuery.Solution.RenameEditorQuery(MyQuery, e.Label, ErrorInfo)
                    If ReturnValue Then
                        e.Node.EndEdit(False)
                        Exit Sub
                    Else
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                        Exit Sub
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only nodes tagged Solution or QueryEditor may be renamed. A missing node or tag also
    ''' switches LabelEdit off on the control.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        ' get reference

        If e.Node Is Nothing Then
            TreeViewControl.LabelEdit = False
            Exit Sub
        End If
        If e.Node.Tag Is Nothing Then
            TreeViewControl.LabelEdit = False
            Exit Sub
        End If

        ' control node type
        Select Case e.Node.Tag.GetType
            ' VB Select Case does not fall through, so this empty case leaves the edit allowed,
            ' just like the Return in the QueryEditor case.
            Case GetType(Solution)
            Case GetType(QueryEditor)
                Return
            Case Else
                e.CancelEdit = True
        End Select
    End Sub

    ''' <summary>
    ''' Every click first resets the state: the tooltip is cleared, the save label is disabled, the
    ''' previous node's colours are restored and all menu items are disabled. Only a tagged node
    ''' under the pointer turns items back on, so clicking on a blank area leaves every item
    ''' disabled.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyNode As TreeNode

        ' set tooltip to default
        If mvarTooltip IsNot Nothing Then mvarTooltip.ToolTipText = ""

        FormMain.MainForm.DCProjectExplorer.LabelSaveDynamicDocument.Enabled = False

        ' The previous highlight is undone using the control's own colours before the new node is
        ' chosen.
        If mvarSelectedNode IsNot Nothing Then
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If
        MenuExecuteItem.Enabled = False

        MenuDelete.Enabled = False
        MenuRename.Enabled = False
        MenuProperties.Enabled = False
        MenuExport.Enabled = False
        MenuExportToMaster.Enabled = False
        MenuMoveToLR.Enabled = False
        MenuEdit.Enabled = False
        ' find hittest of mouse
        MyNode = Me.NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then ' no selection
            PaintSelectedNode()
            Exit Sub
        End If
        ' A Select Case with only Case Else works as a plain test on the tag. PaintSelectedNode is
        ' still called on this exit path.
        Select Case MyNode.Index
            Case Else
                If MyNode.Tag Is Nothing Then
                    PaintSelectedNode()
                    Exit Sub
                End If
        End Select

        ' capture selected node
        TreeViewControl.SelectedNode = MyNode
        ' Double-click and the node colour reset on the next click both rely on this field.
        ' SelectedNode, set just above, is what OnMenuDelete reads.
        mvarSelectedNode = MyNode
        PaintSelectedNode()
        FormMain.MainForm.DCProjectExplorer.LabelSaveDynamicDocument.Enabled = True

        ' if solution
        Select Case MyNode.Tag.GetType
            Case GetType(Solution)
                MenuExecuteItem.Enabled = True
                MenuDelete.Enabled = True
                MenuRename.Enabled = True
                MenuProperties.Enabled = True
                MenuExport.Enabled = True
                ' Export to master is enabled only when the main form reports a master licence.
                MenuExportToMaster.Enabled = FormMain.MainForm.IsMasterLicence
                MenuMoveToLR.Enabled = True
                MenuEdit.Enabled = True
            ' Query editors never get Export, ExportToMaster or MoveToLR, so those items stay
            ' disabled from the reset.
            Case GetType(QueryEditor)
                MenuExecuteItem.Enabled = True
                MenuDelete.Enabled = True
                MenuRename.Enabled = True
                MenuProperties.Enabled = True
                MenuEdit.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' MouseDown runs first and has already set which menu items are enabled, so this handler only
    ''' positions and shows the menu.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MenuPosition As Point

        ' An empty menu is never shown.
        If PopupMenu.Items.Count <= 0 Then Exit Sub
        ' handle menu request
        If e.Button = MouseButtons.Right Then
            MenuPosition = New Point(e.X, e.Y)
            ' The click point is in tree client coordinates and is converted to screen
            ' coordinates, which Show expects.
            PopupMenu.Show(TreeViewControl.PointToScreen(MenuPosition))
        End If
    End Sub

    ''' <summary>
    ''' Only left-button drags of nodes tagged Solution or QueryEditor start a drag, and they always
    ''' offer Copy.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim ReturnValue As Object
        Dim DataObject As DataObject
        Dim EffectObject As DragDropEffects
        Dim DragItem As TreeNode
        Dim ReturnValueType As Type

        If e.Button <> MouseButtons.Left Then Exit Sub

        ' The exact type is compared, so a TreeNode subclass does not start a drag.
        If e.Item.GetType Is GetType(TreeNode) Then
            DragItem = CType(e.Item, TreeNode)
            ReturnValue = DragItem.Tag
            If ReturnValue Is Nothing Then Exit Sub
            ReturnValueType = ReturnValue.GetType


            ' if solution
            Select Case ReturnValueType
                Case GetType(Solution)
                Case GetType(QueryEditor)
                Case Else
                    Return
            End Select


            ' make dragdrop items
            DataObject = New DataObject
            EffectObject = DragDropEffects.Copy
            ' The runtime Type is used as the data format, so a drop target can fetch the object
            ' with GetType(Solution) or GetType(QueryEditor).
            DataObject.SetData(ReturnValueType, ReturnValue)
            TreeViewControl.DoDragDrop(DataObject, EffectObject)
        End If
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Acts on the node recorded by the last mouse-down, not on whatever is under the pointer when
    ''' the double-click arrives.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Solution As Solution

        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        ' if solution
        Select Case mvarSelectedNode.Tag.GetType
            Case GetType(Solution)
                Solution = Nothing
                Solution = CType(mvarSelectedNode.Tag, Solution)
                ' The solution's current location, name and file are recorded as its original
                ' values before ExecuteItem runs.
                Solution.ItemOriginalLocation = Solution.ItemLocation
                Solution.ItemOriginalName = Solution.ItemName
                Solution.ItemOriginalFile = Solution.ItemFile
                ExecuteItem(Solution, mvarSelectedNode)
            Case GetType(QueryEditor)
                ' Each cast picks the ExecuteItem overload for that tag type.
                ExecuteItem(CType(mvarSelectedNode.Tag, QueryEditor), mvarSelectedNode)
            Case GetType(QueryDashBoard)
                ExecuteItem(CType(mvarSelectedNode.Tag, QueryDashBoard), mvarSelectedNode)

        End Select
    End Sub

    ''' <summary>
    ''' The text is rebuilt on every move, and the global ShowToolTip switch on the main form blanks
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ToolTipText As String
        Dim ItemName As String
        Dim MyNode As TreeNode

        If FormMain.MainForm.ShowToolTip = False Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        ToolTipText = ""
        ItemName = ""
        ' hittest and display the node informations
        MyNode = Me.NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        Else
            If MyNode.Tag Is Nothing Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
        End If

        Select Case MyNode.Tag.GetType
            Case GetType(Solution)
                ' set default tooltip
                ItemName = CType(MyNode.Tag, Solution).ItemName
                ' A solution with 3 queries and 1 dashboard produces "Queries       : 3" and
                ' "Dashboards    : 1", each followed by a newline.
                ToolTipText = ToolTipText & "Queries       : " & CType(MyNode.Tag, Solution).QueryEditors.Count.ToString & vbNewLine
                ToolTipText = ToolTipText & "Dashboards    : " & CType(MyNode.Tag, Solution).QueryDashboards.Count.ToString & vbNewLine
            Case GetType(QueryEditor)
                ItemName = CType(MyNode.Tag, QueryEditor).ItemName
                ToolTipText = ToolTipText & "Server      : " & CType(MyNode.Tag, QueryEditor).ServerName & vbNewLine
                ToolTipText = ToolTipText & "Database : " & CType(MyNode.Tag, QueryEditor).DatabaseName & vbNewLine
                ' The cube line has no trailing newline, so the query tooltip ends without a blank
                ' line.
                ToolTipText = ToolTipText & "Cube        : " & CType(MyNode.Tag, QueryEditor).CubeName
        End Select

        ' The text is assigned only when it differs, so repeated moves over the same node do not
        ' reset the tooltip.
        If ToolTipText <> mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = ToolTipText
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Wired to MenuDelete.Click and acts on the control's SelectedNode, which mouse-down sets.
    ''' Nothing is deleted unless the user answers Yes.
    ''' </summary>
    Public Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        Dim DynamicDocument As QueryDynamicDocument
        Dim ErrorInfo As VirtualErrorInfoBase
        Dim DynDir As System.IO.DirectoryInfo
        Dim Solution As Solution
        Dim Query As QueryEditor

        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub


        ' Any exception stops the remaining steps and is shown in a message; steps already done stay done.
        Try
            ' if solution
            Select Case Me.TreeViewControl.SelectedNode.Tag.GetType
                Case GetType(Solution)
                    Solution = CType(Me.TreeViewControl.SelectedNode.Tag, Solution)
                    If MessageBox.Show("'" & Solution.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        Try
                            ' The folder is the project location joined with the solution name;
                            ' for example, location P and solution Sales give P\Sales. The folder
                            ' is deleted recursively as the last step.
                            DynDir = New System.IO.DirectoryInfo(Solution.Project.ItemLocation & "\" & Solution.ItemName)
                            ' find dynamic document
                            DynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(Solution.ItemName)
                            ' FindNode is cleared before FindTreeNode, so the removal below can
                            ' only use a node found by this search.
                            FindNode = Nothing
                            FindTreeNode(Solution, Nothing, True)
                            ' A registered dynamic document is unregistered. Otherwise the
                            ' temporary documents are checked, and a match there has its file
                            ' deleted, its solution unregistered from the project and its entry
                            ' removed from the list.
                            If DynamicDocument IsNot Nothing Then
                                ' clear startpage item
                                FormMain.MainForm.DCStartPage.RemoveNode(Solution)
                                ErrorInfo = Nothing
                                ' unload dynamic document
                                FormMain.MainForm.SolutionClient.UnRegisterQueryDynamicDocument(DynamicDocument, ErrorInfo)
                            Else
                                ' The temporary list is indexed by name only when it has at least
                                ' one entry.
                                If FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then DynamicDocument = FormMain.MainForm.SolutionClient.TempDynamicDocuments(Solution.ItemName)
                                If DynamicDocument IsNot Nothing Then
                                    FormMain.MainForm.DCStartPage.RemoveNode(Solution)
                                    ' delete file
                                    If System.IO.File.Exists(DynamicDocument.ItemFile) Then
                                        System.IO.File.Delete(DynamicDocument.ItemFile)
                                    End If
                                    ' remove from solutions project
                                    ErrorInfo = Nothing
                                    DynamicDocument.Project.UnRegisterSolution(DynamicDocument.Solution, ErrorInfo)
                                    FormMain.MainForm.SolutionClient.TempDynamicDocuments.Remove(DynamicDocument)
                                End If
                            End If


                            ' The tree node is removed only after the documents are cleaned up,
                            ' and the folder on disk goes last.
                            If FindNode IsNot Nothing Then
                                Me.TreeViewControl.Nodes.Remove(FindNode)
                            End If
                            If DynDir.Exists Then DynDir.Delete(True)
                        Catch ex As Exception
                            ' This inner handler catches errors from the solution branch itself,
                            ' so the outer handler only sees errors from the remaining code.
                            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                Case GetType(QueryEditor)
                    Query = CType(Me.TreeViewControl.SelectedNode.Tag, QueryEditor)
                    If MessageBox.Show("'" & Query.ItemName & "' will be deleted permenantly", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' get dynamic document name
                        DynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(Query.Solution.ItemName)
                        If DynamicDocument IsNot Nothing Then
                            ErrorInfo = Nothing
                            ' The query is removed from the dynamic document first, and the result
                            ' of that step is not checked.
                            DynamicDocument.UnRegisterEditorQuery(Query, ErrorInfo)
                        End If

                        ErrorInfo = Nothing
                        ' The tree node is removed only if the solution reports that it
                        ' unregistered the query.
                        If Query.Solution.UnRegisterEditorQuery(Query, ErrorInfo) Then
                            Me.TreeViewControl.SelectedNode.Remove()
                        End If

                    End If
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub ErrorTreeViewSelection()
        ' Shows an information box asking the user to select an object before using a function
        ' button.
        MessageBox.Show("You did not make any selection." & vbCrLf & "Please select object and then press appropriate function button.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

End Class

End Namespace
