' Creates and opens dynamic documents for the explorer tree. CreateDDForRFR takes a solution
' holding query designers or editors and gets a free file name from GetDDFileName. The user
' confirms name, location and registration in DialogCreateFile, and any entry or file with the
' same name is cleared. It then writes a QueryDynamicDocument XML file whose Designers and Editors
' sections hold those items' outer XML, and either registers it with the solution client and the
' tree or lists it in the local file explorer. GetSolutionFromCatalogFile copies a catalog file
' into the dynamic document directory and opens the copy as a temporary document.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Interop.CubePlayer.Dimensions
Imports GarroTix.Interop.CubePlayer.Solutions
Imports System.IO

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DocumentExplorer
    Inherits Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region "Dynamic Solutions"

    ''' <summary>
    ''' Finds the first file path under the dynamic project's location that does not exist yet.
    ''' MyName is ByRef, so on return the caller's variable holds the name that was chosen. Returns
    ''' "" when there is no solution client, no dynamic project or no dynamic document directory.
    ''' </summary>
    Private Function GetDDFileName(Optional ByRef MyName As String = "DynamicDocument", _
        Optional ByRef MyDisplayFolder As String = "", _
        Optional ByVal MyStartPoint As Integer = 0, _
        Optional ByVal MyEndPoint As Integer = 100000) As String

        If FormMain.MainForm.SolutionClient Is Nothing Then Return ""
        If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then Return ""
        If FormMain.MainForm.SolutionClient.DynamicDocumentDirectory = "" Then Return ""

        Dim i As Integer
        Dim l_MyNewFileName As String
        Dim l_BaseName As String = MyName
        For i = MyStartPoint To MyEndPoint
            ' At i = 0 the base name is tried unchanged, and after that a counter is appended: a
            ' base of "Sales" tries Sales.dyndoc-cfg, then Sales1.dyndoc-cfg, then
            ' Sales2.dyndoc-cfg, and so on.
            If i > 0 Then MyName = l_BaseName & i.ToString
            l_MyNewFileName = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation & "\" & MyName & ".dyndoc-cfg"
            ' With a display folder the name becomes a subfolder, so the candidate is
            ' ItemLocation\Sales1\Folder.dyndoc-cfg instead of ItemLocation\Sales1.dyndoc-cfg.
            If Not MyDisplayFolder = "" Then
                l_MyNewFileName = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation & "\" & _
                        MyName & "\" & MyDisplayFolder & ".dyndoc-cfg"
            End If
            If Not File.Exists(l_MyNewFileName) Then Return l_MyNewFileName
            ' When the whole range is taken, the search continues in a doubled range: 0..100000 is
            ' followed by 100001..200000, and that by 200001..400000.
            If i = MyEndPoint Then
                ' MyName still holds the last numbered candidate, so it is reset to the base
                ' before the recursive call appends new numbers.
                MyName = l_BaseName
                Return GetDDFileName(MyName, MyDisplayFolder, MyEndPoint + 1, i * 2)
            End If
        Next
        ' Reached only when the loop does not run because the start is past the end. For example,
        ' a range of 0..0 recurses with 1..0. The result is then the name with a GUID suffix
        ' rather than a full path.
        Return MyName & "_" & Strings.GuidHelper.GetGUID(False, True)

    End Function

    ''' <summary>
    ''' Saves the designers and editors of MySolution as a new dynamic document file. Nothing
    ''' happens when the solution is Nothing, holds neither designers nor editors, or there is no
    ''' dynamic project, or when the user cancels the dialog.
    ''' </summary>
    Friend Sub CreateDDForRFR(ByRef MySolution As Solution, _
                Optional ByVal MyRFName As String = "")

        ' The Catch is empty, so any exception, such as a malformed XML fragment or a file error,
        ' ends the method with no message and possibly with no file written.
        Try

            Dim l_AllowReplacing As Boolean
            Dim l_MyDescription As String = ""

            If MySolution Is Nothing Then Return

            Dim l_FoundDocument As Boolean = False
            ' Select Case True stops at the first true case, and a single designer or a single
            ' editor is enough to go on.
            Select Case True
                Case MySolution.QueryDesigners.Count > 0
                    l_FoundDocument = True
                Case MySolution.QueryEditors.Count > 0
                    l_FoundDocument = True
            End Select
            If Not l_FoundDocument Then Return

            If FormMain.MainForm.SolutionClient Is Nothing Then Return
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then Return

            Dim l_MyStoreName As String = MyRFName
            ' l_MyStoreName is passed ByRef, so it becomes the free name found, and that name
            ' prefills the dialog.
            Dim l_MyFileName As String = GetDDFileName(l_MyStoreName)

            If (Not l_MyFileName = "") Then
                Dim l_MyCheckRepository As Boolean = False
                Dim l_ReturnValue As Boolean = False

                Dim l_MyDialogCreateFile As New DialogCreateFile()
                l_MyDialogCreateFile.ItemName = l_MyStoreName
                l_MyDialogCreateFile.RegisteredLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
                ' The dialog starts in the configured dynamic document directory when one is set,
                ' otherwise in the project location.
                If (FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty)) Then
                    l_MyDialogCreateFile.ItemLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
                Else
                    l_MyDialogCreateFile.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
                End If
                l_MyDialogCreateFile.ItemExtension = ".dyndoc-cfg"
                l_MyDialogCreateFile.AllowReplacing = True
                l_MyDialogCreateFile.ShowDialog()
                ' Values are taken only on OK. From then on the dialog's ItemFile, not the
                ' proposed path, is the file that gets written.
                If l_MyDialogCreateFile.DialogOk Then
                    l_ReturnValue = True
                    l_MyStoreName = l_MyDialogCreateFile.ItemName
                    l_MyFileName = l_MyDialogCreateFile.ItemFile
                    l_MyCheckRepository = l_MyDialogCreateFile.Register
                    l_AllowReplacing = l_MyDialogCreateFile.AllowReplacing
                    l_MyDescription = l_MyDialogCreateFile.ItemDescription
                End If
                l_MyDialogCreateFile.Close()
                l_MyDialogCreateFile.Dispose()
                l_MyDialogCreateFile = Nothing
                If Not l_ReturnValue Then Return

                'preparing and creating it
                Dim l_AlreadyExist As Boolean = False
                ' l_AlreadyExist acts as permission to write the file. Every branch that leaves it
                ' False ends in ErrorMessage_CouldNotAdd.
                If l_MyCheckRepository Then
                    If l_AllowReplacing Then
                        ' With entries in the repository, replacing means unregistering the entry
                        ' of the same name, or overwriting a file of that name that is not
                        ' registered. Otherwise the file on disk is deleted.
                        If (FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0) Then
                            Dim l_MyExistingQDD As QueryDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(l_MyStoreName)

                            If Not l_MyExistingQDD Is Nothing Then
                                ' FindNode is filled by FindTreeNode. It is cleared first so that
                                ' a match left from an earlier search is not removed from the
                                ' tree.
                                FindNode = Nothing
                                FindTreeNode(l_MyStoreName, Nothing, False)
                                Dim l_MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                                ' If unregistering fails, the flag stays False and the user gets
                                ' the could-not-add error.
                                If l_MyExistingQDD.Client.UnRegisterQueryDynamicDocument(l_MyExistingQDD, l_MyErrorInfo) Then
                                    If Not FindNode Is Nothing Then
                                        Dim l_MyIndex As Integer = FindNode.Index
                                        FindNode.Remove()
                                    End If
                                    l_AlreadyExist = True
                                End If
                            Else
                                ' No registered document has this name, so writing may go ahead
                                ' and any file at the path is overwritten later by the writer.
                                l_AlreadyExist = True
                            End If
                        ElseIf File.Exists(l_MyFileName) Then
                            File.Delete(l_MyFileName)
                            l_AlreadyExist = True
                        End If
                    Else
                        l_AlreadyExist = True
                    End If
                Else
                    If l_AllowReplacing Then
                        If File.Exists(l_MyFileName) Then
                            File.Delete(l_MyFileName)
                        End If
                        l_AlreadyExist = True
                    Else
                        l_AlreadyExist = True
                    End If
                End If

                If Not l_AlreadyExist Then
                    ErrorMessage_CouldNotAdd()
                    Return
                End If

                Dim l_MyQDDDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument

                ' The declaration is inserted before the root element so that it comes first in
                ' the saved file.
                Dim l_commentXmlDeclaration As XmlDeclaration = l_MyQDDDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
                Dim l_MyQDDNode As XmlElement = l_MyQDDDocument.CreateElement("QueryDynamicDocument")
                l_MyQDDNode.SetAttribute("name", l_MyStoreName)
                l_MyQDDNode.SetAttribute("description", l_MyDescription)
                l_MyQDDDocument.AppendChild(l_MyQDDNode)
                l_MyQDDDocument.InsertBefore(l_commentXmlDeclaration, l_MyQDDNode)

                '****** Creating storage points for designers, editors and documents
                Dim l_MySubDesignerNode As XmlElement = l_MyQDDDocument.CreateElement("Designers")
                l_MyQDDNode.AppendChild(l_MySubDesignerNode)
                Dim l_MySubEditorNode As XmlElement = l_MyQDDDocument.CreateElement("Editors")
                l_MyQDDNode.AppendChild(l_MySubEditorNode)
                ' The Documents element is created but left empty here. Only designers and editors
                ' are stored.
                Dim l_MySubDocumentNode As XmlElement = l_MyQDDDocument.CreateElement("Documents")
                l_MyQDDNode.AppendChild(l_MySubDocumentNode)

                Dim l_MyDesignerXml As String = ""
                Dim l_MyEditorXml As String = ""
                Dim l_MyDocumentXml As String = ""

                ' Each item's outer XML is appended to one string, and items that return "" are
                ' skipped.
                If (MySolution.QueryDesigners.Count > 0) Then
                    For Each l_MyDesigner As QueryDesigner In MySolution.QueryDesigners
                        Dim l_MyXmlText As String = ""
                        l_MyXmlText = l_MyDesigner.GetOuterXML()
                        If Not l_MyXmlText = "" Then
                            l_MyDesignerXml &= l_MyXmlText
                        End If
                    Next
                End If
                If (MySolution.QueryEditors.Count > 0) Then
                    For Each l_MyEditor As QueryEditor In MySolution.QueryEditors
                        Dim l_MyXmlText As String = ""
                        l_MyXmlText = l_MyEditor.GetOuterXML()
                        If Not l_MyXmlText = "" Then
                            l_MyEditorXml &= l_MyXmlText
                        End If
                    Next
                End If

                If Not (l_MyDesignerXml = "") Then
                    ' Setting InnerXml parses the joined string as a fragment. Invalid markup
                    ' throws, the exception ends in the empty Catch, and the file is never
                    ' written.
                    l_MySubDesignerNode.InnerXml = l_MyDesignerXml
                End If
                If Not (l_MyEditorXml = "") Then
                    l_MySubEditorNode.InnerXml = l_MyEditorXml
                End If

                ' Append is False, so an existing file at this path is overwritten.
                Dim l_DocumentWriter As New StreamWriter(l_MyFileName, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
                l_MyQDDDocument.Save(l_DocumentWriter)
                If Not l_DocumentWriter Is Nothing Then l_DocumentWriter.Close()

                If l_MyCheckRepository Then
                    ' Only a document that loads as valid and registers successfully is added to
                    ' the tree and confirmed with a message. If either step fails, the file stays
                    ' on disk with no notice to the user.
                    Dim l_MyNewQDD As New QueryDynamicDocument(FormMain.MainForm.SolutionClient, FormMain.MainForm.SolutionClient.DynamicProject, l_MyFileName)
                    If l_MyNewQDD.IsValidDocument Then
                        Dim l_MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                        If FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(l_MyNewQDD, l_MyErrorInfo) Then
                            If Not l_MyNewQDD.Solution Is Nothing Then
                                l_MyNewQDD.Solution.IsDynamicDocumentSolution = True
                                AddSolution(l_MyNewQDD.Solution, False, DynamicDocumentType.DynamicDocument, True)
                                FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 4
                                MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_SR_CREATED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                Else
                    ' Without registration, the file is only listed in the local file repository
                    ' explorer.
                    FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(l_MyFileName)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Opens a catalog file as a temporary dynamic document by copying it to a working file and
    ''' loading that copy. Returns its solution, or Nothing when anything is missing or fails to
    ''' load, and adds it to the tree only when MyShowInTree is True.
    ''' </summary>
    Friend Function GetSolutionFromCatalogFile(ByVal MyRepositoryFile As CPCatalogFile, ByVal MyShowInTree As Boolean) As Solution
        If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing
        If Me.DynamicProject Is Nothing Then Return Nothing
        Dim l_DDName As String = ""
        Dim l_ReportFileLocation As String
        Dim l_NewFileName As String = ""
        Dim l_OriginalName As String = ""

        l_DDName = MyRepositoryFile.DisplayName
        If l_DDName = "" Then Return Nothing
        l_OriginalName = l_DDName
        l_ReportFileLocation = MyRepositoryFile.DisplayFile
        Dim l_MyFileName As String = GetWorkingFileName(Me.DynamicDocumentDirectory, l_DDName, MyRepositoryFile.Extension, 100000)
        If l_MyFileName = "" Then Return Nothing
        ' An existing working file is never overwritten. The user gets a message and nothing is
        ' opened.
        If File.Exists(l_MyFileName) Then
            MessageBox.Show("Could not open the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
        ' The copy is not wrapped in Try, so a copy error reaches the caller.
        File.Copy(l_ReportFileLocation, l_MyFileName)
        Dim l_NewDynamicDocument As New QueryDynamicDocument(FormMain.MainForm.SolutionClient, Me.DynamicProject, l_MyFileName)
        If l_NewDynamicDocument.IsValidDocument Then
            ' The original name, location and file are kept on the copy, because it now lives
            ' under a different path in the dynamic document directory.
            l_NewDynamicDocument.ItemOriginalName = l_OriginalName
            l_NewDynamicDocument.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
            l_NewDynamicDocument.ItemOriginalFile = MyRepositoryFile.DisplayFile
            l_NewDynamicDocument.Type = DynamicDocumentType.Temporary

            If Not l_NewDynamicDocument.Solution Is Nothing Then
                ' Only documents that produced a solution are tracked in TempDynamicDocuments. A
                ' copy that fails to load is reported but not tracked.
                FormMain.MainForm.SolutionClient.TempDynamicDocuments.Add(l_NewDynamicDocument)

                If MyShowInTree Then
                    AddSolution(l_NewDynamicDocument.Solution, False, DynamicDocumentType.Temporary, True)
                End If

                Return l_NewDynamicDocument.Solution
            Else
                MessageBox.Show("Could not open the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End If
        Else
            MessageBox.Show("Could not open the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
    End Function

#End Region

End Class
End Namespace
