' Exports query editors and dashboards from the explorer tree into a dynamic document file, and
' finds solution nodes in the same tree. Both creation methods follow the same sequence. They
' check the solution client and its dynamic project, then ask DialogCreateFile for name, path,
' description and registration. Next they clear an old registration or file when replacing and
' build a QueryDynamicDocument XML with Designers, Editors and Dashboards sections. Finally they
' save it and either register it as a solution or list the file in the repository explorer. The
' single-editor method can instead hand the save to ZaldezoQueryDynamicDocument. The three search
' methods put their result in mvarFindNode rather than returning it, and they return at once while
' it is set.
Imports System.Windows.Forms
Imports GarroTix.Controls.Advanced.TreeViewControl
Imports GarroTix.Controls.Advanced.ToolTipManager
Imports GarroTix.Utility.MultiLanguages
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Garrotix.Orion.Core
Imports System.Xml
Imports System.IO
Imports GarroTix.Controls.Advanced.GridControl

Imports GarroTix.CubePlayer.Providers
Imports GarroTix.Utility

Imports GarroTix.Common.Licensing

Namespace GarroTix.CubePlayer.Viewer


Partial Public Class DocumentExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    ''' <summary>
    ''' Result slot shared by FindTreeNode and FindTreeNodeByName: a search stores the matched node
    ''' here, and each of these methods does nothing while this already holds a node, so it has to
    ''' be cleared before a new search.
    ''' </summary>
    Private mvarFindNode As TreeNode


#Region " El Menu Contextual "

#Region " Dynamic Document "

    ''' <summary>
    ''' Builds one dynamic document from every query editor or dashboard directly under MyParentNode
    ''' and writes it to the file chosen in the dialog. It then registers the file with the dynamic
    ''' project or lists it in the file explorer. It needs a node with a Tag, at least one child
    ''' node, and a solution client with a dynamic project; otherwise it returns without a message.
    ''' An exception from any step ends the method with the could-not-add message.
    ''' </summary>
    Friend Sub CreateDynamicDocument_1(ByRef MyParentNode As TreeNode)
        Dim Cancel As Boolean
        Dim AllowReplacing As Boolean
        Dim _DynDocName As String = ""

        Dim element_parameters As XmlElement
        Dim Description As String = ""

        Dim element_designers As XmlElement
        Dim QueryDynamicDocument As QueryDynamicDocument
        Dim element_editors As XmlElement
        Dim VirtualErrorInfo As VirtualErrorInfoBase
        Dim ItemIndex As Integer
        Dim ItemName As String
        Dim ItemFile As String
        Dim RepositoryPath As String = ""
        ItemFile = ""
        ItemName = ""

        Dim td_Child As TreeNode


        ItemIndex = -1


        Dim xmlDeclaration As XmlDeclaration
        Dim xmlDocument As CubePlayerXmlDocument
        Dim element_dashboards As XmlElement
        Dim xmlOK As Boolean
        Dim SrwOK As Boolean
        Dim objWriter As StreamWriter
        Dim OuterXML As String = ""
        Dim listarChildNodes As String
        Dim MyListarChildNodes As String
        Dim MyListarChildNodesSR As String

        Dim DialogCreateItem As DialogCreateFile
        Dim Item As QueryEditor
        Dim childInnerXMLNode As XmlNode

        Try
            If MyParentNode Is Nothing Then
                Exit Sub
            End If
            If MyParentNode.Tag Is Nothing Then
                Exit Sub
            End If
            If MyParentNode.GetNodeCount(False) <= 0 Then
                Exit Sub
            End If

            If FormMain.MainForm.SolutionClient Is Nothing Then
                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then
                Exit Sub
            End If

            ' An empty path ends the method before any dialog is shown; a non-empty one only lets
            ' the dialog open, because the path actually written comes from the dialog's ItemFile
            ' further down.
            RepositoryPath = GetDynamicDocumentFileName(_DynDocName, 1, 100000)

            If Not (RepositoryPath = "") Then
                xmlOK = False
                SrwOK = False

                ' The chosen values are copied into locals before the dialog is closed and
                ' disposed, so nothing after that point reads the dialog itself.
                DialogCreateItem = New DialogCreateFile()
                DialogCreateItem.ItemName = _DynDocName
                DialogCreateItem.RegisteredLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation

                ' Set through the DialogCreateFile type rather than through the instance just
                ' created.
                DialogCreateFile.LocationList.Source1 = "QE"
                DialogCreateItem.ItemExtension = ".dyndoc-cfg"
                ' The configured directory wins when set; an empty DynamicDocumentDirectory falls
                ' back to the dynamic project's location, the same one given as
                ' RegisteredLocation.
                If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                    DialogCreateItem.ItemLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
                Else
                    DialogCreateItem.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
                End If
                DialogCreateItem.ItemExtension = ".dyndoc-cfg"

                ' Only the starting value; the AllowReplacing read back after the dialog decides
                ' whether an existing file or registration must be cleared.
                DialogCreateItem.AllowReplacing = True
                DialogCreateItem.ShowDialog()

                ' If DialogOk is False, xmlOK stays False and the method ends quietly once the
                ' dialog is disposed.
                If (DialogCreateItem.DialogOk) Then
                    xmlOK = True
                    _DynDocName = DialogCreateItem.ItemName
                    RepositoryPath = DialogCreateItem.ItemFile
                    SrwOK = DialogCreateItem.Register
                    AllowReplacing = DialogCreateItem.AllowReplacing
                    Description = DialogCreateItem.ItemDescription
                End If
                DialogCreateItem.Close()
                DialogCreateItem.Dispose()
                DialogCreateItem = Nothing

                If Not xmlOK Then
                    Exit Sub
                End If

                ' From here xmlOK is reused to mean that the target may be written.
                xmlOK = False
                If SrwOK Then

                    ' With AllowReplacing set, the file is written only if something was actually
                    ' replaced. If any dynamic documents are registered, one with this name must
                    ' unregister, or a file of this name that is not registered is overwritten. If
                    ' none are registered, a file must already exist at RepositoryPath and is
                    ' deleted; a missing file also ends in the error.
                    If AllowReplacing Then
                        If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then
                            QueryDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(_DynDocName)
                            If Not QueryDynamicDocument Is Nothing Then

                                ' FindTreeNode returns at once while an earlier result is held, so
                                ' the result is cleared first; the lookup then matches solution
                                ' nodes by name, ignoring case.
                                FindNode = Nothing
                                FindTreeNode(_DynDocName)

                                VirtualErrorInfo = Nothing
                                ' A True return is taken as a successful unregister, and only then
                                ' is the tree node removed; a False return leaves node and
                                ' registration in place and ends in the could-not-add message.
                                Cancel = QueryDynamicDocument.Client.UnRegisterQueryDynamicDocument(QueryDynamicDocument, VirtualErrorInfo)
                                If (Cancel) Then

                                    If Not FindNode Is Nothing Then
                                        ItemIndex = FindNode.Index
                                        FindNode.Remove()
                                    End If

                                    xmlOK = True
                                End If
                            Else
                                xmlOK = True
                            End If
                        Else
                            If (System.IO.File.Exists(RepositoryPath)) Then
                                System.IO.File.Delete(RepositoryPath)
                                xmlOK = True
                            End If
                        End If
                    Else
                        xmlOK = True
                    End If
                Else
                    ' Not registering: with AllowReplacing the file must already exist and is
                    ' deleted, so a new name with replacing still on ends in the error; without it
                    ' the StreamWriter below creates or overwrites the file.
                    If AllowReplacing Then
                        If (System.IO.File.Exists(RepositoryPath)) Then
                            System.IO.File.Delete(RepositoryPath)
                            xmlOK = True
                        End If
                    Else
                        xmlOK = True
                    End If

                End If

                ' Reached with xmlOK False when unregistering failed or the file to replace was
                ' missing; in both cases nothing has been deleted or written yet.
                If Not xmlOK Then
                    ErrorMessage_CouldNotAdd()
                    Exit Sub
                End If

                'Se actualiza el nuevo texto del Editor con la Historia MDX
                'Cuando se crea el archivo BEGIN ************************************************
                If TypeOf MyParentNode.Tag Is QueryEditors Then
                    ' Copies each editor's newest history entry, the last in QueryHistories, into
                    ' MdxCommand so the XML built below carries the latest query; with three
                    ' entries, index 2 is used. Editors without history keep their command. TypeOf
                    ' also accepts subclasses, while the Select Case below compares exact types.
                    For Each Item In CType(MyParentNode.Tag, QueryEditors)
                        If Not Item.QueryHistories Is Nothing AndAlso Item.QueryHistories.Count > 0 Then
                            Item.MdxCommand = Item.QueryHistories(Item.QueryHistories.Count - 1).MdxCommand
                        End If
                    Next
                End If
                'END*************************************************

                xmlDocument = New CubePlayerXmlDocument()
                ' The declaration is placed before the root below. Saving through a TextWriter
                ' replaces the UTF-16 named here with the writer's encoding, so the file carries
                ' the default CubePlayer encoding.
                xmlDeclaration = xmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

                ' The root holds the dialog's name and description; Designers, Editors and
                ' Dashboards are always created, so a document with no usable children still has
                ' all three, empty.
                element_parameters = xmlDocument.CreateElement("QueryDynamicDocument")
                element_parameters.SetAttribute("name", _DynDocName)
                element_parameters.SetAttribute("description", Description)
                xmlDocument.AppendChild(element_parameters)
                xmlDocument.InsertBefore(xmlDeclaration, element_parameters)

                element_designers = xmlDocument.CreateElement("Designers")
                element_parameters.AppendChild(element_designers)
                element_editors = xmlDocument.CreateElement("Editors")
                element_parameters.AppendChild(element_editors)
                element_dashboards = xmlDocument.CreateElement("Dashboards")
                element_parameters.AppendChild(element_dashboards)



                MyListarChildNodes = ""
                MyListarChildNodesSR = ""
                listarChildNodes = ""

                ' Select Case True runs the first case whose test is True. The Tag's exact type
                ' decides which list is built; a Tag of any other type still produces a saved
                ' document with empty sections.
                Select Case True

                    Case (MyParentNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditors))

                        ' Only children whose Tag is exactly QueryEditor count; their serialised
                        ' elements are concatenated, so two editors give two sibling elements in
                        ' one string, and an empty GetOuterXML is skipped.
                        For Each td_Child In MyParentNode.Nodes
                            If Not td_Child.Tag Is Nothing Then
                                If td_Child.Tag.GetType() Is GetType(QueryEditor) Then
                                    OuterXML = CType(td_Child.Tag, QueryEditor).GetOuterXML()
                                    If Not (OuterXML = "") Then
                                        MyListarChildNodesSR = MyListarChildNodesSR & OuterXML
                                    End If

                                End If
                            End If
                        Next

                    Case (MyParentNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoards))

                        ' Same rule for dashboards: each child tagged exactly QueryDashBoard
                        ' appends its OuterXML to the Dashboards string.
                        For Each td_Child In MyParentNode.Nodes
                            If Not td_Child.Tag Is Nothing Then
                                If td_Child.Tag.GetType() Is GetType(QueryDashBoard) Then
                                    OuterXML = CType(td_Child.Tag, QueryDashBoard).GetOuterXML()
                                    If Not (OuterXML = "") Then
                                        listarChildNodes = listarChildNodes & OuterXML
                                    End If

                                End If
                            End If
                        Next


                End Select

                If Not (MyListarChildNodes = "") Then
                    element_designers.InnerXml = MyListarChildNodes
                End If
                If Not (MyListarChildNodesSR = "") Then
                    ' Assigning InnerXml parses the concatenated fragments into child elements of
                    ' Editors; a malformed fragment throws into the outer Catch after any replaced
                    ' file or registration is already gone.
                    element_editors.InnerXml = MyListarChildNodesSR

                    'Se elimina la Historia del Editor
                    For Each childInnerXMLNode In element_editors
                        ' Relies on position: the sixth child node of every editor element
                        ' (QueryInternalQueries, after Server, datasourceinfo, Database, Cube and
                        ' QueryCommand) holds the query history. RemoveAll clears that node's
                        ' children and attributes but keeps the node, so the file keeps its shape
                        ' without the history. An editor element with fewer than six child nodes
                        ' throws here, after any old file or registration has already been removed.
                        childInnerXMLNode.ChildNodes(5).RemoveAll()
                    Next

                End If
                If Not (listarChildNodes = "") Then
                    ' Dashboards are stored exactly as serialised; no child is stripped from them.
                    element_dashboards.InnerXml = listarChildNodes
                End If

                ' Append False creates the file or truncates an existing one; the Finally closes
                ' the writer even when Save throws, and that exception still reaches the outer
                ' Catch.
                objWriter = New StreamWriter(RepositoryPath, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
                Try
                    xmlDocument.Save(objWriter)
                Finally
                    If Not objWriter Is Nothing Then
                        objWriter.Close()
                    End If
                End Try

                ' The saved file is reopened as a QueryDynamicDocument; an invalid document or a
                ' False registration result leaves the file on disk with no registration and no
                ' message.
                If SrwOK Then

                    Dim MyClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client = FormMain.MainForm.SolutionClient
                    Dim MyDynamicProject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project = FormMain.MainForm.SolutionClient.DynamicProject

                    QueryDynamicDocument = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDynamicDocument(MyClient, MyDynamicProject, RepositoryPath)
                    If QueryDynamicDocument.IsValidDocument Then
                        VirtualErrorInfo = Nothing
                        Cancel = FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(QueryDynamicDocument, VirtualErrorInfo)
                        If Cancel Then
                            ' Only a document with a Solution is flagged, added to this tree as a
                            ' dynamic document report, shown by switching the explorer to page 4
                            ' and confirmed with the created message.
                            If Not QueryDynamicDocument.Solution Is Nothing Then
                                QueryDynamicDocument.Solution.IsDynamicDocumentSolution = True
                                Me.AddSolution(QueryDynamicDocument.Solution, False, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DynamicDocumentType.DynamicDocumentReport, True)
                                FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 4
                                MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_SR_CREATED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If

                Else
                    ' Without registration the file is only listed in the repository explorer.
                    FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(RepositoryPath)
                End If

            End If

        Catch ex As Exception
            ' Any exception from the dialog, XML parsing or file access ends here with the same
            ' message; deletions or unregistrations done before the failing step are not undone.
            ErrorMessage_CouldNotAdd()

        End Try

    End Sub

    ''' <summary>
    ''' Single-editor variant: writes a dynamic document holding only MyItem. MyItem and its Project
    ''' must be set; a Nothing there raises inside the Try and ends the method with the could-not-add message.
    ''' </summary>
    Friend Sub CreateDynamicDocument(ByRef MyItem As QueryEditor)
        Dim Cancel As Boolean
        Dim AllowReplacing As Boolean

        Dim element_parameters As XmlElement
        Dim Description As String = ""


        Dim element_designers As XmlElement
        Dim QueryDynamicDocument As QueryDynamicDocument
        Dim element_editors As XmlElement
        Dim VirtualErrorInfo As VirtualErrorInfoBase
        Dim ItemIndex As Integer
        Dim ItemName As String
        Dim ItemFile As String
        Dim ItemPath As String
        Dim RepositoryPath As String = ""
        ItemFile = ""
        ItemName = ""
        ItemPath = ""

        Dim sXMLItem As String = ""

        ItemIndex = -1


        Dim xmlDeclaration As XmlDeclaration
        Dim xmlDocument As CubePlayerXmlDocument
        Dim element_dashboards As XmlElement
        Dim xmlOK As Boolean
        Dim SrwOK As Boolean
        Dim objWriter As StreamWriter
        Dim OuterXML As String

        Dim DialogCreateItem As DialogCreateFile

        Try

            If FormMain.MainForm.SolutionClient Is Nothing Then
                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then
                Exit Sub
            End If

            ' A Nothing MyItem throws here and lands in the Catch; the editor's own name is the
            ' dialog's starting name.
            ItemName = MyItem.ItemName

            xmlOK = False
            SrwOK = False

            DialogCreateItem = New DialogCreateFile()
            DialogCreateItem.ItemName = ItemName
            DialogCreateItem.RegisteredLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation

            DialogCreateFile.LocationList.Source1 = "QE"
            DialogCreateItem.ItemExtension = ".dyndoc-cfg"
            ' Empty configured directory gives the dynamic project's location; otherwise the
            ' editor project's original location is preferred, falling back to the configured
            ' directory when that is empty.
            If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                DialogCreateItem.ItemLocation = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation
            Else
                If MyItem.Project.ItemOriginalLocation.Equals(String.Empty) Then
                    DialogCreateItem.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
                Else
                    DialogCreateItem.ItemLocation = MyItem.Project.ItemOriginalLocation
                End If
            End If
            DialogCreateItem.ItemExtension = ".dyndoc-cfg"

            ' Register is ticked in advance when the editor's project sits at the dynamic
            ' project's location, compared ignoring case, so C:\Docs and c:\docs count as the
            ' same.
            If FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation.ToUpper() = MyItem.Project.ItemOriginalLocation.ToUpper() Then

                DialogCreateItem.ChkRegister.Checked = True

            End If

            DialogCreateItem.AllowReplacing = True
            DialogCreateItem.ShowDialog()

            If (DialogCreateItem.DialogOk) Then
                xmlOK = True
                ItemName = DialogCreateItem.ItemName
                RepositoryPath = DialogCreateItem.ItemFile
                SrwOK = DialogCreateItem.Register
                AllowReplacing = DialogCreateItem.AllowReplacing
                Description = DialogCreateItem.ItemDescription
            End If
            DialogCreateItem.Close()
            DialogCreateItem.Dispose()
            DialogCreateItem = Nothing

            If Not xmlOK Then
                Exit Sub
            End If

            ' The clearing rules match CreateDynamicDocument_1, keyed on the name returned by the
            ' dialog.
            xmlOK = False
            If SrwOK Then

                If AllowReplacing Then
                    If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then
                        QueryDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(ItemName)
                        If Not QueryDynamicDocument Is Nothing Then

                            ' Cleared first because FindTreeNode does nothing while a result is
                            ' still held.
                            FindNode = Nothing
                            FindTreeNode(ItemName)

                            VirtualErrorInfo = Nothing
                            Cancel = QueryDynamicDocument.Client.UnRegisterQueryDynamicDocument(QueryDynamicDocument, VirtualErrorInfo)
                            If (Cancel) Then

                                If Not FindNode Is Nothing Then
                                    ItemIndex = FindNode.Index
                                    FindNode.Remove()
                                End If

                                xmlOK = True
                            End If
                        Else
                            xmlOK = True
                        End If
                    Else
                        If (System.IO.File.Exists(RepositoryPath)) Then
                            System.IO.File.Delete(RepositoryPath)
                            xmlOK = True
                        End If
                    End If
                Else
                    xmlOK = True
                End If
            Else
                If AllowReplacing Then
                    If (System.IO.File.Exists(RepositoryPath)) Then
                        System.IO.File.Delete(RepositoryPath)
                        xmlOK = True
                    End If
                Else
                    xmlOK = True
                End If

            End If

            If Not xmlOK Then
                ErrorMessage_CouldNotAdd()
                Exit Sub
            End If

            'Cuando se crea el archivo BEGIN ************************************************
            If GarroTix.Common.Version.VersionSwitch.IsStableVersion Then
                Dim _TempQuery As QueryEditor = MyItem
                Dim _Query As String = ""
                If Not MyItem.QueryHistories Is Nothing AndAlso MyItem.QueryHistories.Count > 0 Then
                    _Query = MyItem.QueryHistories(MyItem.QueryHistories.Count - 1).MdxCommand
                    MyItem.MdxCommand = _Query
                End If
            Else

                Dim _Editor As QueryEditor = MyItem
                ' This branch lists the file in the repository explorer and returns without
                ' reading SrwOK, so no registration is made here even when chosen, although an
                ' earlier registration may already have been removed above.
                Dim _Document As New ZaldezoQueryDynamicDocument(ItemName)

                Call _Document.AddEditor(_Editor)

                _Document.Save(RepositoryPath, True, True)

                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(RepositoryPath)

                Exit Sub
            End If
            'END*************************************************

            xmlDocument = New CubePlayerXmlDocument()
            ' Same layout as in CreateDynamicDocument_1, with only this editor under Editors and
            ' Designers and Dashboards left empty.
            xmlDeclaration = xmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            element_parameters = xmlDocument.CreateElement("QueryDynamicDocument")
            element_parameters.SetAttribute("name", ItemName)
            element_parameters.SetAttribute("description", Description)
            xmlDocument.AppendChild(element_parameters)
            xmlDocument.InsertBefore(xmlDeclaration, element_parameters)

            element_designers = xmlDocument.CreateElement("Designers")
            element_parameters.AppendChild(element_designers)
            element_editors = xmlDocument.CreateElement("Editors")
            element_parameters.AppendChild(element_editors)
            element_dashboards = xmlDocument.CreateElement("Dashboards")
            element_parameters.AppendChild(element_dashboards)


            ' An empty result leaves Editors without children; ChildNodes(0) below is then
            ' Nothing, the inner Catch absorbs the error, and the file is saved with an empty
            ' Editors section.
            OuterXML = MyItem.GetOuterXML()

            element_editors.InnerXml = OuterXML

            ' The history is the sixth child (QueryInternalQueries), as above. This has its own
            ' guard so an editor element with fewer than six child nodes is still saved, history
            ' included.
            Try
                element_editors.ChildNodes(0).ChildNodes(5).RemoveAll()
            Catch ex As Exception

            End Try

            objWriter = New StreamWriter(RepositoryPath, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
            Try
                xmlDocument.Save(objWriter)
            Finally
                If Not objWriter Is Nothing Then
                    objWriter.Close()
                End If
            End Try

            ' Registration works as in CreateDynamicDocument_1, except that no confirmation
            ' message is shown on success.
            If SrwOK Then

                Dim MyClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client = FormMain.MainForm.SolutionClient
                Dim MyDynamicProject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project = FormMain.MainForm.SolutionClient.DynamicProject

                QueryDynamicDocument = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDynamicDocument(MyClient, MyDynamicProject, RepositoryPath)
                If QueryDynamicDocument.IsValidDocument Then
                    VirtualErrorInfo = Nothing
                    Cancel = FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(QueryDynamicDocument, VirtualErrorInfo)
                    If Cancel Then
                        If Not QueryDynamicDocument.Solution Is Nothing Then
                            QueryDynamicDocument.Solution.IsDynamicDocumentSolution = True
                            Me.AddSolution(QueryDynamicDocument.Solution, False, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DynamicDocumentType.DynamicDocumentReport, True)
                            FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 4
                        End If
                    End If
                End If

            Else
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(RepositoryPath)

            End If

        Catch ex As Exception
            ' Deletions or unregistrations done before the failing step are not rolled back.
            ErrorMessage_CouldNotAdd()

        End Try

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Depth-first search for a node whose Tag is exactly a Solution whose ItemName equals MyItem
    ''' ignoring case. With MySelectNode, the previous selection is repainted in the tree's own
    ''' colours and the match becomes the selected node.
    ''' </summary>
    Friend Sub FindTreeNode(ByRef MyItem As String, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
        Dim xTreeNode As TreeNode = Nothing
        Dim xSolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
        Dim xForeColor As Drawing.Color

        ' A held result makes every call, the recursive ones for deeper levels included, return at
        ' once; callers reset it before each search.
        If Not (mvarFindNode Is Nothing) Then
            Exit Sub
        End If

        ' Nothing means start at the tree's root nodes; recursive calls pass the children of a
        ' node.
        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewControl.Nodes
        End If

        For Each xTreeNode In MyNodes

            ' GetType Is matches only the exact Solution type, so nodes tagged with a subclass are
            ' passed over, though their children are still searched.
            If Not xTreeNode.Tag Is Nothing AndAlso xTreeNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution) Then
                xSolution = CType(xTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                ' For example, "Sales" matches a solution named "SALES".
                If MyItem.ToUpper().Equals(xSolution.ItemName.ToUpper()) Then

                    If MySelectNode Then
                        If Not (mvarSelectedNode Is Nothing) Then
                            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
                            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
                            mvarSelectedNode = Nothing
                        End If
                        mvarSelectedNode = xTreeNode
                        PaintSelectedNode()
                    End If

                    mvarFindNode = xTreeNode
                    Exit Sub
                End If
            End If

            ' Children are searched before the next sibling; the check at entry stops descent into
            ' later subtrees once a node is found, while this loop still compares the remaining
            ' siblings in this collection.
            If xTreeNode.Nodes.Count > 0 Then
                FindTreeNode(MyItem, xTreeNode.Nodes, MySelectNode)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Same search, but a match needs both ObjectID and ItemName to equal those of MyItem, the name
    ''' compared case-sensitively; a Nothing MyItem throws at the first Solution node compared.
    ''' </summary>
    Friend Sub FindTreeNode(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
        Dim xTreeNode As TreeNode = Nothing
        Dim xSolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
        Dim xForeColor As Drawing.Color


        If Not (mvarFindNode Is Nothing) Then
            Exit Sub
        End If

        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewControl.Nodes
        End If

        For Each xTreeNode In MyNodes

            If Not xTreeNode.Tag Is Nothing AndAlso xTreeNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution) Then
                xSolution = CType(xTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                If MyItem.ObjectID.Equals(xSolution.ObjectID) AndAlso MyItem.ItemName.Equals(xSolution.ItemName) Then
                    If MySelectNode Then
                        If Not (mvarSelectedNode Is Nothing) Then
                            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
                            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
                            mvarSelectedNode = Nothing
                        End If
                        mvarSelectedNode = xTreeNode
                        PaintSelectedNode()
                    End If

                    mvarFindNode = xTreeNode
                    Exit Sub

                End If
            End If

            If xTreeNode.Nodes.Count > 0 Then
                FindTreeNode(MyItem, xTreeNode.Nodes, MySelectNode)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Matches on ItemName alone and case-sensitively, so solutions with the same name but
    ''' different ObjectID are not told apart; "Sales" does not match "SALES" here, though the
    ''' string overload of FindTreeNode would match it.
    ''' </summary>
    Friend Sub FindTreeNodeByName(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
        Dim xTreeNode As TreeNode = Nothing
        Dim xSolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
        Dim xForeColor As Drawing.Color


        If Not (mvarFindNode Is Nothing) Then
            Exit Sub
        End If

        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewControl.Nodes
        End If

        For Each xTreeNode In MyNodes

            If Not xTreeNode.Tag Is Nothing AndAlso xTreeNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution) Then
                xSolution = CType(xTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                If MyItem.ItemName.Equals(xSolution.ItemName) Then
                    If MySelectNode Then
                        If Not (mvarSelectedNode Is Nothing) Then
                            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
                            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
                            mvarSelectedNode = Nothing
                        End If
                        mvarSelectedNode = xTreeNode
                        PaintSelectedNode()
                    End If

                    mvarFindNode = xTreeNode
                    Exit Sub

                End If
            End If

            If xTreeNode.Nodes.Count > 0 Then
                ' Recurses through FindTreeNodeByName itself, so the name-only rule holds at every
                ' depth.
                FindTreeNodeByName(MyItem, xTreeNode.Nodes, MySelectNode)
            End If

        Next
    End Sub

End Class

End Namespace
