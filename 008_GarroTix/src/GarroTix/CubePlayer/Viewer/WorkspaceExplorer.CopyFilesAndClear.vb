' Copies query editors and designers into another solution, tears down the whole workspace or a
' single solution, and routes the Save As menu command. A copy is made by building a new XML
' document around the source item's inner XML, saving it under a unique file name in the
' destination's Editors folder, reloading it from disk and registering it with the destination
' solution. When the two solutions point at different server, database or cube, the user is asked
' first, and the copy's Server, Database and Cube elements are rewritten to the destination's
' values. Clearing removes each solution's registration and folder, then walks the tree to close
' every open item before emptying it and disabling the workspace buttons.
Imports GarroTix.MiniGraph
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Controls.Tooltips
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Controls.AlphaImage
Imports GarroTix.Forms.Alphablending
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports Garrotix.Orion.Core
Imports GarroTix.Common.Licensing
Imports GarroTix.Strings
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class WorkspaceExplorer
    Inherits ObjectExplorer
    ''' <summary>
    ''' Solution counter for this explorer; the code here only ever resets it to zero, both after a
    ''' solution folder is deleted and once the workspace is cleared.
    ''' </summary>
    Private mvarSolutionCount As Integer
    ''' <summary>
    ''' Picks the target file name and the copy routine for an editor copy, and returns the
    ''' registered copy or Nothing. mvarItemName is passed ByRef to GetCopyFileName, so a renamed
    ''' copy such as "Copy of Sales" also becomes the copy's name attribute. Any exception is
    ''' swallowed and gives the value of mvarQueryEditor at that point, normally Nothing.
    ''' </summary>
    Private Function GetEditorObject(ByRef MySource As Solution, ByRef MyDestination As Solution, ByRef myItem As QueryEditor) As QueryEditor
        Dim mvarErrorInfo As VirtualErrorInfoBase
        Dim mvarFilename As String = ""
        Dim mvarItemName As String = ""
        Dim mvarQueryEditor As QueryEditor = Nothing
        Try
            mvarItemName = myItem.ItemName

            ' Copying within the same solution (names compared case-insensitively) always produces
            ' a "Copy of" name, because the original file already sits in that Editors folder.
            If MySource.ItemName.ToUpper.Equals(MyDestination.ItemName.ToUpper) Then
                mvarFilename = GetCopyFileName((Project.ItemLocation & "\" & MyDestination.ItemName) + "\Editors", mvarItemName, ".editor-cfg")
                mvarErrorInfo = Nothing
                mvarQueryEditor = GetEditorQueryFile(MyDestination, myItem, mvarFilename, mvarItemName, mvarErrorInfo)
                If Not mvarQueryEditor Is Nothing Then
                    Return mvarQueryEditor
                Else
                    Return Nothing
                End If
            End If

            ' Same server, database and cube, compared case-insensitively: the XML can be reused
            ' as is, and only the file name has to avoid a clash.
            If MySource.ServerName.ToUpper.Equals(MyDestination.ServerName.ToUpper) AndAlso MySource.DatabaseName.ToUpper.Equals(MyDestination.DatabaseName.ToUpper) AndAlso MySource.CubeName.ToUpper.Equals(MyDestination.CubeName.ToUpper) Then
                If MyDestination.QueryEditors.Count > 0 Then
                    ' A "Copy of" name is used only when the destination already holds an editor
                    ' with this name; otherwise the original name is kept, e.g.
                    ' "<project>\Sol2\Editors\Sales.editor-cfg".
                    If MyDestination.QueryEditors.Item(mvarItemName) Is Nothing Then

                        mvarFilename = Project.ItemLocation & "\" & MyDestination.ItemName & "\Editors\" & mvarItemName & ".editor-cfg"
                    Else

                        mvarFilename = GetCopyFileName((Project.ItemLocation & "\" & MyDestination.ItemName) + "\Editors", mvarItemName, ".editor-cfg")
                    End If
                Else
                    mvarFilename = Project.ItemLocation & "\" & MyDestination.ItemName & "\Editors\" & mvarItemName & ".editor-cfg"
                End If

                mvarErrorInfo = Nothing
                mvarQueryEditor = GetEditorQueryFile(MyDestination, myItem, mvarFilename, mvarItemName, mvarErrorInfo)
                If Not mvarQueryEditor Is Nothing Then
                    Return mvarQueryEditor
                Else
                    Return Nothing
                End If
            Else
                ' A different data source needs the user's consent; answering No abandons the copy
                ' without writing any file.
                If ServerDBCube(MySource.ServerName, MySource.DatabaseName, MySource.CubeName, MyDestination.ServerName, MyDestination.DatabaseName, MyDestination.CubeName) = System.Windows.Forms.DialogResult.No Then
                    Return Nothing
                Else
                    If MyDestination.QueryEditors.Count > 0 Then
                        If MyDestination.QueryEditors.Item(mvarItemName) Is Nothing Then
                            mvarFilename = Project.ItemLocation & "\" & MyDestination.ItemName & "\Editors\" & mvarItemName & ".editor-cfg"
                        Else
                            mvarFilename = GetCopyFileName((Project.ItemLocation & "\" & MyDestination.ItemName) + "\Editors", mvarItemName, ".editor-cfg")
                        End If
                    Else
                        mvarFilename = Project.ItemLocation & "\" & MyDestination.ItemName & "\Editors\" & mvarItemName & ".editor-cfg"
                    End If
                    mvarErrorInfo = Nothing
                    ' The _WrongSolution variant points the copied XML at the destination's
                    ' server, database and cube before saving it.
                    mvarQueryEditor = GetEditorQueryFile_WrongSolution(MyDestination, myItem, mvarFilename, mvarItemName, mvarErrorInfo)
                    If Not mvarQueryEditor Is Nothing Then
                        Return mvarQueryEditor
                    Else
                        Return Nothing
                    End If
                End If
            End If


        Catch ex As Exception

        End Try
        Return mvarQueryEditor

    End Function

    ''' <summary>
    ''' Returns a free path under MyLocation and renames MyStartName ByRef to match. Example for
    ''' "Sales" with ".editor-cfg": it tries "Copy of Sales.editor-cfg" first, then "Copy1 of
    ''' Sales.editor-cfg", "Copy2 of Sales.editor-cfg" and so on up to myLimit, and returns the
    ''' first one that does not exist.
    ''' </summary>
    Private Function GetCopyFileName(ByVal MyLocation As String, ByRef MyStartName As String, ByVal MyExtension As String, Optional ByVal myLimit As Integer = 100000) As String

        Dim mycnt As Integer

        Dim myPath As String = MyLocation & "\Copy of " & MyStartName & MyExtension

        If File.Exists(myPath) = False Then
            MyStartName = "Copy of " & MyStartName
            Return myPath
        Else
            'create file name
            For mycnt = 1 To myLimit
                myPath = MyLocation & "\Copy" & mycnt.ToString & " of " & MyStartName & MyExtension
                If File.Exists(myPath) = False Then
                    Dim myExists As Boolean = False
                    If myExists = False Then
                        MyStartName = "Copy" & mycnt.ToString & " of " & MyStartName
                        Return myPath
                    End If
                End If

            Next
            If mycnt = myLimit Then
                GetCopyFileName(MyLocation, MyStartName, MyExtension, myLimit * 2)
            End If

            ' When no numbered candidate is free, the result is the start name with an underscore
            ' and a GUID appended. This is a bare name without folder or extension, and
            ' MyStartName is left as it was.
            Return MyStartName & "_" & GuidHelper.GetGUID(False, True)
        End If
    End Function
    ''' <summary>
    ''' Writes a QueryDesigner file for MyItem at MyFilename, overwriting any existing file, and
    ''' returns the reloaded designer only if it parses as valid and the destination accepts its
    ''' registration. In every other case, including an exception, it returns Nothing.
    ''' </summary>
    Private Function GetDesignerQueryFile(ByRef MyDestination As Solution, ByRef MyItem As QueryDesigner, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryDesigner
        Try
            Dim xmldoc As New CubePlayerXmlDocument()
            Dim _XmlDeclaration As System.Xml.XmlDeclaration = xmldoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim _XmlRoot As System.Xml.XmlElement = xmldoc.CreateElement("QueryDesigner")

            _XmlRoot.SetAttribute("name", MyItemName)
            _XmlRoot.SetAttribute("description", "")
            ' The root is appended first and the declaration is then inserted before it, so the
            ' declaration ends up as the document's first node.
            xmldoc.AppendChild(_XmlRoot)

            xmldoc.InsertBefore(_XmlDeclaration, _XmlRoot)

            ' Assigning InnerXml brings over all of the source item's child content under the new
            ' root, which carries the new name and an empty description.
            _XmlRoot.InnerXml = MyItem.GetInnerXML
            Dim sw As New StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            Try
                ' The writer is closed in Finally so the file is released before the QueryDesigner
                ' constructor below reads it back.
                xmldoc.Save(sw)
            Finally
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try

            ' Reloading from disk checks that the saved file is a usable document before it is
            ' registered with MyDestination.
            Dim tmpQueryDesigner As New QueryDesigner(MyDestination, MyFilename)
            If tmpQueryDesigner.IsValidDocument = True Then
                MyErrorInfo = Nothing
                If MyDestination.RegisterDesignerQuery(tmpQueryDesigner, MyErrorInfo) Then
                    Return tmpQueryDesigner
                End If
            Else
                Return Nothing
            End If


        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same as GetDesignerQueryFile, except that the connection elements are retargeted to
    ''' MyDestination before the file is saved.
    ''' </summary>
    Private Function GetDesignerQueryFile_WrongSolution(ByRef MyDestination As Solution, ByRef MyItem As QueryDesigner, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryDesigner

        Try
            Dim xmldoc As New CubePlayerXmlDocument()
            Dim _XmlDeclaration As System.Xml.XmlDeclaration = xmldoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim _XmlRoot As System.Xml.XmlElement = xmldoc.CreateElement("QueryDesigner")

            _XmlRoot.SetAttribute("name", MyItemName)
            _XmlRoot.SetAttribute("description", "")
            xmldoc.AppendChild(_XmlRoot)

            xmldoc.InsertBefore(_XmlDeclaration, _XmlRoot)

            _XmlRoot.InnerXml = MyItem.GetInnerXML

            Dim myOldValue As String = ""
            ' Only the first attribute of each Server, Database and Cube child is overwritten. The
            ' loop stops at Cube, so any of these elements placed after Cube keeps its source
            ' value. Casting each child to XmlElement throws on other node kinds, and that
            ' exception ends in Nothing.
            For Each myxmlElement As XmlElement In _XmlRoot
                If myxmlElement.Name = "Server" Then
                    myxmlElement.Attributes.Item(0).Value = MyDestination.ServerName
                ElseIf myxmlElement.Name = "Database" Then
                    myxmlElement.Attributes.Item(0).Value = MyDestination.DatabaseName
                ElseIf myxmlElement.Name = "Cube" Then
                    myxmlElement.Attributes.Item(0).Value = MyDestination.CubeName
                    Exit For
                End If
            Next


            Dim sw As New StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            Try
                xmldoc.Save(sw)
            Finally
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try

            Dim tmpQueryDesigner As New QueryDesigner(MyDestination, MyFilename)
            If tmpQueryDesigner.IsValidDocument = True Then
                MyErrorInfo = Nothing
                If MyDestination.RegisterDesignerQuery(tmpQueryDesigner, MyErrorInfo) Then
                    Return tmpQueryDesigner
                End If
            Else
                Return Nothing
            End If


        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Editor counterpart of GetDesignerQueryFile: it builds a QueryEditor root, saves it, reloads
    ''' it, validates it and registers it through RegisterEditorQuery.
    ''' </summary>
    Private Function GetEditorQueryFile(ByRef MyDestination As Solution, ByRef MyItem As QueryEditor, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryEditor
        Try
            Dim xmldoc As New CubePlayerXmlDocument()
            Dim _XmlDeclaration As System.Xml.XmlDeclaration = xmldoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim _XmlRoot As System.Xml.XmlElement = xmldoc.CreateElement("QueryEditor")

            _XmlRoot.SetAttribute("name", MyItemName)
            _XmlRoot.SetAttribute("description", "")
            xmldoc.AppendChild(_XmlRoot)

            xmldoc.InsertBefore(_XmlDeclaration, _XmlRoot)

            _XmlRoot.InnerXml = MyItem.GetInnerXML
            ' The stream overwrites MyFilename (append is False), which is why callers first pick
            ' a name that does not clash.
            Dim sw As New StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            Try
                xmldoc.Save(sw)
            Finally
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try

            Dim tmpQueryEditor As New QueryEditor(MyDestination, MyFilename)
            ' An invalid reloaded document returns Nothing right away. A valid one that fails
            ' registration falls through to the Nothing at the end, and the written file is left
            ' on disk in both cases.
            If tmpQueryEditor.IsValidDocument = True Then
                MyErrorInfo = Nothing
                If MyDestination.RegisterEditorQuery(tmpQueryEditor, MyErrorInfo) Then
                    Return tmpQueryEditor
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Editor counterpart of GetDesignerQueryFile_WrongSolution, used by GetEditorObject when the
    ''' user has agreed to copy across data sources.
    ''' </summary>
    Private Function GetEditorQueryFile_WrongSolution(ByRef MyDestination As Solution, ByRef MyItem As QueryEditor, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryEditor
        Try
            Dim xmldoc As New CubePlayerXmlDocument()
            Dim _XmlDeclaration As System.Xml.XmlDeclaration = xmldoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim _XmlRoot As System.Xml.XmlElement = xmldoc.CreateElement("QueryEditor")

            _XmlRoot.SetAttribute("name", MyItemName)
            _XmlRoot.SetAttribute("description", "")
            xmldoc.AppendChild(_XmlRoot)

            xmldoc.InsertBefore(_XmlDeclaration, _XmlRoot)

            _XmlRoot.InnerXml = MyItem.GetInnerXML

            Dim myOldValue As String = ""
            ' Server, Database and Cube are rewritten in document order, and the walk ends at
            ' Cube, the same as in the designer variant.
            For Each myxmlElement As XmlElement In _XmlRoot
                If myxmlElement.Name = "Server" Then
                    myxmlElement.Attributes.Item(0).Value = MyDestination.ServerName
                ElseIf myxmlElement.Name = "Database" Then
                    myxmlElement.Attributes.Item(0).Value = MyDestination.DatabaseName
                ElseIf myxmlElement.Name = "Cube" Then
                    myxmlElement.Attributes.Item(0).Value = MyDestination.CubeName
                    Exit For
                End If
            Next


            Dim sw As New StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            Try
                xmldoc.Save(sw)
            Finally
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try

            Dim tmpQueryEditor As New QueryEditor(MyDestination, MyFilename)
            If tmpQueryEditor.IsValidDocument = True Then
                MyErrorInfo = Nothing
                If MyDestination.RegisterEditorQuery(tmpQueryEditor, MyErrorInfo) Then
                    Return tmpQueryEditor
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Like GetCopyFileName, but it keeps the plain name when that is free and otherwise appends a
    ''' counter. Example: "Sales" becomes "Sales.editor-cfg", then "Sales1.editor-cfg",
    ''' "Sales2.editor-cfg". MyStartName is updated ByRef to the chosen name.
    ''' </summary>
    Private Function GetChangeDirectionFileName(ByVal MyLocation As String, ByRef MyStartName As String, ByVal MyExtension As String, Optional ByVal myLimit As Integer = 100000) As String

        Dim mycnt As Integer

        Dim myPath As String = MyLocation & "\" & MyStartName & MyExtension
        If File.Exists(myPath) = False Then
            MyStartName = MyStartName
            Return myPath
        Else
            'create file name
            For mycnt = 1 To myLimit
                myPath = MyLocation & "\" & MyStartName & mycnt.ToString & MyExtension
                If File.Exists(myPath) = False Then
                    Dim myExists As Boolean = False
                    If myExists = False Then
                        MyStartName = MyStartName & mycnt.ToString
                        Return myPath
                    End If
                End If
            Next
            If mycnt = myLimit Then
                GetChangeDirectionFileName(MyLocation, MyStartName, MyExtension, myLimit * 2)
            End If
            ' When all counters up to myLimit are taken, this returns the name plus an underscore
            ' and a GUID rather than a path.
            Return MyStartName & "_" & GuidHelper.GetGUID(False, True)
        End If
    End Function
    ''' <summary>
    ''' Recursively closes every query item hanging off the given nodes and clears each node's Tag.
    ''' Passing Nothing starts from the whole tree.
    ''' </summary>
    Friend Overridable Sub ClearWorkspace(ByVal MyNodes As TreeNodeCollection)

        Dim NewNode As TreeNode = Nothing
        Dim myTag As String

        If MyNodes Is Nothing Then
            MyNodes = TreeViewControl.Nodes
        End If
        For Each NewNode In MyNodes
            If Not NewNode.Tag Is Nothing Then
                ' The match is on the exact full type name, so a Tag whose type is derived from
                ' one of these classes is not passed to DeleteItem.
                myTag = NewNode.Tag.GetType.FullName

                If myTag = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner" Then
                    FormMain.MainForm.DeleteItem(CType(NewNode.Tag, QueryDesigner))
                ElseIf myTag = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor" Then
                    FormMain.MainForm.DeleteItem(CType(NewNode.Tag, QueryEditor))
                ElseIf myTag = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory" Then
                    FormMain.MainForm.DeleteItem(CType(NewNode.Tag, QueryHistory))
                ElseIf myTag = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter" Then
                    FormMain.MainForm.DeleteItem(CType(NewNode.Tag, QueryParameter))
                End If

                ' The Tag is cleared for every tagged node, including solutions and collections,
                ' so nothing in the tree still refers to the removed objects.
                NewNode.Tag = Nothing

            End If


            ' Children are visited after their parent has been handled, which gives a depth-first
            ' walk through the whole subtree.
            If NewNode.Nodes.Count > 0 Then
                ClearWorkspace(NewNode.Nodes)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Removes every solution in the workspace after asking the user. Node 0 of the tree must be
    ''' the container whose children carry Solution tags. It returns without doing anything when
    ''' there is no project, no solutions or no tree nodes.
    ''' </summary>
    Friend Sub ClearWorkspace()

        Dim myDriectoryInfo As DirectoryInfo
        Dim npErrorInfo As VirtualErrorInfoBase
        Dim myAskUser As DialogResult
        Dim mySolutions As TreeNode
        Dim myCurrentSolution As Solution
        Dim myNewNode As TreeNode
        Dim ua, ub As DialogResult

        If Project Is Nothing Then
            Exit Sub
        End If
        If Project.Solutions Is Nothing Then
            Exit Sub
        End If
        If Project.Solutions.Count = 0 Then
            Exit Sub
        End If

        If TreeViewControl.GetNodeCount(True) = 0 Then
            Exit Sub
        End If

        mySolutions = TreeViewControl.Nodes(0)
        If mySolutions Is Nothing Then
            Exit Sub
        End If

        If mySolutions.GetNodeCount(True) = 0 Then
            Exit Sub
        End If
        If FormMain.MainForm.ProductEdition = License.ProductLevelEnum.CP3Analyze Then
            ' This edition gets an OK/Cancel prompt without a save option. Only Cancel stops here;
            ' OK falls through to the deletion, because the Yes case never matches an OK result.
            myAskUser = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00074_DELETE_QUESTION_WORKSPACE, "CubePlayer", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            Select Case myAskUser
                Case Windows.Forms.DialogResult.Yes
                Case Windows.Forms.DialogResult.Cancel
                    Exit Sub
            End Select
        Else
            myAskUser = MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_SAVE_WORKSPACE, "CubePlayer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Select Case myAskUser
                ' Yes saves the workspace as a project first and aborts the clear if the explorer
                ' is missing or CreateProject returns False. No clears without saving.
                Case Windows.Forms.DialogResult.Yes
                    If FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
                    If FormMain.MainForm.DCProjectExplorer.ProjectExplorerControl Is Nothing Then Exit Sub
                    If FormMain.MainForm.DCProjectExplorer.ProjectExplorerControl.CreateProject() = False Then
                        Exit Sub
                    End If
                Case Windows.Forms.DialogResult.No

                Case Windows.Forms.DialogResult.Cancel
                    Exit Sub
            End Select
        End If

        FormMain.MainForm.FocusEnsure()
        Me.Cursor = Cursors.WaitCursor

        For Each myNewNode In mySolutions.Nodes
            If Not myNewNode.Tag Is Nothing Then
                If myNewNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution" Then
                    myCurrentSolution = CType(myNewNode.Tag, Solution)
                    myDriectoryInfo = New DirectoryInfo(CStr(Project.ItemLocation & "\" & myCurrentSolution.ItemName))
                    npErrorInfo = Nothing
                    ' A solution's folder is deleted recursively only when UnRegisterSolution
                    ' succeeds, so a solution that stays registered keeps its files on disk.
                    If Project.UnRegisterSolution(myCurrentSolution, npErrorInfo) Then
                        If myDriectoryInfo.Exists Then
                            myDriectoryInfo.Delete(True)
                            mvarSolutionCount = 0
                        End If
                    End If

                End If
            End If
        Next
        ' This second pass runs after the unregister loop, because that loop still needs the
        ' Solution tags that the recursive clear sets to Nothing.
        ClearWorkspace(mySolutions.Nodes)
        mySolutions.Nodes.Clear()
        mvarSolutionCount = 0

        ' The container is empty now, so the workspace buttons are switched off without counting
        ' nodes.
        ToggleWorkspaceButtons(False)
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Deletes one solution after a Yes/No confirmation: the main form closes the solution's items,
    ''' then the solution is unregistered from its own Project, and only if that succeeds are its
    ''' folder and tree node removed.
    ''' </summary>
    Friend Overrides Sub DeleteItem(ByVal MySolution As Solution, ByVal MyNode As TreeNode)

        Dim myDriectoryInfo As DirectoryInfo
        Dim npErrorInfo As VirtualErrorInfoBase

        If MessageBox.Show("'" & MySolution.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' The folder path is built from the explorer's Project before anything is removed,
            ' while MySolution.ItemName is certainly still available.
            myDriectoryInfo = New DirectoryInfo(CStr(Project.ItemLocation & "\" & MySolution.ItemName))
            FormMain.MainForm.DeleteItem(MySolution)
            npErrorInfo = Nothing
            If MySolution.Project.UnRegisterSolution(MySolution, npErrorInfo) Then
                If myDriectoryInfo.Exists Then myDriectoryInfo.Delete(True)
                MyNode.Remove()
            End If
        End If

        ' The buttons are refreshed whatever the answer, enabled only while the root node still
        ' has at least one descendant.
        ToggleWorkspaceButtons(TreeViewControl.Nodes(0))
    End Sub
    Public Sub ToggleWorkspaceButtons(ByVal node As TreeNode)
        ' GetNodeCount(True) counts all descendants, not only direct children, so any remaining
        ' node keeps the buttons enabled.
        ToggleWorkspaceButtons(node.GetNodeCount(True) > 0)
    End Sub
    Public Sub ToggleWorkspaceButtons(ByVal state As Boolean)
        FormMain.ToggleWorkspaceButtons(state, FormMain.Subsytem.WorkspaceExplorer)
    End Sub

    ''' <summary>
    ''' Routes Save As by the exact runtime type of the selected node's Tag: the QueryEditors
    ''' collection node goes to CreateDynamicDocument_1 with the node itself, a QueryDesigner to
    ''' SaveQueryDesigner, and a QueryEditor to CreateDynamicDocument. Any other type does nothing.
    ''' </summary>
    Protected Overrides Sub OnMenuSaveAs(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myCase As Boolean

        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        myCase = True
        ' Each branch compares True with a type test, so the first type that matches wins, the way
        ' a Select Case True chain would.
        If myCase = (mvarSelectedNode.Tag.GetType Is GetType(QueryEditors)) Then
            FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocument_1(mvarSelectedNode)
        ElseIf myCase = (mvarSelectedNode.Tag.GetType Is GetType(QueryDesigner)) Then
            SaveQueryDesigner(CType(mvarSelectedNode.Tag, QueryDesigner))
        ElseIf myCase = (mvarSelectedNode.Tag.GetType Is GetType(QueryEditor)) Then
            FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocument(CType(mvarSelectedNode.Tag, QueryEditor))
        End If

        ' The main form's cursor is reset after any branch, even when no type matched.
        FormMain.MainForm.Cursor = Cursors.Default

    End Sub


End Class
End Namespace
