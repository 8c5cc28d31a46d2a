' Handles copy and paste of query designers, editors and parameters in the workspace tree. It also
' turns a history entry, a single parameter or a whole parameter set into a new query editor,
' which is saved to disk, registered with its solution, shown in the tree and run. Copy only
' records the selected object in MenuCopy.Tag. Paste reads that tag back and uses mvarSelectedNode
' as the target, so a copy must come first and the target node must be selected between the two.
' The three Execute routines share one sequence: check the source's server, database and cube;
' write a skeleton QueryEditor XML file under the solution's Editors folder; load and register it;
' add it under the QueryEditors node found through FindTreeNode and FindNode; then call
' ExecuteItem.
Imports GarroTix.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.CP3.Expressions
Imports GarroTix.ETL
Imports GarroTix.ETL.Objects
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.OrionDesigner
Imports GarroTix.Repository.Adomd.MSOlap90
Imports GarroTix.Repository.Cubes
Imports GarroTix.ReportingServices.Links
Imports GarroTix.GarroTixAdomdConstants
Imports GarroTix.GarroTixCommonDefinitions
Imports GarroTix.Viewer.Definitions
Imports GarroTix.Viewer.Forms
Imports GarroTix.WinForms
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class WorkspaceExplorer
    Inherits GarroTix.CubePlayer.Viewer.ObjectExplorer

#Region "Event Handlers"

#Region "Navigation Controls"

#Region "Project Events"

#Region "QueryDesigners Events"

#Region "Menu Code Event"

    ''' <summary>
    ''' Copy step of copy and paste. It stores the selected node's Tag object itself in
    ''' MenuCopy.Tag, and OnMenuPaste later reads it from there as the clipboard.
    ''' </summary>
    Protected Overrides Sub OnMenuCopy(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Both tags are cleared before anything is checked. An unsupported or empty selection
        ' therefore leaves the clipboard empty rather than holding an earlier copy, and any
        ' pending cut is dropped.
        If (MenuCopy.Tag Is Nothing) = False Then
            MenuCopy.Tag = Nothing
        End If
        If (MenuCut.Tag Is Nothing) = False Then
            MenuCut.Tag = Nothing
        End If
        If (mvarSelectedNode Is Nothing) = True Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) = True Then
            Exit Sub
        End If

        ' Comparing True with each type test is the same as using the test directly; the pattern
        ' is repeated in OnMenuPaste.
        Dim MyCheck As Boolean = True


        ' GetType() Is compares exact runtime types, so subclasses of these three types do not
        ' match. Any other Tag type falls through and leaves MenuCopy.Tag as Nothing.
        If MyCheck = (mvarSelectedNode.Tag.GetType() Is GetType(QueryDesigner)) Then
            MenuCopy.Tag = mvarSelectedNode.Tag
            Exit Sub
        ElseIf MyCheck = (mvarSelectedNode.Tag.GetType() Is GetType(QueryEditor)) Then
            MenuCopy.Tag = mvarSelectedNode.Tag
            Exit Sub
        ElseIf MyCheck = (mvarSelectedNode.Tag.GetType() Is GetType(QueryParameter)) Then
            MenuCopy.Tag = mvarSelectedNode.Tag
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Paste step. It looks at the type of the copied object in MenuCopy.Tag and pastes only onto a
    ''' matching container node under mvarSelectedNode. It then moves the selection to the last
    ''' child of that node.
    ''' </summary>
    Protected Overrides Sub OnMenuPaste(ByVal sender As Object, ByVal e As System.EventArgs)
        If (mvarSelectedNode Is Nothing) = True Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) = True Then
            Exit Sub
        End If

        Dim MyMessage As String = ""

        ' When nothing has been copied, the whole method does nothing.
        If Not (MenuCopy.Tag Is Nothing) Then

            Dim MyName As String = String.Empty
            Dim MyCheck As Boolean = True

            ' A designer is added only when the target node holds a QueryDesigners collection. On
            ' any other target nothing is added, but the reselection below still runs.
            If MyCheck = (MenuCopy.Tag.GetType() Is GetType(QueryDesigner)) Then
                MyMessage = CType(MenuCopy.Tag, QueryDesigner).ItemName
                If ((mvarSelectedNode.Tag.GetType() Is GetType(QueryDesigners)) = True) Then
                    Dim MyDesigner As QueryDesigner
                    ' GetDesignerObject receives the source solution, the target solution and the
                    ' copied designer. A Nothing result aborts the paste before the reselection.
                    MyDesigner = Me.GetDesignerObject(CType(MenuCopy.Tag, QueryDesigner).Solution, CType(mvarSelectedNode.Tag, QueryDesigners).Solution, CType(MenuCopy.Tag, QueryDesigner))
                    If Not MyDesigner Is Nothing Then
                        Me.AddQueryDesignerItem(MyDesigner, mvarSelectedNode)
                    Else
                        Exit Sub
                    End If
                End If
            ElseIf MyCheck = (MenuCopy.Tag.GetType() Is GetType(QueryEditor)) Then
                ' Same flow as for designers: an editor is pasted only onto a QueryEditors node,
                ' with the source and target solutions passed to GetEditorObject.
                MyMessage = CType(MenuCopy.Tag, QueryEditor).ItemName
                If ((mvarSelectedNode.Tag.GetType() Is GetType(QueryEditors)) = True) Then
                    Dim MyEditor As QueryEditor
                    MyEditor = Me.GetEditorObject(CType(MenuCopy.Tag, QueryEditor).Solution, CType(mvarSelectedNode.Tag, QueryEditors).Solution, CType(MenuCopy.Tag, QueryEditor))
                    If Not MyEditor Is Nothing Then
                        Me.AddQueryEditorItem(MyEditor, mvarSelectedNode)
                    Else
                        Exit Sub
                    End If
                End If
            ElseIf MyCheck = (MenuCopy.Tag.GetType() Is GetType(QueryParameter)) Then
                ' Any exception while pasting a parameter is caught here and reported, and the
                ' method stops before the reselection below.
                Try
                    MyMessage = CType(MenuCopy.Tag, QueryParameter).MdxParameterName
                    Dim MyNode As TreeNode = Nothing
                    Dim MyMatch As Boolean
                    Dim MyNodeCheck As Boolean = True
                    ' A parameter can be dropped on an editor node, in which case its
                    ' QueryParameters child node is searched for, or directly on a QueryParameters
                    ' node.
                    If (MyNodeCheck = (mvarSelectedNode.Tag.GetType() Is GetType(QueryEditor)) = True) Then
                        If (mvarSelectedNode.GetNodeCount(False) > 0) Then
                            ' The loop stops at the first child whose Tag is a QueryParameters
                            ' collection. If no child matches, MyMatch stays False and the method
                            ' leaves.
                            For Each MyNode In mvarSelectedNode.Nodes
                                If MyNode.Tag.GetType() Is GetType(QueryParameters) Then
                                    MyMatch = True
                                    Exit For
                                End If
                            Next
                        End If
                        If MyMatch = False Then
                            Exit Sub
                        End If
                    ElseIf (MyNodeCheck = (mvarSelectedNode.Tag.GetType() Is GetType(QueryParameters)) = True) Then
                        MyMatch = True
                        ' For a QueryParameters target, the node comes from the tree's own
                        ' SelectedNode rather than from mvarSelectedNode.
                        MyNode = Me.TreeViewControl.SelectedNode
                    End If

                    ' Any other target type leaves MyNode as Nothing, so pasting a parameter there
                    ' does nothing.
                    If MyNode Is Nothing Then
                        Exit Sub
                    End If

                    If MyNode.Tag Is Nothing Then
                        Exit Sub
                    End If

                    ' This recheck also covers the QueryParameters branch, where MyNode came from
                    ' the tree's selection and was not tested yet.
                    If Not (MyNode.Tag.GetType() Is GetType(QueryParameters)) Then
                        Exit Sub
                    End If

                    Dim MyParameters As QueryParameters = CType(MyNode.Tag, QueryParameters)

                    If MyParameters.Parent Is Nothing Then
                        Exit Sub
                    End If

                    Dim MyParameter As QueryParameter
                    ' The parameter is registered on the editor that owns the collection. A
                    ' Nothing result means the tree is left unchanged.
                    MyParameter = MyParameters.Parent.RegisterQueryParameter(CType(MenuCopy.Tag, QueryParameter))
                    If Not MyParameter Is Nothing Then
                        Me.AddQueryParameter((MyNode), MyParameter)
                        ' The node's Tag is set back to the owner's current QueryParameters, so
                        ' the node refers to the collection as it stands after registration.
                        MyNode.Tag = MyParameters.Parent.QueryParameters
                    End If

                Catch MyException As Exception
                    ' The message box reports the failure, and leaving here skips the reselection.
                    MessageBox.Show(MyException.Message)
                    Exit Sub
                End Try
            End If
            ' Reselection takes the target's last child, relying on new items being appended at
            ' the end. For example, three children before a paste and four after gives Nodes(3).
            If mvarSelectedNode.Nodes.Count = 0 Then
                Exit Sub
            End If
            Me.TreeViewControl.BeginUpdate()
            Dim Mycount As Integer = mvarSelectedNode.Nodes.Count
            Dim MyLastNode As TreeNode = mvarSelectedNode.Nodes(Mycount - 1)
            ' The old target's colours are reset to plain white and black before the selection
            ' moves away from it.
            mvarSelectedNode.BackColor = Color.White
            mvarSelectedNode.ForeColor = Color.Black
            Me.TreeViewControl.SelectedNode = Nothing
            Me.TreeViewControl.SelectedNode = MyLastNode
            mvarSelectedNode = Nothing
            mvarSelectedNode = MyLastNode
            ' BeginUpdate and EndUpdate bracket the colour and selection changes so the tree
            ' repaints once.
            Me.TreeViewControl.EndUpdate()
        End If
    End Sub

#End Region

#End Region
#End Region
#End Region

#Region "Design Area Events"

#End Region
#End Region

    ''' <summary>
    ''' Runs a history entry as a new query editor, built from the entry's MDX and filled with the
    ''' parent editor's content.
    ''' </summary>
    Private Sub ExecuteHistory(ByRef MyItem As QueryHistory)
        ' Each guard leaves silently with no message. The parent must supply non-blank server,
        ' database and cube names, and the entry must belong to a solution.
        If (MyItem Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.ServerName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.DatabaseName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.CubeName Is Nothing) = True Then
            Exit Sub
        End If

        ' Trim makes whitespace-only names count as blank: "  " becomes length 0 and fails the
        ' test.
        If (MyItem.Parent.ServerName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Parent.DatabaseName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Parent.CubeName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Solution Is Nothing) = True Then
            Exit Sub
        End If

        Dim MySolution As Solution
        MySolution = MyItem.Solution

        ' Files go to Project.ItemLocation\SolutionName\Editors. Parent "Q1" with history item
        ' "H3" gives the name "Q1.H3".
        Dim MyFileLocation As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        Dim MyFileName1 As String = MyItem.Parent.ItemName & "." & MyItem.ItemName

        Dim MyFullFileName As String = String.Empty

        ' CheckFileExists is called only when the folder exists. Otherwise MyFullFileName stays
        ' empty and the method stops just below.
        If (FormMain.MainForm.CheckFolderExists(MyFileLocation) = True) Then
            MyFullFileName = FormMain.MainForm.CheckFileExists(MyFileLocation, MyFileName1)
        End If

        If MyFullFileName = "" Then
            Exit Sub
        End If

        If MyFileName1 = "" Then
            Exit Sub
        End If

        Dim MyCheck1 As Boolean = False
        Dim MyEditor As QueryEditor = Nothing
        Try

            Dim MyXmlDocument As New CubePlayerXmlDocument
            Dim MyDeclaration As Xml.XmlDeclaration
            Dim MyRoot, MyCommand As Xml.XmlElement
            Dim mySection As Xml.XmlCDataSection
            Dim objSw As StreamWriter
            ' The skeleton holds a root QueryEditor with a name and an empty description, then
            ' Server, Database and Cube elements carrying the parent's names. After those comes
            ' the MDX command, followed by empty internal query, parameter, layout and property
            ' sections.
            MyDeclaration = MyXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            MyRoot = MyXmlDocument.CreateElement("QueryEditor")
            MyRoot.SetAttribute("name", MyFileName1)
            MyRoot.SetAttribute("description", "")
            MyXmlDocument.AppendChild(MyRoot)
            MyXmlDocument.InsertBefore(MyDeclaration, MyRoot)
            MyCommand = MyXmlDocument.CreateElement("Server")
            MyCommand.SetAttribute("name", MyItem.Parent.ServerName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("Database")
            MyCommand.SetAttribute("name", MyItem.Parent.DatabaseName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("Cube")
            MyCommand.SetAttribute("name", MyItem.Parent.CubeName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryCommand")
            MyRoot.AppendChild(MyCommand)
            ' The MDX goes into a CDATA section, so characters such as < and & in the query text
            ' are written without escaping.
            mySection = MyXmlDocument.CreateCDataSection(MyItem.MdxCommand)
            MyCommand.AppendChild(mySection)
            MyCommand = MyXmlDocument.CreateElement("QueryInternalQueries")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryParameters")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryLayouts")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryProperties")
            MyRoot.AppendChild(MyCommand)
            ' Append is False, so an existing file at this path is overwritten. The Finally block
            ' closes the writer even when Save throws, and that exception then reaches the outer
            ' Catch.
            objSw = New StreamWriter(MyFullFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                MyXmlDocument.Save(objSw)
            Finally
                If Not (objSw Is Nothing) Then
                    objSw.Close()
                End If
            End Try

            ' The editor is loaded back from the file just written. It is used only if the file
            ' parses as a valid document and the solution accepts the registration.
            MyEditor = New QueryEditor(MySolution, MyFullFileName)

            If (MyEditor.IsValidDocument = True) Then
                Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                If MySolution.RegisterEditorQuery(MyEditor, MyError) = True Then
                    If TypeOf MyItem Is QueryHistory Then
                        Dim MyHistoryItem As Integer = 0
                        ' The history entry is pasted first. The parent editor's content, together
                        ' with the history's query exceptions, is pasted after it.
                        MyEditor.Paste(MyItem)
                    End If
                    MyEditor.Paste(CType(MyItem.Parent, Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor), False, MyItem.QueryExceptions, Nothing)
                    ' The display and table-result modes are taken from the history entry itself.
                    MyEditor.QueryDisplayMode = MyItem.QueryDisplayMode
                    MyEditor.QueryTableResultsMode = MyItem.QueryTableResultsMode
                    MyCheck1 = True
                Else
                    MyCheck1 = False
                End If
            Else
                MyCheck1 = False
            End If

        Catch MyException As Exception
            ' Any failure while writing, loading, registering or pasting is shown to the user.
            ' MyCheck1 is set True only after every one of these steps succeeds.
            MessageBox.Show(MyException.Message)
        End Try

        If Not (MyCheck1 = True) Then
            Exit Sub
        End If

        If (MyEditor Is Nothing) Then
            Exit Sub
        End If


        Try
            ' FindTreeNode returns its result through FindNode. Clearing FindNode first means a
            ' Nothing afterwards is read as "not found".
            Me.FindNode = Nothing
            Me.FindTreeNode(MyEditor.Solution.QueryEditors.ObjectID, Nothing, True)
            If Me.FindNode Is Nothing Then
                Exit Sub
            End If

            Me.FindNode.EnsureVisible()
            ' The new editor is added under the solution's QueryEditors node. A second search by
            ' the editor's ObjectID then locates the node it was given.
            Me.AddQueryEditorItem(MyEditor, Me.FindNode)
            Me.FindNode = Nothing
            Me.FindTreeNode(MyEditor.ObjectID, Nothing, True)
            If Me.FindNode Is Nothing Then
                Exit Sub
            End If

            Me.FindNode.EnsureVisible()
            ' The editor is run from its own tree node, with both ExecuteItem flags False.
            Me.ExecuteItem(MyEditor, Me.FindNode, False, False)
        Catch MyException As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs one parameter as its own query editor. The parameter's MDX becomes the command, and the
    ''' editor's modes are copied from the parameter's parent editor.
    ''' </summary>
    Private Sub ExecuteParameter(ByRef MyItem As QueryParameter)
        If (MyItem Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent Is Nothing) = True Then
            Exit Sub
        End If

        ' The guards match ExecuteHistory: the parent editor needs non-blank server, database and
        ' cube names, and the parameter needs a solution.
        If (MyItem.Parent.ServerName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.DatabaseName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.CubeName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.ServerName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Parent.DatabaseName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Parent.CubeName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Solution Is Nothing) = True Then
            Exit Sub
        End If

        Dim MySolution As Solution
        MySolution = MyItem.Solution

        Dim MyFileLocation As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        ' The file name joins the parent editor's name with the parameter's MDX name. For example,
        ' "Q1" and "Year" give "Q1.Year".
        Dim MyFileName1 As String = MyItem.Parent.ItemName & "." & MyItem.MdxParameterName

        Dim MyFullFileName As String = String.Empty

        If (FormMain.MainForm.CheckFolderExists(MyFileLocation) = True) Then
            MyFullFileName = FormMain.MainForm.CheckFileExists(MyFileLocation, MyFileName1)
        End If

        If MyFullFileName = "" Then
            Exit Sub
        End If

        If MyFileName1 = "" Then
            Exit Sub
        End If

        Dim MyCheck As Boolean = False
        Dim MyEditor As QueryEditor = Nothing
        Try

            Dim MyXmlDocument As New CubePlayerXmlDocument
            Dim MyDeclaration As Xml.XmlDeclaration
            Dim MyRoot, MyCommand As Xml.XmlElement
            Dim mySection As Xml.XmlCDataSection
            Dim objSw As StreamWriter
            MyDeclaration = MyXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            MyRoot = MyXmlDocument.CreateElement("QueryEditor")
            MyRoot.SetAttribute("name", MyFileName1)
            MyRoot.SetAttribute("description", "")
            MyXmlDocument.AppendChild(MyRoot)
            MyXmlDocument.InsertBefore(MyDeclaration, MyRoot)
            MyCommand = MyXmlDocument.CreateElement("Server")
            MyCommand.SetAttribute("name", MyItem.Parent.ServerName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("Database")
            MyCommand.SetAttribute("name", MyItem.Parent.DatabaseName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("Cube")
            MyCommand.SetAttribute("name", MyItem.Parent.CubeName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryCommand")
            MyRoot.AppendChild(MyCommand)
            ' The command text is the parameter's own MdxCommand, not the parent editor's query.
            mySection = MyXmlDocument.CreateCDataSection(MyItem.MdxCommand)
            MyCommand.AppendChild(mySection)
            MyCommand = MyXmlDocument.CreateElement("QueryInternalQueries")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryParameters")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryLayouts")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryProperties")
            MyRoot.AppendChild(MyCommand)
            objSw = New StreamWriter(MyFullFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                MyXmlDocument.Save(objSw)
            Finally
                If Not (objSw Is Nothing) Then
                    objSw.Close()
                End If
            End Try

            MyEditor = New QueryEditor(MySolution, MyFullFileName)

            If (MyEditor.IsValidDocument = True) Then
                Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                ' Unlike ExecuteHistory, nothing is pasted into the new editor. Only the parent's
                ' display and table-result modes are copied.
                If MySolution.RegisterEditorQuery(MyEditor, MyError) = True Then
                    MyEditor.QueryDisplayMode = MyItem.Parent.QueryDisplayMode
                    MyEditor.QueryTableResultsMode = MyItem.Parent.QueryTableResultsMode
                    MyCheck = True
                Else
                    MyCheck = False
                End If
            Else
                MyCheck = False
            End If

        Catch MyException As Exception
            ' MyCheck is set True only after registration succeeds, so any exception above ends
            ' the method after this message.
            MessageBox.Show(MyException.Message)
        End Try

        If Not (MyCheck = True) Then
            Exit Sub
        End If

        If (MyEditor Is Nothing) Then
            Exit Sub
        End If


        Try
            ' This is the same two-step tree search as in ExecuteHistory: first the QueryEditors
            ' node to add the editor, then the editor's own node to run it.
            Me.FindNode = Nothing
            Me.FindTreeNode(MyEditor.Solution.QueryEditors.ObjectID, Nothing, True)
            If Me.FindNode Is Nothing Then
                Exit Sub
            End If

            Me.FindNode.EnsureVisible()
            Me.AddQueryEditorItem(MyEditor, Me.FindNode)
            Me.FindNode = Nothing
            Me.FindTreeNode(MyEditor.ObjectID, Nothing, True)
            If Me.FindNode Is Nothing Then
                Exit Sub
            End If

            Me.FindNode.EnsureVisible()
            ' Both flags are False here. Exceptions from this block are swallowed without a
            ' message.
            Me.ExecuteItem(MyEditor, Me.FindNode, False, False)
        Catch MyException As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs an editor through its whole parameter set, as the explorer does for a parameters node.
    ''' MyOwner is the document that asked for it; the run does not depend on it.
    ''' </summary>
    Friend Sub ExecuteWithParameters(ByVal MyEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, ByVal MyDynamicDocument As Boolean, ByVal MyOwner As Object)
        ' With no editor nothing runs. Otherwise the editor's parameter collection and the
        ' dynamic-document flag go straight to ExecuteParameters.
        If MyEditor Is Nothing Then Exit Sub
        ExecuteParameters(MyEditor.QueryParameters, MyDynamicDocument)
    End Sub

    ''' <summary>
    ''' The first free solution folder name "S1", "S2"... under the workspace's solution folder,
    ''' trying MyStartPoint to MyEndPoint; a unique name is built when none is free.
    ''' </summary>
    Friend Function GetSolutionName(Optional ByVal MyStartPoint As Integer = 1, Optional ByVal MyEndPoint As Integer = 100000) As String
        ' The search uses the solution directory held by the main form's workspace explorer.
        Dim MyFolder As DirectoryInfo = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory
        For MyCounter As Integer = MyStartPoint To MyEndPoint
            ' With no solution directory, the loop ends at once and the GUID-based name is
            ' returned.
            If MyFolder Is Nothing Then Exit For
            ' Each candidate is checked as a subfolder. If S1 and S2 exist but S3 does not, "S3"
            ' is returned.
            If Not New DirectoryInfo(MyFolder.FullName & "\S" & MyCounter.ToString).Exists Then Return "S" & MyCounter.ToString
        Next
        ' This is also reached when MyStartPoint is greater than MyEndPoint, since the loop body
        ' then never runs.
        Return "S_" + GarroTix.Strings.GuidHelper.GetGUID(False, True)
    End Function

    ''' <summary>
    ''' Runs an editor's whole parameter set as a new query editor. That editor is built from the
    ''' parent's parameterised MDX and filled by pasting the parent editor.
    ''' </summary>
    Private Sub ExecuteParameters(ByRef MyItem As QueryParameters, Optional ByVal MyDynamicDocument As Boolean = False)
        If (MyItem Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent Is Nothing) = True Then
            Exit Sub
        End If

        ' The guards match the other Execute routines and apply to the editor that owns the
        ' parameter collection.
        If (MyItem.Parent.ServerName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.DatabaseName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.CubeName Is Nothing) = True Then
            Exit Sub
        End If

        If (MyItem.Parent.ServerName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Parent.DatabaseName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Parent.CubeName.Trim.Length > 0) = False Then
            Exit Sub
        End If

        If (MyItem.Solution Is Nothing) = True Then
            Exit Sub
        End If

        Dim MySolution As Solution
        MySolution = MyItem.Solution

        Dim MyFileLocation As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        ' The suffix ".Px" is fixed, so every run for one parent uses one base name. For example,
        ' parent "Q1" gives "Q1.Px".
        Dim MyFileName1 As String = MyItem.Parent.ItemName & ".Px"

        Dim MyFullFileName As String = String.Empty

        If (FormMain.MainForm.CheckFolderExists(MyFileLocation) = True) Then
            MyFullFileName = FormMain.MainForm.CheckFileExists(MyFileLocation, MyFileName1)
        End If

        If MyFullFileName = "" Then
            Exit Sub
        End If

        If MyFileName1 = "" Then
            Exit Sub
        End If

        Dim MyCheck As Boolean = False
        Dim MyEditor As QueryEditor = Nothing
        Try

            Dim MyXmlDocument As New CubePlayerXmlDocument
            Dim MyDeclaration As Xml.XmlDeclaration
            Dim MyRoot, MyCommand As Xml.XmlElement
            Dim mySection As Xml.XmlCDataSection
            Dim objSw As StreamWriter
            MyDeclaration = MyXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            MyRoot = MyXmlDocument.CreateElement("QueryEditor")
            MyRoot.SetAttribute("name", MyFileName1)
            MyRoot.SetAttribute("description", "")
            MyXmlDocument.AppendChild(MyRoot)
            MyXmlDocument.InsertBefore(MyDeclaration, MyRoot)
            MyCommand = MyXmlDocument.CreateElement("Server")
            MyCommand.SetAttribute("name", MyItem.Parent.ServerName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("Database")
            MyCommand.SetAttribute("name", MyItem.Parent.DatabaseName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("Cube")
            MyCommand.SetAttribute("name", MyItem.Parent.CubeName)
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryCommand")
            MyRoot.AppendChild(MyCommand)
            ' The command is the parent's parameterised MDX rather than the plain query text.
            mySection = MyXmlDocument.CreateCDataSection(MyItem.Parent.ParemeterisedMdxCommand)
            MyCommand.AppendChild(mySection)
            MyCommand = MyXmlDocument.CreateElement("QueryInternalQueries")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryParameters")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryLayouts")
            MyRoot.AppendChild(MyCommand)
            MyCommand = MyXmlDocument.CreateElement("QueryProperties")
            MyRoot.AppendChild(MyCommand)
            objSw = New StreamWriter(MyFullFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                MyXmlDocument.Save(objSw)
            Finally
                If Not (objSw Is Nothing) Then
                    objSw.Close()
                End If
            End Try

            MyEditor = New QueryEditor(MySolution, MyFullFileName)

            If (MyEditor.IsValidDocument = True) Then
                Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                If MySolution.RegisterEditorQuery(MyEditor, MyError) = True Then
                    ' The parent editor's content is pasted into the new editor once it is
                    ' registered with the solution.
                    MyEditor.Paste(MyItem.Parent, False, Nothing)
                    MyCheck = True
                Else
                    MyCheck = False
                End If
            Else
                MyCheck = False
            End If

        Catch MyException As Exception
            ' MyCheck stays False after any exception here, so no tree node is added and nothing
            ' runs.
            MessageBox.Show(MyException.Message)
        End Try

        If Not (MyCheck = True) Then
            Exit Sub
        End If

        If (MyEditor Is Nothing) Then
            Exit Sub
        End If


        Try
            ' FindNode is cleared before each search so that Nothing afterwards means the node was
            ' not found.
            Me.FindNode = Nothing
            Me.FindTreeNode(MyEditor.Solution.QueryEditors.ObjectID, Nothing, True)
            If Me.FindNode Is Nothing Then
                Exit Sub
            End If
            Me.FindNode.EnsureVisible()
            Me.AddQueryEditorItem(MyEditor, Me.FindNode)
            Me.FindNode = Nothing
            Me.FindTreeNode(MyEditor.ObjectID, Nothing, True)
            If Me.FindNode Is Nothing Then
                Exit Sub
            End If
            Me.FindNode.EnsureVisible()
            ' The dynamic-document flag from the caller is passed on to ExecuteItem; the other two
            ' Execute routines pass False.
            Me.ExecuteItem(MyEditor, Me.FindNode, False, MyDynamicDocument)
        Catch MyException As Exception

        End Try


    End Sub

End Class
End Namespace
