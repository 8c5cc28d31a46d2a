' Handles the explorer tree's delete, rename, view and execute commands for solution items in this
' part of ObjectExplorer. The parameterless entry points read the selected node's Tag, pick a
' typed overload by exact runtime type name, and pass it the item and its node. The typed
' overloads check that the server, database and cube names are present, read the item's Cube while
' a connection status is shown, and hand the item to FormMain.MainForm when a cube comes back.
' Histories are viewed through a CPHistory built from them, and history collections fan out to the
' single-history overloads. FindTreeNode searches the tree recursively for a project by name and
' records the hit in the shared mvarFindNode field.
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class ObjectExplorer
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

        ''' <summary>
        ''' Deletes one history from its owning query editor after the user confirms. Nothing
        ''' happens when the history has no Parent. The history named exactly "CPH-1" is refused
        ''' with a warning, and so is the one whose name matches the editor's final entry. Example:
        ''' with histories CPH-1, CPH-2 and CPH-3 under one editor, only CPH-2 can be deleted.
        ''' </summary>
        Friend Overridable Sub DeleteItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory, ByVal MyNode As TreeNode)
            Dim MyEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Dim MyQueryBase As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase
            Dim MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
            If Not MyItem.Parent Is Nothing Then
                ' This is a case-sensitive name comparison, so the history is protected by its
                ' name rather than by its position in the list.
                If MyItem.ItemName = "CPH-1" Then
                    MessageBox.Show("First history object can not be deleted", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' The parent must be a QueryEditor; for any other parent type CType raises
                ' InvalidCastException before any message or deletion.
                MyEditor = CType(MyItem.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
                ' The last entry is found at index Count - 1 and compared by ItemName, so any
                ' history that shares that name is also refused.
                If MyItem.ItemName = MyEditor.QueryHistories(MyEditor.QueryHistories.Count - 1).ItemName Then
                    MessageBox.Show("Last history object can not be deleted", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Only a Yes answer goes on; No leaves both the history and the tree untouched.
                If MessageBox.Show("'" & MyItem.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' The main form is told about the deletion after the history is unregistered
                    ' from its parent.
                    MyQueryBase = MyItem.Parent()
                    ' Cleared so that the failure message adds a description only when
                    ' UnRegisterHistory hands back error info.
                    MyErrorInfo = Nothing
                    ' The tree node is removed only when unregistering succeeds. On failure the
                    ' node stays and a message is shown.
                    If MyQueryBase.UnRegisterHistory(MyItem, MyErrorInfo) = True Then
                        FormMain.MainForm.DeleteItem(MyItem)
                        MyNode.Remove()
                    Else
                        ' Example: a failed delete of CPH-2 that comes with error info shows
                        ' "'CPH-2' could not be deleted: " followed by the description; without
                        ' error info the text ends after "deleted".
                        MessageBox.Show("'" & MyItem.ItemName & "' could not be deleted" & If(MyErrorInfo Is Nothing, "", ": " & MyErrorInfo.Description), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Starts in-place label editing on the selected node when its Tag is exactly a Project,
        ''' Solution, QueryDesigner or QueryEditor. For any other tag type LabelEdit is switched
        ''' off, so clicking the label cannot start an edit.
        ''' </summary>
        Friend Overridable Sub RenameItem()
            If Not Me.TreeViewControl.SelectedNode Is Nothing Then
                If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                ' Matching on FullName is an exact type test: a tag whose type derives from one of
                ' these classes has a different full name and falls to Case Else.
                Select Case Me.TreeViewControl.SelectedNode.Tag.GetType.FullName
                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project).FullName, GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName, GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner).FullName, GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor).FullName
                        Me.TreeViewControl.LabelEdit = True
                        ' BeginEdit is skipped when an edit is already in progress on that node.
                        If Me.TreeViewControl.SelectedNode.IsEditing = False Then Me.TreeViewControl.SelectedNode.BeginEdit()
                    Case Else
                        Me.TreeViewControl.LabelEdit = False
                End Select
            End If
        End Sub
        Friend Sub RenameItem(ByRef MyEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
        End Sub
        ''' <summary>
        ''' Opens the selected node's item for viewing by casting its Tag to the matching overload.
        ''' Tags of any unlisted type, such as Project, and nodes without a tag do nothing.
        ''' </summary>
        Friend Overridable Sub ViewItem()
            If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
            Select Case Me.TreeViewControl.SelectedNode.Tag.GetType.FullName
                ' Solution tags reach an Overridable overload with no statements in this class, so
                ' nothing opens unless a derived class overrides it.
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName
                    ViewItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner).FullName
                    ViewItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor).FullName
                    ViewItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor), Me.TreeViewControl.SelectedNode)
                ' CPHistory is tested before QueryHistory, but because the match compares exact
                ' full names, the order of these two cases does not change which one runs.
                Case GetType(CPHistory).FullName
                    ViewItem(CType(Me.TreeViewControl.SelectedNode.Tag, CPHistory), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory).FullName
                    ViewItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories).FullName
                    ViewItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories), Me.TreeViewControl.SelectedNode)
                Case Else
                    Exit Select
            End Select
        End Sub
        Friend Overridable Sub ViewItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, ByVal MyNode As System.Windows.Forms.TreeNode)
        End Sub
        ''' <summary>
        ''' Views a query designer only after confirming that its server, database and cube names
        ''' are each non-null and not blank. A value such as "  " trims to length 0 and stops the
        ''' view without a message.
        ''' </summary>
        Friend Overridable Sub ViewItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyItem Is Nothing Then Exit Sub
            Dim MyServerName As String = MyItem.ServerName
            Dim MyCatalogName As String = MyItem.DatabaseName
            Dim MyCubeName As String = MyItem.CubeName
            If MyServerName Is Nothing Then Exit Sub
            If MyCatalogName Is Nothing Then Exit Sub
            If MyCubeName Is Nothing Then Exit Sub
            If MyServerName.Trim.Length <= 0 Then Exit Sub
            If MyCatalogName.Trim.Length <= 0 Then Exit Sub
            If MyCubeName.Trim.Length <= 0 Then Exit Sub
            ' The status placeholders are filled as cube, server, then database. The text stays on
            ' the status panel only while the Cube property is read, and is then cleared with an
            ' empty string.
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))
            Dim MyNewCube As Cube = MyItem.Cube
            FormMain.MainForm.SetPanelStatus("")
            ' When Cube is Nothing the view is dropped without any message.
            If Not MyNewCube Is Nothing Then
                FormMain.MainForm.ViewItem(MyItem)
            Else
            End If
        End Sub
        ''' <summary>
        ''' Uses the same checks and status handling as the designer overload, then passes the
        ''' editor itself to the main form.
        ''' </summary>
        Friend Overridable Sub ViewItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyItem Is Nothing Then Exit Sub
            Dim MyServerName As String = MyItem.ServerName
            Dim MyCatalogName As String = MyItem.DatabaseName
            Dim MyCubeName As String = MyItem.CubeName
            If MyServerName Is Nothing Then Exit Sub
            If MyCatalogName Is Nothing Then Exit Sub
            If MyCubeName Is Nothing Then Exit Sub
            If MyServerName.Trim.Length <= 0 Then Exit Sub
            If MyCatalogName.Trim.Length <= 0 Then Exit Sub
            If MyCubeName.Trim.Length <= 0 Then Exit Sub
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))
            Dim MyNewCube As Cube = MyItem.Cube
            FormMain.MainForm.SetPanelStatus("")
            If Not MyNewCube Is Nothing Then
                FormMain.MainForm.ViewItem(MyItem)
            Else
            End If
        End Sub
        ''' <summary>
        ''' Validates the CPHistory's server, database and cube names the same way, but reads no
        ''' cube here; the item goes straight to the main form.
        ''' </summary>
        Friend Overridable Sub ViewItem(ByVal MyItem As CPHistory, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyItem Is Nothing Then Exit Sub
            If MyItem.ServerName Is Nothing Then Exit Sub
            If MyItem.DatabaseName Is Nothing Then Exit Sub
            If MyItem.CubeName Is Nothing Then Exit Sub
            If MyItem.ServerName.Trim.Length <= 0 Then Exit Sub
            If MyItem.DatabaseName.Trim.Length <= 0 Then Exit Sub
            If MyItem.CubeName.Trim.Length <= 0 Then Exit Sub
            FormMain.MainForm.ViewItem(MyItem)
        End Sub
        Friend Overridable Sub ViewItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory, ByVal MyNode As System.Windows.Forms.TreeNode)
            ' Any exception while building or showing the snapshot is reported in a message, and
            ' a failing history shows nothing.
            Try
                ' The history is wrapped in a CPHistory built from it, so the CPHistory overload's
                ' validation and main-form call are reused.
                Dim MyCubeInfo As New CPHistory(MyItem)
                If MyCubeInfo Is Nothing Then Exit Sub
                ViewItem(MyCubeInfo, MyNode)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub
        ''' <summary>
        ''' Views each history in the collection that has a Parent, with one main-form call per
        ''' history. A null or empty collection, or one without a Parent, does nothing. Because the
        ''' single-history overload catches its own exceptions, one failing history does not stop
        ''' the rest.
        ''' </summary>
        Protected Overridable Sub ViewItem(ByVal MyQueryInternalDesigners As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyQueryInternalDesigners Is Nothing Then Exit Sub
            If MyQueryInternalDesigners.Parent Is Nothing Then Exit Sub
            If MyQueryInternalDesigners.Count <= 0 Then Exit Sub
            For Each MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory In MyQueryInternalDesigners
                If Not MyItem.Parent Is Nothing Then ViewItem(MyItem, MyNode)
            Next
        End Sub
        ''' <summary>
        ''' Runs the selected node's item. Projects, Project, Solution and QueryParameters tags
        ''' match a Case with no statements, and Visual Basic cases do not fall through. So those
        ''' tags do nothing, as do unlisted types and nodes without a tag.
        ''' </summary>
        Friend Overridable Sub ExecuteItem()
            If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
            Select Case Me.TreeViewControl.SelectedNode.Tag.GetType.FullName
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Projects).FullName
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project).FullName
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner).FullName
                    ExecuteItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor).FullName
                    ExecuteItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameters).FullName
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter).FullName
                    ExecuteItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories).FullName
                    ExecuteItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories), Me.TreeViewControl.SelectedNode)
                Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory).FullName
                    ExecuteItem(CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory), Me.TreeViewControl.SelectedNode)
                Case Else
                    Exit Select
            End Select
        End Sub
        ''' <summary>
        ''' Runs a query designer using the same name checks and connection status as viewing, then
        ''' calls FormMain.MainForm.ExecuteItem when the Cube read returns an object.
        ''' </summary>
        Friend Overridable Sub ExecuteItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyItem Is Nothing Then Exit Sub
            Dim MyServerName As String = MyItem.ServerName
            Dim MyCatalogName As String = MyItem.DatabaseName
            Dim MyCubeName As String = MyItem.CubeName
            If MyServerName Is Nothing Then Exit Sub
            If MyCatalogName Is Nothing Then Exit Sub
            If MyCubeName Is Nothing Then Exit Sub
            If MyServerName.Trim.Length <= 0 Then Exit Sub
            If MyCatalogName.Trim.Length <= 0 Then Exit Sub
            If MyCubeName.Trim.Length <= 0 Then Exit Sub
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))
            Dim MyNewCube As Cube = MyItem.Cube
            FormMain.MainForm.SetPanelStatus("")
            If Not MyNewCube Is Nothing Then
                FormMain.MainForm.ExecuteItem(MyItem)
            Else
            End If
        End Sub
        ''' <summary>
        ''' The server, database and cube names and the Cube itself are all read from the history's
        ''' Parent query; a history without a Parent is ignored.
        ''' </summary>
        Friend Overridable Sub ExecuteItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyItem Is Nothing Then Exit Sub
            If MyItem.Parent Is Nothing Then Exit Sub
            Dim MyServerName As String = MyItem.Parent.ServerName
            Dim MyCatalogName As String = MyItem.Parent.DatabaseName
            Dim MyCubeName As String = MyItem.Parent.CubeName
            If MyServerName Is Nothing Then Exit Sub
            If MyCatalogName Is Nothing Then Exit Sub
            If MyCubeName Is Nothing Then Exit Sub
            If MyServerName.Trim.Length <= 0 Then Exit Sub
            If MyCatalogName.Trim.Length <= 0 Then Exit Sub
            If MyCubeName.Trim.Length <= 0 Then Exit Sub
            ' The placeholders get the parent's cube, server and database names, in the same order
            ' the other overloads use.
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyCubeName, MyServerName, MyCatalogName))
            Dim MyNewCube As Cube = MyItem.Parent.Cube
            FormMain.MainForm.SetPanelStatus("")
            If Not MyNewCube Is Nothing Then
                FormMain.MainForm.ExecuteItem(MyItem)
            Else
            End If
        End Sub
        ''' <summary>
        ''' Runs a query editor with the same validation and cube check as the designer overload;
        ''' both optional flags default to False.
        ''' </summary>
        Friend Overridable Sub ExecuteItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, ByVal MyNode As System.Windows.Forms.TreeNode, Optional ByVal MyRunParameter As Boolean = False, Optional ByVal MyDynamicDocument As Boolean = False)
            If MyItem Is Nothing Then Exit Sub
            Dim MyServerName As String = MyItem.ServerName
            Dim MyCatalogName As String = MyItem.DatabaseName
            Dim MyCubeName As String = MyItem.CubeName
            If MyServerName Is Nothing Then Exit Sub
            If MyCatalogName Is Nothing Then Exit Sub
            If MyCubeName Is Nothing Then Exit Sub
            If MyServerName.Trim.Length <= 0 Then Exit Sub
            If MyCatalogName.Trim.Length <= 0 Then Exit Sub
            If MyCubeName.Trim.Length <= 0 Then Exit Sub
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))
            Dim MyNewCube As Cube = MyItem.Cube
            FormMain.MainForm.SetPanelStatus("")
            If Not MyNewCube Is Nothing Then
                FormMain.MainForm.ExecuteItem(MyItem)
            Else
            End If
        End Sub
        ''' <summary>
        ''' Asks for parameter values before running. Once the parent's cube is available, a modal
        ''' DialogSelectQueryParameter is built for the parameter in the main form's selected
        ''' language, and the query runs only if the dialog reports OK.
        ''' </summary>
        Friend Overridable Sub ExecuteItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter, ByVal MyNode As System.Windows.Forms.TreeNode)
            Dim MySelectParameterDialog As DialogSelectQueryParameter
            Dim MyRunQuery As Boolean = False
            If MyItem Is Nothing Then Exit Sub
            ' The connection names come from the parameter's Parent.
            Dim MyServerName As String = MyItem.Parent.ServerName
            Dim MyCatalogName As String = MyItem.Parent.DatabaseName
            Dim MyCubeName As String = MyItem.Parent.CubeName
            If MyServerName Is Nothing Then Exit Sub
            If MyCatalogName Is Nothing Then Exit Sub
            If MyCubeName Is Nothing Then Exit Sub
            If MyServerName.Trim.Length <= 0 Then Exit Sub
            If MyCatalogName.Trim.Length <= 0 Then Exit Sub
            If MyCubeName.Trim.Length <= 0 Then Exit Sub
            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyCubeName, MyServerName, MyCatalogName))
            Dim MyNewCube As Cube = MyItem.Parent.Cube
            FormMain.MainForm.SetPanelStatus("")
            If Not MyNewCube Is Nothing Then
                ' The dialog takes the main form's two image lists before SetButtonIcons is
                ' called.
                MySelectParameterDialog = New DialogSelectQueryParameter(MyItem, FormMain.MainForm.SelectedLanguage)
                MySelectParameterDialog.ImageList16 = FormMain.MainForm.ImageList16
                MySelectParameterDialog.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                MySelectParameterDialog.SetButtonIcons()
                ' ShowDialog with Me as owner blocks until the dialog closes.
                MySelectParameterDialog.ShowDialog(Me)
                ' DialogOk is copied into MyRunQuery before Close and Dispose, so the result is
                ' read while the dialog object is still alive, and the query runs only after the
                ' dialog is gone.
                If MySelectParameterDialog.DialogOk = True Then
                    MyRunQuery = True
                Else
                End If
                MySelectParameterDialog.Close()
                MySelectParameterDialog.Dispose()
                MySelectParameterDialog = Nothing
                If MyRunQuery = True Then
                    FormMain.MainForm.ExecuteItem(MyItem)
                Else
                End If
            Else
            End If
        End Sub
        ''' <summary>
        ''' Runs each history in the collection whose Parent is set and whose MdxCommand is not
        ''' empty.
        ''' </summary>
        Friend Overridable Sub ExecuteItem(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories, ByVal MyNode As System.Windows.Forms.TreeNode)
            If MyItem Is Nothing Then Exit Sub
            If MyItem.Parent Is Nothing Then Exit Sub
            If MyItem.Count <= 0 Then Exit Sub
            For Each MyItem2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory In MyItem
                ' This parses as (Parent Is Nothing) = False, so it is true only when a parent
                ' exists.
                If MyItem2.Parent Is Nothing = False Then
                    ' Visual Basic's <> treats a Nothing string as equal to "", so histories with
                    ' no command are skipped too, while a command of only spaces still runs.
                    ' Unlike the view path, an exception from one history is not caught here and
                    ' ends the loop.
                    If MyItem2.MdxCommand <> "" Then ExecuteItem(MyItem2, MyNode)
                End If
            Next
        End Sub
        ''' <summary>
        ''' A Boolean function with no Return yields False, so this returns False unless a derived
        ''' class overrides it.
        ''' </summary>
        Friend Overridable Function CreateProject() As Boolean
        End Function
        Friend Overridable Sub CreateSolution()
        End Sub
        Friend Overridable Sub CreateQueryDesignerItem(Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyIncludeMdx As Boolean = False, Optional ByVal UseName As Boolean = False)
        End Sub
        Friend Overridable Sub CreateQueryEditorItem(Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyIncludeMdx As Boolean = False)
        End Sub
        Friend Overridable Sub CreateQueryDocumentItem(Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyIncludeMdx As Boolean = False)
        End Sub
        Friend Overridable Sub CreateQueryDocumentGroup(Optional ByVal MyOpenItem As Boolean = True)
        End Sub
        Friend Overridable Sub CreateQueryDocumentPanel(Optional ByVal MyOpenItem As Boolean = True)
        End Sub
        Friend Overridable Sub CreateNewParameter()
        End Sub
        Friend Overridable Sub LoadItemInWorkspace()
        End Sub
        Friend Overridable Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project, Optional ByVal MyCreateDesigner As Boolean = True)
        End Sub
        Friend Overridable Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, Optional ByVal MyCreateDesigner As Boolean = True, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyRunParameter As Boolean = False, Optional ByVal MyCheckEditorInclude As Boolean = False)
        End Sub
        Friend Overridable Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, Optional ByVal MyRunItem As Boolean = False)
        End Sub
        Friend Overridable Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyRunWithParameters As Boolean = False, Optional ByVal MyDynamicDocument As Boolean = False)
        End Sub
        ''' <summary>
        ''' Returns Nothing here, so callers get no editor unless an override supplies one.
        ''' </summary>
        Friend Overridable Function LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyCheckName As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Return Nothing
        End Function
        Friend Overridable Sub LoadItemInWorkspace(ByVal MyItem As CPHistory, Optional ByVal MyRunItem As Boolean = False)
        End Sub
        ''' <summary>
        ''' Searches the tree depth-first for a node whose Tag is exactly a Project with the same
        ''' ItemName, can select that node, and stores it in mvarFindNode. That field also acts as a
        ''' stop flag: while it holds a node, this call and every later call return at once, so it
        ''' must be Nothing before a new search starts.
        ''' </summary>
        Friend Overridable Sub FindTreeNode(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
            If mvarFindNode IsNot Nothing Then Exit Sub
            Dim MyTempNode As TreeNode = Nothing
            ' A call without a collection starts at the tree's root nodes; recursive calls pass in
            ' each node's children.
            If MyNodes Is Nothing Then MyNodes = Me.TreeViewControl.Nodes
            For Each MyTempNode In MyNodes
                If MyTempNode.Tag IsNot Nothing Then
                    If MyTempNode.Tag.GetType.FullName = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project).FullName Then
                        With CType(MyTempNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project)
                            ' String.Equals is ordinal and case-sensitive, so "Sales" does not
                            ' match "sales".
                            If .ItemName.Equals(MyItem.ItemName) Then
                                If MySelectNode Then
                                    ' The previously selected node gets the tree's own back and
                                    ' fore colors back before the new node takes its place.
                                    If Not mvarSelectedNode Is Nothing Then
                                        mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
                                        mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
                                        mvarSelectedNode = Nothing
                                    End If
                                    mvarSelectedNode = MyTempNode
                                    Me.TreeViewControl.SelectedNode = mvarSelectedNode
                                    ' Selection-changed handling runs before PaintSelectedNode,
                                    ' and both run after mvarSelectedNode already points at the
                                    ' new node.
                                    Me.OnSelectedNodeChanged()
                                    Me.PaintSelectedNode()
                                End If
                                mvarFindNode = MyTempNode
                                Exit Sub
                            End If
                        End With
                    End If
                Else
                End If
                ' Children are searched even when their parent node has no Tag or a tag that is
                ' not a Project.
                If MyTempNode.Nodes.Count > 0 Then FindTreeNode(MyItem, MyTempNode.Nodes, MySelectNode)
            Next
        End Sub
    End Class
End Namespace
