' Manages saved query solutions shown in the explorer tree: it finds unused file names, runs a
' solution's documents, saves a solution to a ".dyndoc-cfg" file and adds solutions to the tree.
' AddSolution builds a solution node whose first child is a "Documents" node, and
' ExecuteItem(Solution, TreeNode) depends on that layout when it walks the node to run each editor
' or dashboard. SaveDynamicDocument works on the solution tagged on the selected node. It asks for
' a name through a dialog, clears any item it is allowed to replace, and writes the designers and
' editors as XML. It then either registers the file, which adds it back through AddSolution, or
' hands it to the repository explorer. Most members reach the application through
' FormMain.MainForm, so they need the main form, its solution client and its explorers to exist.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.QueryDesigner
Imports GarroTix.Reporting
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Strings
Imports GarroTix.Common.Licensing
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class DocumentExplorer
    Inherits BaseHeaderTreeView

#Region "DECLARATIONS (READ AS API)"

    'constants   =================================

    'private   ===================================

#End Region

#Region "PROPERTIES (READ AS API)"

    ''' <summary>
    ''' Returns the solution client's project on each read, not the DynamicProject property of this
    ''' class.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Project() As Project
        Get
            Return FormMain.MainForm.SolutionClient.DynamicProject
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Property FindNode() As TreeNode
        Get
            Return Me.mvarFindNode
        End Get
        Set(ByVal value As TreeNode)
            Me.mvarFindNode = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DynamicDocumentDirectory() As String
        Get
            ' The folder is created once and its path cached. CreateSubdirectory returns the
            ' existing folder if it is already there, so the first read also works when the folder
            ' exists on disk.
            If Me.mvarDynamicDocumentDirectory = "" Then
                Dim mvarD As DirectoryInfo
                mvarD = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(DocumentExplorer.WORKSPACE_DYNAMIC_DOCUMENT_FOLDER)
                Me.mvarDynamicDocumentDirectory = mvarD.FullName
            End If
            Return Me.mvarDynamicDocumentDirectory
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DynamicProject() As Project
        Get
            ' Created on first read. The error info filled by CreateDynamicDocumentProjectFile is
            ' not examined, so a caller only sees whatever mvarDynamicProject holds afterwards.
            If Me.mvarDynamicProject Is Nothing Then
                Dim mErrorInfo As VirtualErrorInfoBase = Nothing
                Me.CreateDynamicDocumentProjectFile(mErrorInfo)
            End If
            Return Me.mvarDynamicProject
        End Get
    End Property

#End Region

#Region "FUNCTIONS (READ AS API)"

    ''' <summary>
    ''' Tries the start name, then the name with 1, 2, 3 and so on appended. A candidate is taken
    ''' only if no file with that path exists and no temporary or registered dynamic document
    ''' already uses that item name. For example, with "Report.x" on disk, the result is "Report1.x"
    ''' and MyStartName becomes "Report1". MyStartName is ByRef so the caller learns which suffix
    ''' was chosen.
    ''' </summary>
    Private Function GetWorkingFileName(ByVal MyLocation As String, ByRef MyStartName As String, ByVal MyExtension As String, Optional ByVal myLimit As Integer = 100000) As String

        Dim mvarFileName As String = MyLocation & "\" & MyStartName & MyExtension
        Dim mvarExist As Boolean = False

        'treat first name in other way:
        For counter As Integer = 0 To myLimit
            ' Counter 0 stands for the bare name with no number, so "Report" is tried before
            ' "Report1".
            If counter = 0 Then
                mvarFileName = MyLocation & "\" & MyStartName & MyExtension
            Else
                mvarFileName = MyLocation & "\" & MyStartName & counter.ToString & MyExtension
            End If
            If Not File.Exists(mvarFileName) Then
                mvarExist = False
                'if file not exist then check if item with same name exist in Solution Client:
                'temp first:
                If FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then
                    If counter = 0 Then
                        If FormMain.MainForm.SolutionClient.TempDynamicDocuments.CheckingExistingItem(MyStartName) Then
                            mvarExist = True
                        End If
                    Else
                        If FormMain.MainForm.SolutionClient.TempDynamicDocuments.CheckingExistingItem(MyStartName & counter.ToString) Then
                            mvarExist = True
                        End If
                    End If
                End If
                'dynamic documents:
                If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then
                    If counter = 0 Then
                        If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.CheckingExistingItem(MyStartName) Then
                            mvarExist = True
                        End If
                    Else
                        If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.CheckingExistingItem(MyStartName & counter.ToString) Then
                            mvarExist = True
                        End If
                    End If
                End If
                If Not mvarExist Then
                    'success:
                    If counter > 0 Then MyStartName = MyStartName & counter.ToString
                    Return mvarFileName
                End If
            End If
            'checking if limit reached:
            If counter = myLimit Then Return Me.GetWorkingFileName(MyLocation, MyStartName, MyExtension, (myLimit * 2))
        Next
        Return MyStartName & "_" & GuidHelper.GetGUID(False, True)

    End Function
    ''' <summary>
    ''' Finds the first "DynamicDocumentN.dyndoc-cfg" not on disk in the dynamic project's folder
    ''' and sets MyName to "DynamicDocumentN". Unlike GetWorkingFileName, it checks only files, not
    ''' registered item names. It returns "" when the client, its project or its directory is
    ''' missing.
    ''' </summary>
    Private Function GetDynamicDocumentFileName(ByRef MyName As String, Optional ByVal MyStartPoint As Integer = 1, Optional ByVal MyEndPoint As Integer = 100000) As String

        If FormMain.MainForm.SolutionClient Is Nothing Then Return ""
        If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then Return ""
        If FormMain.MainForm.SolutionClient.DynamicDocumentDirectory = "" Then Return ""
        'search data source name for file and name:
        For counter As Integer = MyStartPoint To MyEndPoint
            MyName = "DynamicDocument" & counter.ToString
            Dim mvarFileName As String = FormMain.MainForm.SolutionClient.DynamicProject.ItemLocation & "\" & MyName & ".dyndoc-cfg"
            If Not File.Exists(mvarFileName) Then Return mvarFileName
            'check if end point is finishing:
            If counter = MyEndPoint Then Return Me.GetDynamicDocumentFileName(MyName, MyEndPoint, (counter * 2))
        Next
        Return "DynamicDocument_" & GuidHelper.GetGUID(False, True)

    End Function
    ''' <summary>
    ''' The name is trimmed before the check, so surrounding spaces are allowed. An empty or
    ''' all-blank name contains none of the characters and returns True. A rejected name shows a
    ''' warning box before False is returned.
    ''' </summary>
    Private Function CheckItemName(ByVal MyCheckName As String) As Boolean

        Dim mvarName As String = MyCheckName.Trim
        'check if item name contains invalid character:
        Dim mvarInvalidChars() As Char = New Char() {"\", "/", ":", "*", "?", ControlChars.Quote, "<", ">", "|"}
        If mvarName.IndexOfAny(mvarInvalidChars) = -1 Then
            Return True
        Else
            'exception invalid char included:
            MessageBox.Show("Invalid item name." & ControlChars.Cr & _
                            "Since item naming is strictly followed.Item cannot contain any of the following character." & ControlChars.Cr & _
                          "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

    End Function

#End Region

#Region "SUBROUTINGS (READ AS API)"

    ''' <summary>
    ''' Runs a solution straight from its collections, with no tree node. The method exits when it
    ''' finds no designers, editors or dashboards, but only editors and dashboards are dispatched
    ''' below.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As Solution)
        Dim mReturn As Boolean = False

        'check if there is any item left to be executed:
        If MyItem.QueryDesigners.Count > 0 Then mReturn = True
        If MyItem.QueryEditors.Count > 0 Then mReturn = True
        If MyItem.QueryDashboards.Count > 0 Then mReturn = True

        If mReturn = False Then Exit Sub
        'show workspace explorer if not visible:
        If FormMain.MainForm.DCWorkspaceExplorer.IsHidden Then
            FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
            FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
            FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3
        End If

        If MyItem.QueryEditors.Count > 0 Then
            For Each mvarEditor As QueryEditor In MyItem.QueryEditors
                'setting parent file and location:
                mvarEditor.ItemOriginalName = MyItem.ItemOriginalName
                mvarEditor.ItemOriginalLocation = MyItem.ItemOriginalLocation
                mvarEditor.ItemOriginalFile = MyItem.ItemOriginalFile
                ' The test ignores case because of ToUpper. Such commands run as a drillthrough
                ' action instead of being loaded into the workspace.
                If mvarEditor.MdxCommand.ToUpper.StartsWith("DRILLTHROUGH") Then
                    'execute as drillthrough:
                    Dim mvarAction As New Action(mvarEditor.Cube, mvarEditor.MdxCommand)
                    mvarAction.Name = mvarEditor.ItemName
                    mvarAction.UniqueName = "MANUALY CREATED MDX"
                    'check comments if it is custom mdx type:
                    If Not String.IsNullOrEmpty(mvarEditor.ItemComments) Then
                        ' The comments hold "filter||||comments". For example, "abc||||note" sets
                        ' MojiFilteri to "abc" and leaves the comments as "note", while "abc"
                        ' alone gives MojiFilteri "abc" and empty comments. The editor's comments
                        ' are overwritten, so running the same editor again splits the shortened
                        ' text.
                        Dim mvarArray As String() = Split(mvarEditor.ItemComments, "||||")
                        If mvarArray.Length > 0 Then
                            mvarAction.MojiFilteri = mvarArray(0)
                            If mvarArray.Length > 1 Then
                                mvarEditor.ItemComments = mvarArray(1)
                            Else
                                mvarEditor.ItemComments = ""
                            End If
                        End If
                    End If
                    Call FormMain.MainForm.RunActionAsDrillThrough(mvarAction, mvarEditor, True)
                Else
                    ' The third argument is True only when the editor has at least one query
                    ' parameter. A Nothing collection counts as none.
                    If mvarEditor.QueryParameters Is Nothing OrElse mvarEditor.QueryParameters.Count <= 0 Then
                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(mvarEditor, True, False, True)
                    Else
                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(mvarEditor, True, True, True)
                    End If
                End If
            Next
        End If
        If MyItem.QueryDashboards.Count > 0 Then
            For Each mvarDashBoard As QueryDashBoard In MyItem.QueryDashboards
                ' Dashboards are reopened from their stored file path through the dashboard
                ' explorer, not loaded into the workspace.
                Dim mvarFile As New FileInfo(mvarDashBoard.ItemFile)
                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(mvarFile, False, False, True, True)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Expects the layout built by AddSolution: the node's first child is the "Documents" node,
    ''' whose children carry the editors and dashboards as Tag. The method exits quietly when the
    ''' node, its tag or either level of children is missing.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As Solution, ByVal MyNode As TreeNode)

        If MyNode Is Nothing Then Exit Sub
        If MyNode.Tag Is Nothing Then Exit Sub
        If MyNode.GetNodeCount(False) <= 0 Then Exit Sub
        'documents node:
        Dim mvarDocumentsNode As TreeNode = MyNode.Nodes(0)
        If mvarDocumentsNode Is Nothing Then Exit Sub
        If mvarDocumentsNode.GetNodeCount(False) <= 0 Then Exit Sub

        For Each mvarNode As TreeNode In mvarDocumentsNode.Nodes
            If Not mvarNode.Tag Is Nothing Then
                Select Case True
                    ' The match is on the exact type. A tag of a class derived from QueryEditor or
                    ' QueryDashBoard is skipped.
                    Case mvarNode.Tag.GetType Is GetType(QueryEditor)
                        Dim mvarEditor As QueryEditor = Nothing
                        mvarEditor = CType(mvarNode.Tag, QueryEditor)
                        'setting parent file and location:
                        mvarEditor.ItemOriginalName = MyItem.ItemOriginalName
                        mvarEditor.ItemOriginalLocation = MyItem.ItemOriginalLocation
                        mvarEditor.ItemOriginalFile = MyItem.ItemOriginalFile
                        Call Me.ExecuteItem(mvarEditor, mvarNode)
                    Case mvarNode.Tag.GetType Is GetType(QueryDashBoard)
                        Call Me.ExecuteItem(CType(mvarNode.Tag, QueryDashBoard), mvarNode)
                End Select
            End If
        Next

    End Sub
    ''' <summary>
    ''' Drillthrough commands end inside the Try. Any other command makes the workspace explorer
    ''' visible and loads the editor, and that part is outside the Try, so its exceptions reach the
    ''' caller.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As QueryEditor, ByVal MyNode As TreeNode)

        ' Any exception in the drillthrough branch, including from RunActionAsDrillThrough or a
        ' Nothing MdxCommand, is shown in a message and execution stops there.
        Try
            If MyItem.MdxCommand.ToUpper.StartsWith("DRILLTHROUGH") Then
                'execute as drillthrough:
                Dim mvarAction As New Action(MyItem.Cube, MyItem.MdxCommand)
                mvarAction.Name = MyItem.ItemName
                mvarAction.UniqueName = "MANUALY CREATED MDX"
                'check comments if it is custom mdx type:
                If Not String.IsNullOrEmpty(MyItem.ItemComments) Then
                    Dim mvarArray As String() = Split(MyItem.ItemComments, "||||")
                    If mvarArray.Length > 0 Then
                        mvarAction.MojiFilteri = mvarArray(0)
                        If mvarArray.Length > 1 Then
                            MyItem.ItemComments = mvarArray(1)
                        Else
                            MyItem.ItemComments = ""
                        End If
                    End If
                End If
                Call FormMain.MainForm.RunActionAsDrillThrough(mvarAction, MyItem, True)
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        'show workspace explorer if not visible:
        If FormMain.MainForm.DCWorkspaceExplorer.IsHidden Then
            FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
            FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
            FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3
        End If
        If MyItem.QueryParameters Is Nothing OrElse MyItem.QueryParameters.Count <= 0 Then
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, True, False, True)
        Else
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, True, True, True)
        End If

    End Sub
    ''' <summary>
    ''' Shows the workspace explorer, then reopens the dashboard from its file through the dashboard
    ''' explorer. The tree node is not used.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As QueryDashBoard, ByVal MyNode As TreeNode)

        'show workspace explorer if not visible:
        If FormMain.MainForm.DCWorkspaceExplorer.IsHidden Then
            FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
            FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
            FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3
        End If
        Dim mvarFile As New FileInfo(MyItem.ItemFile)
        FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(mvarFile, False, False, True, True)

    End Sub

    ''' <summary>
    ''' Saves the solution on the selected node as a ".dyndoc-cfg" file in this order: dialog, clear
    ''' the old item if replacing, build the XML, write the file, then register it or add it to the
    ''' repository explorer. Any exception in these steps ends the save with an error box.
    ''' </summary>
    Friend Sub SaveDynamicDocument()

        Dim mvarName As String = ""
        Dim mvarFolder As String = ""
        Dim mvarFile As String = ""
        Dim mvarNewName As String = ""
        Dim mvarReturn As Boolean = False
        Dim mvarRegister As Boolean = False

        Dim mvarResult As String = ""
        Dim mvarStartName As String
        Dim mvarDescription As String = ""
        Dim mvarAllowReplace As Boolean
        Dim mvarQueryDynamicDocument As QueryDynamicDocument

        mvarStartName = ""
        Dim mvarNewIndex As Integer = -1
        Dim mvarNewFile As String = ""

        'add new dyndoc-cfg document file:
        Dim mvarPath As String = ""

        Try
            If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
            If Me.mvarSelectedNode Is Nothing Then Exit Sub
            If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub
            ' Only a node tagged with a Solution can be saved. Any other selection returns with no
            ' dialog shown.
            If Not Me.mvarSelectedNode.Tag.GetType Is GetType(Solution) Then Exit Sub

            'variables:
            Dim mvarSolution As Solution
            mvarSolution = CType(Me.mvarSelectedNode.Tag, Solution)

            'dialog:
            Dim mvarDialog As New DialogCreateFile
            mvarDialog.ItemName = mvarSolution.ItemName
            mvarDialog.RegisteredLocation = FormMain.MainForm.SolutionClient.DynamicDocumentDirectory
            ' A non-empty configured directory is offered as the default folder.
            ' RegisteredLocation stays the client's dynamic document folder either way.
            If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                mvarDialog.ItemLocation = FormMain.MainForm.SolutionClient.DynamicDocumentDirectory
            Else
                mvarDialog.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
            End If
            mvarDialog.ItemExtension = ".dyndoc-cfg"
            mvarDialog.AllowReplacing = True
            mvarDialog.ShowDialog()
            ' Values are read only when the user confirms. AllowReplacing is read back because the
            ' dialog may change the True set before it opened.
            If mvarDialog.DialogOk Then
                mvarReturn = True
                mvarName = mvarDialog.ItemName
                mvarFile = mvarDialog.ItemFile
                mvarFolder = mvarDialog.ItemLocation
                mvarRegister = mvarDialog.Register

                'add description:
                mvarDescription = mvarDialog.ItemDescription
                mvarAllowReplace = mvarDialog.AllowReplacing
            End If
            mvarDialog.Close()
            mvarDialog.Dispose()
            mvarDialog = Nothing
            ' A cancelled dialog stops the save before any file is touched.
            If mvarReturn = False Then Exit Sub

            'prepare file first:
            'check existing solution first:
            mvarReturn = False
            ' With registering and replacing both allowed, a registered document with the same
            ' name is unregistered and its tree node removed. If no documents are registered, any
            ' existing file is deleted instead. Without registering, replacing only deletes the
            ' old file.
            If mvarRegister Then
                If mvarAllowReplace Then
                    If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then
                        mvarQueryDynamicDocument = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(mvarName)
                        If Not mvarQueryDynamicDocument Is Nothing Then
                            ' FindNode is cleared first so that a node left from an earlier search
                            ' is not removed. The node removed is whatever FindTreeNode leaves in
                            ' FindNode after searching with the selected solution.
                            Me.FindNode = Nothing
                            Call Me.FindTreeNode(mvarSolution, Nothing, False)
                            Dim mvarError As VirtualErrorInfoBase = Nothing
                            If mvarQueryDynamicDocument.Client.UnRegisterQueryDynamicDocument(mvarQueryDynamicDocument, mvarError) Then
                                If Not Me.FindNode Is Nothing Then
                                    mvarNewIndex = Me.FindNode.Index
                                    Me.FindNode.Remove()
                                End If
                                mvarReturn = True
                            End If
                        Else
                            ' No registered document has this name, so there is nothing to
                            ' unregister and the save goes on.
                            mvarReturn = True
                        End If
                    Else
                        If File.Exists(mvarFile) Then
                            File.Delete(mvarFile)
                        End If
                        mvarReturn = True
                    End If
                Else
                    'replace is not allowed:
                    mvarReturn = True
                End If
            Else
                ' When replacing is not allowed, no file is deleted here. The StreamWriter below
                ' is opened with append set to False, so an existing file at that path is still
                ' overwritten.
                If mvarAllowReplace Then
                    If File.Exists(mvarFile) Then
                        File.Delete(mvarFile)
                    End If
                    mvarReturn = True
                Else
                    'replace is not allowed:
                    mvarReturn = True
                End If
            End If
            ' mvarReturn is False only when a registered item with the same name could not be
            ' unregistered. That path shows the could-not-replace message and stops before
            ' anything is written.
            If mvarReturn = False Then
                Call Me.ErrorMessage_CouldNotReplace()
                Exit Sub

            End If
            'local document:
            Dim cpXmlDocument As New CubePlayerXmlDocument
            'file creating:
            Dim xmlDeclarartion As XmlDeclaration = cpXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            'root node:
            Dim mvarRoot As XmlElement
            ' The file holds a "QueryDynamicDocument" root with name and description attributes
            ' and three children: Designers, Editors and an empty Documents element.
            mvarRoot = cpXmlDocument.CreateElement("QueryDynamicDocument")
            mvarRoot.SetAttribute("name", mvarName)
            mvarRoot.SetAttribute("description", mvarDescription)
            cpXmlDocument.AppendChild(mvarRoot)
            'insert declaration:
            cpXmlDocument.InsertBefore(xmlDeclarartion, mvarRoot)
            'enumerating designers:
            Dim mvarDesignersRoot As XmlElement
            mvarDesignersRoot = cpXmlDocument.CreateElement("Designers")
            mvarRoot.AppendChild(mvarDesignersRoot)

            'enumerating editors:
            Dim mvarEditorsRoot As XmlElement
            mvarEditorsRoot = cpXmlDocument.CreateElement("Editors")
            mvarRoot.AppendChild(mvarEditorsRoot)

            'enumerating documents: no need once mvarQueryDynamicDocuments are in tree
            Dim mvarDocuments As XmlElement
            mvarDocuments = cpXmlDocument.CreateElement("Documents")
            mvarRoot.AppendChild(mvarDocuments)

            'serialise content from here:
            Dim mvarXmlDesigner As String, mvarXmlEditor As String
            ' Empty strings leave the element empty. Assigning InnerXml parses the text, so a
            ' malformed fragment throws and the outer Catch ends the save with an error message and
            ' no registration.
            mvarXmlDesigner = mvarSolution.GetDesignersOuterXML
            ' Both fragments come from the solution as outer XML text and are parsed into the
            ' matching elements.
            mvarXmlEditor = mvarSolution.GetEditorsOuterXML
            If Not mvarXmlDesigner = "" Then
                'now put xml into mvarDesignerRoot:
                mvarDesignersRoot.InnerXml = mvarXmlDesigner
            End If
            If Not mvarXmlEditor = "" Then
                'now put xml into mvarEditorsRoot:
                mvarEditorsRoot.InnerXml = mvarXmlEditor
            End If

            ' The writer is closed in Finally even if Save throws. Because Save receives a
            ' TextWriter, the writer's encoding replaces the "UTF-16" named in the declaration
            ' above.
            Dim cpStreamWriter As New StreamWriter(mvarFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                Call cpXmlDocument.Save(cpStreamWriter)
            Finally
                If cpStreamWriter IsNot Nothing Then cpStreamWriter.Close()
            End Try

            'register file if required:
            If mvarRegister Then
                'enumerating query dynamicdocument:
                Dim mvarDynamicDocument As New QueryDynamicDocument(FormMain.MainForm.SolutionClient, FormMain.MainForm.SolutionClient.DynamicProject, mvarFile)
                ' The file is already on disk at this point. Failing validation or registration
                ' leaves it there and only shows the could-not-replace message.
                If mvarDynamicDocument.IsValidDocument Then
                    Dim mvarErr As VirtualErrorInfoBase = Nothing
                    If FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(mvarDynamicDocument, mvarErr) Then
                        ' The tree node and the success message appear only when the registered
                        ' document has a solution. Otherwise the method ends with no message.
                        If mvarDynamicDocument.Solution IsNot Nothing Then
                            Call Me.AddSolution(mvarDynamicDocument.Solution)
                            MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_SR_CREATED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Else
                        Call Me.ErrorMessage_CouldNotReplace()
                        Exit Sub
                    End If
                Else
                    Call Me.ErrorMessage_CouldNotReplace()
                    Exit Sub
                End If
            Else
                ' An unregistered file is not added to this tree. It is handed to the repository
                ' explorer instead.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(mvarFile)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one top-level node per solution, tagged with the solution, holding a single "Documents"
    ''' child filled by the three Add*Items calls. ExecuteItem(Solution, TreeNode) reads that child
    ''' as Nodes(0), so the order of the children matters.
    ''' </summary>
    Friend Sub AddSolution(ByRef MySolution As Solution, Optional ByVal MyOpenItem As Boolean = False, Optional ByVal MyDynamicDocumentType As DynamicDocumentType = DynamicDocumentType.Standard, Optional ByVal MyShowInTree As Boolean = True)

        Dim mvarReturn As Boolean = False

        'check if there is any item to be shown:
        Select Case True
            ' Select Case True stops at the first true case, so any one non-empty collection is
            ' enough to show the solution.
            Case MySolution.QueryDesigners.Count > 0
                mvarReturn = True
            Case MySolution.QueryEditors.Count > 0
                mvarReturn = True
            Case MySolution.QueryDashboards.Count > 0
                mvarReturn = True
        End Select
        If mvarReturn = False Then Exit Sub

        ' BeginUpdate and EndUpdate bracket the whole build, so the tree redraws once after the
        ' node is added.
        Me.TreeViewControl.BeginUpdate()
        'solution node:
        Dim mvarSolutionNode As New TreeNode(MySolution.ItemName, 102, 102)
        ' Standard keeps the image index 102 given by the constructor. Temporary and Registered
        ' replace both the normal and the selected image.
        Select Case MyDynamicDocumentType
            Case DynamicDocumentType.Temporary
                mvarSolutionNode.ImageIndex = 147
                mvarSolutionNode.SelectedImageIndex = 147
            Case DynamicDocumentType.Standard
            Case DynamicDocumentType.Registered
                mvarSolutionNode.ImageIndex = 138
                mvarSolutionNode.SelectedImageIndex = 138
        End Select
        mvarSolutionNode.Tag = MySolution
        'documents node:
        Dim mvarDocumentsNode As New TreeNode("Documents", 0, 0)
        Call Me.AddQueryDesignersItems(MySolution.QueryDesigners, mvarDocumentsNode)
        Call Me.AddQueryEditorsItems(MySolution.QueryEditors, mvarDocumentsNode)
        Call Me.AddQueryDashboardsItems(MySolution.QueryDashboards, mvarDocumentsNode)
        mvarSolutionNode.Nodes.Add(mvarDocumentsNode)
        Me.TreeViewControl.Nodes.Add(mvarSolutionNode)
        Me.TreeViewControl.EndUpdate()
        ' The solution is run only after its node is in the tree and drawing has resumed, so the
        ' run walks the finished node.
        If MyOpenItem Then Call Me.ExecuteItem(MySolution, mvarSolutionNode)

    End Sub

#End Region

End Class

End Namespace
