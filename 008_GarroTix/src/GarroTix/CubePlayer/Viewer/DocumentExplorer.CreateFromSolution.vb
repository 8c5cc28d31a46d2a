' Builds and saves a dynamic document configuration file (.dyndoc-cfg) from either the items
' queued in the workspace document generator or the editor or dashboard children of one tree node.
' Both overloads follow the same path: check the main form's shared state, propose a file name,
' let the user confirm name, location and options in a create-file dialog, clear the way for
' replacing an existing document, then write an XML file whose Designers, Editors and Dashboards
' sections hold each item's outer XML. A registered document is then registered with the solution
' client and added to this tree as a solution. An unregistered one is only handed to the
' repository explorer. All state is read through FormMain.MainForm, so the main form and its
' solution client must exist before either overload runs.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.Controls
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Xml
Imports System.IO

Imports GarroTix.CubePlayer.Interfaces.MenuItems

Imports System.Collections.Generic

Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Orion.Core

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DocumentExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region "Dynamic Document"
    ''' <summary>
    ''' Collects the outer XML of every QueryDesigner, QueryEditor and QueryDashBoard held in the
    ''' Tag of the document generator's data items. It returns quietly when the solution client, its
    ''' dynamic project, the generator control or its item list is missing, or when the list is
    ''' empty. Any exception, including one from deleting, parsing or saving, is shown in an error
    ''' message box rather than rethrown.
    ''' </summary>
    Friend Sub CreateDynamicDocument(ByRef MyItem As Solution)
        Dim ItemName As String = ""
        Dim ItemDescription As String = ""
        Dim ItemFile As String = ""
        Dim ItemRegister As Boolean
        Dim ItemAllowReplacing As Boolean
        Dim DocumentExplorerIndex As Integer = -1
        Dim strName As String
        Try
            If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then Exit Sub
            If FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl Is Nothing Then Exit Sub
            If FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.DataItems Is Nothing Then Exit Sub
            If FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.DataItems.Count <= 0 Then Exit Sub

            ' ItemName, as it stands after this call, becomes the dialog's suggested name. An
            ' empty result leaves through Exit Try, so the cursor is still reset at the end.
            ItemFile = Me.GetDynamicDocumentFileName(ItemName, 1, 100000)
            If ItemFile = "" Then Exit Try

            Dim ItemStoreResult As Boolean = False
            Dim ItemRegisterResult As Boolean = False

            Dim CreateFileDialog As DialogCreateFile = New DialogCreateFile

            ' Assigned through the type name rather than the instance, so this is shared state and
            ' not a per-dialog setting.
            DialogCreateFile.LocationList.Source1 = "QE"
            CreateFileDialog.ItemExtension = ".dyndoc-cfg"
            CreateFileDialog.ItemName = ItemName
            CreateFileDialog.RegisteredLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation

            ' An empty configured directory falls back to the dynamic project's location. A
            ' non-empty one overrides it as the starting folder, while RegisteredLocation above
            ' always stays the project location.
            If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                CreateFileDialog.ItemLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
            Else
                CreateFileDialog.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
            End If

            CreateFileDialog.ItemExtension = ".dyndoc-cfg"
            CreateFileDialog.AllowReplacing = True
            CreateFileDialog.ShowDialog()

            ' ItemStoreResult first serves as the "user confirmed" flag. It is cleared again
            ' before the replace step reuses it.
            If CreateFileDialog.DialogOk = True Then
                ItemStoreResult = True
                ItemName = CreateFileDialog.ItemName
                ItemFile = CreateFileDialog.ItemFile
                ItemRegister = CreateFileDialog.Register
                ItemAllowReplacing = CreateFileDialog.AllowReplacing
                ItemDescription = CreateFileDialog.ItemDescription
            End If
            ' The dialog is closed and disposed whether or not it was confirmed, because its
            ' results have already been copied into locals.
            CreateFileDialog.Close()
            CreateFileDialog.Dispose()
            CreateFileDialog = Nothing

            If ItemStoreResult = False Then Exit Sub

            ItemStoreResult = False

            ' The replace rules: to register and replace, the same-named registered document is
            ' unregistered; an unregistered file of that name is overwritten. If the client has
            ' no registered documents at all, the file on disk is deleted instead. Without
            ' registering, replacing deletes the file on disk. If the file to replace is not
            ' found, ItemStoreResult stays False and the could-not-add message is shown.
            If ItemRegister = True Then

                If ItemAllowReplacing = True Then

                    If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then
                        ' When Item gives Nothing, no registered document has this name. There is
                        ' nothing to remove, and the save below overwrites any file at ItemFile.
                        Dim DynamicDocument As QueryDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(ItemName)
                        If Not DynamicDocument Is Nothing Then
                            ' FindNode is cleared first so that a match left over from an earlier
                            ' search is not taken for this one. FindTreeNode then leaves its
                            ' result there.
                            Me.FindNode = Nothing
                            Me.FindTreeNode(ItemName, Nothing, False)
                            Dim errInfo As VirtualErrorInfoBase = Nothing
                            ' The tree node is removed only after unregistering succeeds. If
                            ' unregistering fails, ItemStoreResult stays False and the
                            ' could-not-add message follows.
                            If DynamicDocument.Client.UnRegisterQueryDynamicDocument(DynamicDocument, errInfo) = True Then
                                If Not Me.FindNode Is Nothing Then
                                    ' Index is read before Remove, while the node still has a
                                    ' position in its parent.
                                    DocumentExplorerIndex = Me.FindNode.Index
                                    Me.FindNode.Remove()
                                End If
                                ItemStoreResult = True
                            End If
                        Else
                            ItemStoreResult = True
                        End If
                    Else
                        If File.Exists(ItemFile) = True Then
                            File.Delete(ItemFile)
                            ItemStoreResult = True
                        End If
                    End If

                Else
                    ' Registering without replacing does no existence check. The StreamWriter
                    ' below opens ItemFile with append set to False, so an existing file at that
                    ' path is overwritten.
                    ItemStoreResult = True
                End If

            Else
                If ItemAllowReplacing = True Then
                    If File.Exists(ItemFile) = True Then
                        File.Delete(ItemFile)
                        ItemStoreResult = True
                    End If
                Else
                    ' As in the registered branch, not replacing skips every existence check.
                    ItemStoreResult = True
                End If

            End If

            If ItemStoreResult = False Then
                Me.ErrorMessage_CouldNotAdd()
                Exit Sub
            End If

            ' The declaration is created first but inserted only after the root has been appended,
            ' because InsertBefore needs the root to already be a child of the document. This
            ' makes the declaration the first node.
            Dim DocumentXml As CubePlayerXmlDocument = New CubePlayerXmlDocument
            Dim Xdc As XmlDeclaration = DocumentXml.CreateXmlDeclaration("1.0", "UTF-16", "")

            Dim ElementQueryDynamicDocument As XmlElement = DocumentXml.CreateElement("QueryDynamicDocument")
            ElementQueryDynamicDocument.SetAttribute("name", ItemName)
            ElementQueryDynamicDocument.SetAttribute("description", ItemDescription)

            DocumentXml.AppendChild(ElementQueryDynamicDocument)
            DocumentXml.InsertBefore(Xdc, ElementQueryDynamicDocument)

            ' The three sections are appended in the fixed order Designers, Editors, Dashboards.
            ' All three are always written, even when they stay empty.
            Dim ElementDesigners As XmlElement = DocumentXml.CreateElement("Designers")
            ElementQueryDynamicDocument.AppendChild(ElementDesigners)

            Dim ElementEditors As XmlElement = DocumentXml.CreateElement("Editors")
            ElementQueryDynamicDocument.AppendChild(ElementEditors)

            Dim ElementDashboards As XmlElement = DocumentXml.CreateElement("Dashboards")
            ElementQueryDynamicDocument.AppendChild(ElementDashboards)

            Dim ResultDesigners As String = ""
            Dim ResultEditors As String = ""
            Dim ResultDashboards As String = ""

            ' Each Tag is matched by exact runtime type through GetType Is, so an instance of a
            ' derived class matches no case and is skipped. Items without a Tag are skipped too.
            ' Fragments of one kind are concatenated in list order.
            For Each DataItem As ListViewItem In FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.DataItems
                If Not DataItem.Tag Is Nothing Then
                    Select Case True
                        Case DataItem.Tag.GetType Is GetType(QueryDesigner)
                            strName = CType(DataItem.Tag, QueryDesigner).GetOuterXML()
                            ' Empty fragments are dropped. For example, three designers returning
                            ' "<a/>", "" and "<b/>" leave ResultDesigners as "<a/><b/>".
                            If strName <> "" Then ResultDesigners = ResultDesigners & strName
                        Case DataItem.Tag.GetType Is GetType(QueryEditor)
                            strName = CType(DataItem.Tag, QueryEditor).GetOuterXML()
                            If strName <> "" Then ResultEditors = ResultEditors & strName
                        Case DataItem.Tag.GetType Is GetType(QueryDashBoard)
                            strName = CType(DataItem.Tag, QueryDashBoard).GetOuterXML()
                            If strName <> "" Then ResultDashboards = ResultDashboards & strName
                    End Select
                End If
            Next

            ' InnerXml parses the joined fragments, so a malformed fragment throws and ends in the
            ' error message box. By then any replaced document has already been unregistered or
            ' deleted. A section with nothing collected stays an empty element.
            If ResultDesigners <> "" Then
                ElementDesigners.InnerXml = ResultDesigners
            End If

            If ResultEditors <> "" Then
                ElementEditors.InnerXml = ResultEditors
            End If
            If ResultDashboards <> "" Then
                ElementDashboards.InnerXml = ResultDashboards
            End If


            ' The file is created or truncated and written in the encoding returned by
            ' EncodingUtility, which is what the writer uses regardless of the declaration's
            ' encoding attribute.
            Dim SW As StreamWriter = New StreamWriter(ItemFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                DocumentXml.Save(SW)
            Finally
                ' The writer is closed even when Save throws, and the exception still reaches the
                ' outer Catch.
                If Not SW Is Nothing Then SW.Close()
            End Try

            If ItemRegister = True Then
                Dim DynamicDocumentClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client = FormMain.MainForm.SolutionClient
                Dim DynamicDocumentProject As Project = FormMain.MainForm.SolutionClient.DynamicProject

                ' The document object is created from the path of the file just saved.
                Dim DynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(DynamicDocumentClient, DynamicDocumentProject, ItemFile)

                ' If the document is not valid, registration fails, or no Solution results, the
                ' saved file stays on disk and no message is shown.
                If DynamicDocument.IsValidDocument = True Then

                    ' Nothing is passed as the error info, so failure details are not collected
                    ' here.
                    If FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(DynamicDocument, Nothing) = True Then
                        If Not (DynamicDocument.Solution Is Nothing) Then

                            ' The flag is set before AddSolution, so the solution already carries
                            ' it when it is added to the tree.
                            DynamicDocument.Solution.IsDynamicDocumentSolution = True
                            Me.AddSolution(DynamicDocument.Solution, False, DynamicDocumentType.None, True)

                            FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 4

                            System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_SR_CREATED, _
                              "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)

                        End If
                    End If

                End If

            Else
                ' An unregistered document is only listed by its path in the repository explorer,
                ' and this tree is not changed.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(ItemFile)
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, _
              "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
        ' Reached after a normal finish, the Exit Try above or the Catch. The Exit Sub returns
        ' inside the Try skip this reset.
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Follows the same flow as the Solution overload, but takes content from the direct children
    ''' of MyParentNode instead of the document generator. The node must exist, carry a Tag and have
    ''' at least one direct child, since GetNodeCount(False) ignores deeper levels. Only a
    ''' QueryEditors or QueryDashBoards parent contributes content. Any other Tag type passes these
    ''' checks and produces a file with three empty sections. Designers is never filled here, and
    ''' the cursor is not reset at the end.
    ''' </summary>
    Friend Sub CreateDynamicDocument(ByRef MyParentNode As TreeNode)
        Dim ItemName As String = ""
        Dim ItemDescription As String = ""
        Dim ItemFile As String = ""
        Dim ItemRegister As Boolean
        Dim ItemAllowReplacing As Boolean
        Dim DocumentExplorerIndex As Integer = -1
        Dim strName As String = ""
        Try
            If MyParentNode Is Nothing Then Exit Sub
            If MyParentNode.Tag Is Nothing Then Exit Sub
            If MyParentNode.GetNodeCount(False) <= 0 Then Exit Sub

            If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then Exit Sub

            ' Here an empty proposed name returns straight away.
            ItemFile = Me.GetDynamicDocumentFileName(ItemName, 1, 100000)
            If ItemFile = "" Then Exit Sub

            Dim ItemStoreResult As Boolean = False
            Dim ItemRegisterResult As Boolean = False

            Dim CreateFileDialog As DialogCreateFile = New DialogCreateFile

            CreateFileDialog.ItemName = ItemName
            CreateFileDialog.RegisteredLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation

            ' This is the same shared setting as in the Solution overload, so it affects every
            ' dialog.
            DialogCreateFile.LocationList.Source1 = "QE"
            CreateFileDialog.ItemExtension = ".dyndoc-cfg"

            If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                CreateFileDialog.ItemLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
            Else
                CreateFileDialog.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
            End If

            CreateFileDialog.ItemExtension = ".dyndoc-cfg"
            CreateFileDialog.AllowReplacing = True
            CreateFileDialog.ShowDialog()

            If CreateFileDialog.DialogOk = True Then
                ItemStoreResult = True
                ItemName = CreateFileDialog.ItemName
                ItemFile = CreateFileDialog.ItemFile
                ItemRegister = CreateFileDialog.Register
                ItemAllowReplacing = CreateFileDialog.AllowReplacing
                ItemDescription = CreateFileDialog.ItemDescription
            End If
            CreateFileDialog.Close()
            CreateFileDialog.Dispose()
            CreateFileDialog = Nothing

            If ItemStoreResult = False Then Exit Sub

            ItemStoreResult = False
            ' Uses the same replace rules as the Solution overload: a same-named registered
            ' document is unregistered and its tree node removed, and otherwise the existing file
            ' is deleted when replacing.
            If ItemRegister = True Then
                If ItemAllowReplacing = True Then
                    If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then

                        Dim DynamicDocument As QueryDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(ItemName)
                        If Not DynamicDocument Is Nothing Then

                            ' FindNode is cleared so that only the match from this search can be
                            ' removed below.
                            Me.FindNode = Nothing
                            Me.FindTreeNode(ItemName, Nothing, False)
                            Dim errInfo As VirtualErrorInfoBase = Nothing
                            ' A failed unregister leaves ItemStoreResult False, which ends the
                            ' method with the could-not-add message.
                            If DynamicDocument.Client.UnRegisterQueryDynamicDocument(DynamicDocument, errInfo) = True Then
                                If Not Me.FindNode Is Nothing Then
                                    DocumentExplorerIndex = Me.FindNode.Index
                                    Me.FindNode.Remove()
                                End If
                                ItemStoreResult = True
                            End If

                        Else
                            ItemStoreResult = True
                        End If
                    Else
                        ' The client has no registered documents, so replacing means deleting the
                        ' file. A missing file counts as a failure here.
                        If File.Exists(ItemFile) = True Then
                            File.Delete(ItemFile)
                            ItemStoreResult = True
                        End If
                    End If
                Else
                    ItemStoreResult = True
                End If
            Else
                If ItemAllowReplacing = True Then
                    If File.Exists(ItemFile) = True Then
                        File.Delete(ItemFile)
                        ItemStoreResult = True
                    End If
                Else
                    ItemStoreResult = True
                End If
            End If

            If ItemStoreResult = False Then
                Me.ErrorMessage_CouldNotAdd()
                Exit Sub
            End If

            Dim DocumentXml As CubePlayerXmlDocument = New CubePlayerXmlDocument
            Dim Xdc As XmlDeclaration = DocumentXml.CreateXmlDeclaration("1.0", "UTF-16", "")

            Dim ElementQueryDynamicDocument As XmlElement = DocumentXml.CreateElement("QueryDynamicDocument")
            ElementQueryDynamicDocument.SetAttribute("name", ItemName)
            ElementQueryDynamicDocument.SetAttribute("description", ItemDescription)

            DocumentXml.AppendChild(ElementQueryDynamicDocument)
            DocumentXml.InsertBefore(Xdc, ElementQueryDynamicDocument)

            Dim ElementDesigners As XmlElement = DocumentXml.CreateElement("Designers")
            ElementQueryDynamicDocument.AppendChild(ElementDesigners)

            Dim ElementEditors As XmlElement = DocumentXml.CreateElement("Editors")
            ElementQueryDynamicDocument.AppendChild(ElementEditors)

            Dim ElementDashboards As XmlElement = DocumentXml.CreateElement("Dashboards")
            ElementQueryDynamicDocument.AppendChild(ElementDashboards)

            Dim ResultDesigners As String = ""
            Dim ResultEditors As String = ""
            Dim ResultDashboards As String = ""

            ' The parent's Tag decides which child type is gathered. Children whose Tag is Nothing
            ' or of another type, such as a nested folder node, are passed over. For example, a
            ' QueryDashBoards parent with children tagged QueryDashBoard, QueryDashBoard and
            ' Nothing joins two fragments into ResultDashboards.
            Select Case True
                Case MyParentNode.Tag.GetType Is GetType(QueryEditors)
                    For Each Node As TreeNode In MyParentNode.Nodes
                        If Not Node.Tag Is Nothing Then
                            If Node.Tag.GetType Is GetType(QueryEditor) Then
                                strName = CType(Node.Tag, QueryEditor).GetOuterXML()
                                If strName <> "" Then ResultEditors = ResultEditors & strName
                            End If
                        End If
                    Next
                Case MyParentNode.Tag.GetType Is GetType(QueryDashBoards)
                    For Each Node As TreeNode In MyParentNode.Nodes
                        If Not Node.Tag Is Nothing Then
                            If Node.Tag.GetType Is GetType(QueryDashBoard) Then
                                strName = CType(Node.Tag, QueryDashBoard).GetOuterXML()
                                If strName <> "" Then ResultDashboards = ResultDashboards & strName
                            End If
                        End If
                    Next
            End Select

            ' ResultDesigners is never assigned in this overload, so Designers is written as an
            ' empty element.
            If ResultDesigners <> "" Then
                ElementDesigners.InnerXml = ResultDesigners
            End If

            If ResultEditors <> "" Then
                ElementEditors.InnerXml = ResultEditors
            End If
            If ResultDashboards <> "" Then
                ElementDashboards.InnerXml = ResultDashboards
            End If


            ' Opened with append set to False, so the file is created or truncated. The Finally
            ' closes it even when Save throws.
            Dim SW As StreamWriter = New StreamWriter(ItemFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                DocumentXml.Save(SW)
            Finally
                If Not SW Is Nothing Then SW.Close()
            End Try

            If ItemRegister = True Then
                Dim DynamicDocumentClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client = FormMain.MainForm.SolutionClient
                Dim DynamicDocumentProject As Project = FormMain.MainForm.SolutionClient.DynamicProject

                Dim DynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(DynamicDocumentClient, DynamicDocumentProject, ItemFile)

                ' As in the other overload, an invalid document or a failed registration leaves
                ' the saved file in place with no message.
                If DynamicDocument.IsValidDocument = True Then

                    If FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(DynamicDocument, Nothing) = True Then
                        If Not (DynamicDocument.Solution Is Nothing) Then

                            DynamicDocument.Solution.IsDynamicDocumentSolution = True
                            ' IsDynamicDocumentSolution is set first, so the solution is added to
                            ' the tree already flagged.
                            Me.AddSolution(DynamicDocument.Solution, False, DynamicDocumentType.None, True)

                            FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 4

                            System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_SR_CREATED, _
                              "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)

                        End If
                    End If

                End If

            Else
                ' Without registering, the file only appears in the repository explorer.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(ItemFile)
            End If

        Catch ex As Exception
            ' Every exception in this overload ends here as an error message box. No cursor reset
            ' follows.
            System.Windows.Forms.MessageBox.Show(ex.Message, _
              "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

End Class
End Namespace
