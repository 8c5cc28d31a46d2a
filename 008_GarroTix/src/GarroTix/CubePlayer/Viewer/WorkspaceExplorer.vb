' Brings queries into the workspace explorer tree from several sources: a designer or editor file
' on disk, a solution of another project, a single designer, a static report panel or a history
' entry. Each one is wrapped in a new solution of the workspace project. Most loaders follow the
' same order: get a solution name, create its folder under Project.ItemLocation with Designers,
' Editors and Documents subfolders, register the solution, copy or create the query file, register
' the query, and add the solution to the tree. The query's node is then found through FindTreeNode
' and the shared mvarFindNode field. The object in that node's Tag is what gets viewed, executed
' or returned. If the folder already exists or a registration fails, these loaders stop before
' anything reaches the tree.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO

Imports System.ComponentModel

Imports System.Data.OleDb
Imports Microsoft.Win32

Imports System.Runtime.InteropServices

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class WorkspaceExplorer
    Inherits ObjectExplorer

    ''' <summary>
    ''' Workspace project that every new solution here is registered with; its ItemLocation is the
    ''' root for the solution folders. It stays Nothing until InitailiseControlState sets it, and
    ''' every loader reads it through the Project property.
    ''' </summary>
    Private mvarProject As Project

    ''' <summary>
    ''' The workspace project this explorer shows; the workspace panel hands it in.
    ''' </summary>
    Friend Overrides Sub InitailiseControlState(ByRef MyProject As Project)
        mvarProject = MyProject
        ' The tree's pictures and its popup menu, as the project explorer sets them up, and the
        ' workspace project's node, so its menu can create the first solution.
        Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16
        Me.PreparePopupMenu()
        ' Clearing first means that calling this again with another project leaves only that
        ' project's node in the tree.
        Me.TreeViewControl.Nodes.Clear()
        If mvarProject IsNot Nothing Then AddProject(mvarProject)
    End Sub

    Friend ReadOnly Property Project() As Project
        Get
            Return mvarProject
        End Get
    End Property

#Region "Load documents in Workspace"

    ''' <summary>
    ''' Copies a designer file into a new workspace solution and returns the tree's designer object
    ''' for it. It returns Nothing when the file is missing, has another extension, the solution
    ''' folder already exists, a registration fails or no node is found.
    ''' </summary>
    Friend Function GetDesignerfromLRF(ByVal MyFileName As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner

        If Not System.IO.File.Exists(MyFileName) Then Return Nothing

        'create solution
        Dim LRFItemFileInfo As FileInfo = New FileInfo(MyFileName)
        Dim solutionName As String = String.Empty
        Dim MyProjectDirectory As DirectoryInfo
        Dim MyDesignerDirectory As DirectoryInfo
        Dim MyDocumentDirectory As DirectoryInfo
        Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase
        Dim MyFileNameCopy As String = ""
        Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
        Dim QueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner

        ' The comparison is case-sensitive, so a file ending in ".DESIGNER-CFG" is refused here
        ' even though AddExistingItem accepts it.
        If LRFItemFileInfo.Extension <> ".designer-cfg" Then Return Nothing

        ' The new solution's folder is named after this value, so it decides where every copied
        ' file lands.
        solutionName = Me.GetSolutionName(1, 100000)

        MySolution = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution(Project)

        'creates the directory for the report in the project
        Dim MyItemLocation As String = Project.ItemLocation & "\" & solutionName

        Dim MyReportDirectory As DirectoryInfo = New DirectoryInfo(MyItemLocation)
        ' The whole load happens only when the solution folder is new; an existing folder makes
        ' the method fall through to the final Return Nothing without registering anything.
        If Not MyReportDirectory.Exists Then

            'creates solution
            MyReportDirectory.Create()
            'crate Designers directory
            MyProjectDirectory = MyReportDirectory.CreateSubdirectory("Designers")
            'crate Editors directory
            MyDesignerDirectory = MyReportDirectory.CreateSubdirectory("Editors")
            'crate Data directory
            MyDocumentDirectory = MyReportDirectory.CreateSubdirectory("Documents")

            'register the solutions
            MySolution.ItemName = solutionName
            ' Descriptive and connection fields start empty at registration; they are filled from
            ' the copied designer once it proves to be a valid document.
            MySolution.ItemDescription = ""
            MySolution.DisplayName = ""
            MySolution.ServerName = ""
            MySolution.DatabaseName = ""
            MySolution.CubeName = ""

            MyErrorInfo = Nothing
            If Project.RegisterSolution(MySolution, MyErrorInfo) = True Then

                'add new query in panel
                'get the report name from file name
                Dim reportName As String = LRFItemFileInfo.Name
                ' For "C:\Data\Sales.designer-cfg", Name is already "Sales.designer-cfg", so
                ' neither this nor the slash removal changes it; removing the extension then gives
                ' "Sales".
                reportName = Replace(reportName, LRFItemFileInfo.DirectoryName, "")

                'remove symbols
                reportName = Replace(reportName, "\", "")
                reportName = Replace(reportName, "/", "")

                'remove the extension
                reportName = Replace(reportName, LRFItemFileInfo.Extension, "")

                ' MyFileNameCopy is still empty at this point; the real target path inside the
                ' Designers folder is built on the next line.
                If Not System.IO.File.Exists(MyFileNameCopy) Then

                    If LRFItemFileInfo.Extension = ".designer-cfg" Then MyFileNameCopy = MyProjectDirectory.FullName & "\" & reportName & ".designer-cfg"

                    ' Copy is called without overwrite, so it throws if a file with that name is
                    ' already in the Designers folder.
                    System.IO.File.Copy(MyFileName, MyFileNameCopy)

                    'create query
                    QueryDesigner = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(MySolution, MyFileNameCopy)

                    ' The designer is built on the copy, not on the original file, so later edits
                    ' stay inside the workspace solution.
                    If QueryDesigner.IsValidDocument = True Then
                        ' The display name joins solution and designer names with a dot, so
                        ' solution "Alpha" and designer "Sales" give "Alpha.Sales".
                        MySolution.DisplayName = QueryDesigner.Solution.ItemName & "." & QueryDesigner.ItemName
                        MySolution.ServerName = QueryDesigner.ServerName
                        MySolution.DatabaseName = QueryDesigner.DatabaseName
                        MySolution.CubeName = QueryDesigner.CubeName

                        If MySolution.RegisterDesignerQuery(QueryDesigner, MyErrorInfo) = True Then
                            'add solution to workspace explorer!
                            AddSolution(MySolution, False, False)

                            ' The field is cleared before the search, so a node left over from an
                            ' earlier search can't be mistaken for this designer's node.
                            mvarFindNode = Nothing
                            Me.FindTreeNode(QueryDesigner, TreeViewControl.Nodes, True)

                            If mvarFindNode Is Nothing Then Return Nothing

                            ' The Tag holds the object the tree keeps for this designer, and that
                            ' object is returned in place of the local instance.
                            Return mvarFindNode.Tag
                        End If
                    End If
                End If

            End If
        End If

        Return Nothing


    End Function

    ''' <summary>
    ''' Add > Existing Item...: the designer or query file the user picks joins the workspace.
    ''' </summary>
    Protected Overrides Sub OnMenuNewExistingItem(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only designer and editor files are offered, matching the two extensions that
        ' AddExistingItem accepts.
        Dim MyDialog As New OpenFileDialog()
        MyDialog.Filter = "CubePlayer Designer, Query (.designer-cfg, .editor-cfg)|*.designer-cfg;*.editor-cfg"
        MyDialog.Multiselect = False
        ' The dialog opens in the configured designers folder only when that folder exists;
        ' otherwise the dialog's own default applies.
        If Directory.Exists(FormMain.MainForm.CPConfiguration.DesignersDirectory) Then MyDialog.InitialDirectory = FormMain.MainForm.CPConfiguration.DesignersDirectory
        ' A cancelled dialog adds nothing, and the dialog is disposed either way.
        If MyDialog.ShowDialog(Me) = DialogResult.OK Then AddExistingItem(MyDialog.FileName)
        MyDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Adds an existing file from the file system to the Workspace Explorer.
    ''' </summary>
    Friend Sub AddExistingItem(ByVal MyFileName As String)

        ' A missing file gets a warning with its path. An unsupported extension is ignored without
        ' any message.
        If Not System.IO.File.Exists(MyFileName) Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_FILE_NOT_FOUND & vbNewLine & MyFileName, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'create solution
        Dim LRFItemFileInfo As System.IO.FileInfo = New System.IO.FileInfo(MyFileName)
        Dim solutionName As String = String.Empty
        Dim MyProjectDirectory As DirectoryInfo
        Dim MyEditorDirectory As DirectoryInfo
        Dim MyDocumentDirectory As DirectoryInfo
        Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase
        Dim MyFileNameCopy As String = ""
        Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
        Dim MyQueryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
        Dim MyQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
        Dim FileExtension As String

        ' The extension is lowercased, so ".Editor-CFG" is handled like ".editor-cfg".
        FileExtension = LRFItemFileInfo.Extension().ToLower

        Select Case FileExtension
            Case ".editor-cfg"

            Case ".designer-cfg"

            Case Else
                'not a playable file
                Exit Sub
        End Select

        ' Name and folder handling are the same as in GetDesignerfromLRF: an already existing
        ' solution folder skips the whole load.
        solutionName = Me.GetSolutionName(1, 100000)

        MySolution = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution(Project)

        'creates the directory for the report in the project
        Dim MyItemLocation As String = Project.ItemLocation & "\" & solutionName

        Dim MyReportDirectory As DirectoryInfo = New DirectoryInfo(MyItemLocation)
        If Not MyReportDirectory.Exists Then

            'creates solution
            MyReportDirectory.Create()
            'crate Designers directory
            MyProjectDirectory = MyReportDirectory.CreateSubdirectory("Designers")
            'crate Editors directory
            MyEditorDirectory = MyReportDirectory.CreateSubdirectory("Editors")
            'crate Data directory
            MyDocumentDirectory = MyReportDirectory.CreateSubdirectory("Documents")

            'register the solutions
            MySolution.ItemName = solutionName
            MySolution.ItemDescription = ""
            MySolution.DisplayName = ""
            MySolution.ServerName = ""
            MySolution.DatabaseName = ""
            MySolution.CubeName = ""

            MyErrorInfo = Nothing
            If Project.RegisterSolution(MySolution, MyErrorInfo) = True Then

                'add new query in panel
                'get the report name from file name
                Dim reportName As String = LRFItemFileInfo.Name
                ' As in GetDesignerfromLRF, "Report.editor-cfg" becomes "Report". Replace removes
                ' every occurrence of the extension text, not just the trailing one.
                reportName = Replace(reportName, LRFItemFileInfo.DirectoryName, "")

                'remove symbols
                reportName = Replace(reportName, "\", "")
                reportName = Replace(reportName, "/", "")

                'remove the extension
                reportName = Replace(reportName, LRFItemFileInfo.Extension, "")

                If Not System.IO.File.Exists(MyFileNameCopy) Then

                    ' Editor copies go to the Editors folder and designer copies to Designers,
                    ' each keeping its original extension.
                    Select Case LRFItemFileInfo.Extension.ToLower
                        Case ".editor-cfg"
                            MyFileNameCopy = MyEditorDirectory.FullName & "\" & reportName & ".editor-cfg"
                        Case ".designer-cfg"
                            MyFileNameCopy = MyProjectDirectory.FullName & "\" & reportName & ".designer-cfg"
                    End Select

                    ' No overwrite is requested, so an existing file of the same name in the
                    ' target folder makes this call throw.
                    System.IO.File.Copy(MyFileName, MyFileNameCopy)

                    Select Case LRFItemFileInfo.Extension.ToLower
                        Case ".editor-cfg"
                            'create query
                            MyQueryEditor = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor(MySolution, MyFileNameCopy)

                            If MyQueryEditor.IsValidDocument = True Then
                                MySolution.DisplayName = MyQueryEditor.Solution.ItemName & "." & MyQueryEditor.ItemName
                                MySolution.ServerName = MyQueryEditor.ServerName
                                MySolution.DatabaseName = MyQueryEditor.DatabaseName
                                MySolution.CubeName = MyQueryEditor.CubeName
                                ' Connection properties are saved after they are copied from the
                                ' editor and before the editor is registered.
                                MySolution.SaveConntectionProperties()

                                If MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo) = True Then
                                    'add solution to workspace explorer!
                                    AddSolution(MySolution, False, False)

                                    mvarFindNode = Nothing
                                    Me.FindTreeNode(MyQueryEditor, TreeViewControl.Nodes, True)

                                    If mvarFindNode Is Nothing Then Exit Sub

                                    ' From here on, the tree's own editor object is used, so
                                    ' execution acts on the instance that the node holds.
                                    MyQueryEditor = mvarFindNode.Tag

                                    ' The third ExecuteItem argument is True exactly when the
                                    ' editor has query parameters; everything else is passed the
                                    ' same in both calls.
                                    If MyQueryEditor.QueryParameters.Count > 0 Then
                                        Me.ExecuteItem(MyQueryEditor, mvarFindNode, True, False)
                                    Else
                                        Me.ExecuteItem(MyQueryEditor, mvarFindNode, False, False)
                                    End If

                                End If
                            End If

                        Case ".designer-cfg"
                            'create query
                            MyQueryDesigner = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(MySolution, MyFileNameCopy)

                            If MyQueryDesigner.IsValidDocument = True Then
                                MySolution.DisplayName = MyQueryDesigner.Solution.ItemName & "." & MyQueryDesigner.ItemName
                                MySolution.ServerName = MyQueryDesigner.ServerName
                                MySolution.DatabaseName = MyQueryDesigner.DatabaseName
                                MySolution.CubeName = MyQueryDesigner.CubeName

                                'Adaugat 20091014
                                MyQueryDesigner.ItemOriginalName = MyQueryDesigner.ItemName
                                ' Before registration, the designer records the name, folder and
                                ' full path of the file the user picked, so that source stays
                                ' known after the copy.
                                MyQueryDesigner.ItemOriginalLocation = LRFItemFileInfo.Directory.FullName
                                MyQueryDesigner.ItemOriginalFile = LRFItemFileInfo.FullName

                                MySolution.SaveConntectionProperties()

                                If MySolution.RegisterDesignerQuery(MyQueryDesigner, MyErrorInfo) = True Then
                                    'add solution to workspace explorer!
                                    AddSolution(MySolution, False, False)

                                    mvarFindNode = Nothing
                                    Me.FindTreeNode(MyQueryDesigner, TreeViewControl.Nodes, True)

                                    If mvarFindNode Is Nothing Then Exit Sub

                                    MyQueryDesigner = mvarFindNode.Tag

                                    ' A designer is opened with ViewItem instead of being executed
                                    ' as an editor is.
                                    Me.ViewItem(MyQueryDesigner, mvarFindNode)


                                End If
                            End If
                    End Select

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads every solution of another project into the workspace one by one, passing
    ''' MyCreateDesigner and nothing to run. A Nothing project, a Nothing Solutions collection or an
    ''' empty one does nothing.
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project, Optional ByVal MyCreateDesigner As Boolean = True)

        If MyItem Is Nothing Then Exit Sub
        If MyItem.Solutions Is Nothing Then Exit Sub
        If MyItem.Solutions.Count <= 0 Then Exit Sub

        For Each MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution In MyItem.Solutions
            Me.LoadItemInWorkspace(MySolution, MyCreateDesigner, False, False, False)
        Next
    End Sub

    ''' <summary>
    ''' Copies a solution into the workspace unless its ObjectID is already in the tree. It can then
    ''' run the copy's query editors.
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, Optional ByVal MyCreateDesigner As Boolean = True, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyRunParameter As Boolean = False, Optional ByVal MyCheckEditorInclude As Boolean = False)

        Dim mySqlQueriesList As New ArrayList

        'get the OLAP explorer node
        mvarFindNode = Nothing
        ' The search is by ObjectID, so a solution that is already shown is not cloned a second
        ' time; in that case the method does nothing.
        Me.FindTreeNode(MyItem.ObjectID, TreeViewControl.Nodes, True)

        If mvarFindNode Is Nothing Then

            Dim MyQueryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
            Dim SolutionName As String = Me.GetSolutionName(1, 100000)

            ' Clone makes the workspace copy under the new solution name. A Nothing result ends
            ' the method.
            MySolution = MyItem.Clone(Project, MyItem, SolutionName, "", False)

            If Not MySolution Is Nothing Then
                ' The copy is shown under the source solution's item name, not under the generated
                ' solution name.
                MySolution.DisplayName = MyItem.ItemName

                'add in the workspace explorer!
                AddSolution(MySolution, MyCreateDesigner, MyCheckEditorInclude)

                If MyRunItem = True Then

                    Dim i As Integer
                    If MySolution.QueryEditors.Count > 0 Then
                        ' Editors are collected for running. With MyCheckEditorInclude, each
                        ' copied editor takes the Include flag of the same-named editor in the
                        ' source, and only editors with Include True are kept. With source editors
                        ' A (True) and B (False), only A is run; without the check, both are.
                        For i = 0 To MySolution.QueryEditors.Count - 1

                            If MyCheckEditorInclude = True Then
                                If Not MyItem Is Nothing Then
                                    If Not MyItem.QueryEditors Is Nothing Then
                                        If MyItem.QueryEditors.Count > 0 Then
                                            ' The lookup is by ItemName; a copied editor with no
                                            ' matching source editor keeps its own Include value.
                                            If Not MyItem.QueryEditors.Item(MySolution.QueryEditors(i).ItemName) Is Nothing Then
                                                MySolution.QueryEditors(i).Include = MyItem.QueryEditors.Item(MySolution.QueryEditors(i).ItemName).Include
                                            End If
                                        End If
                                    End If
                                End If

                                If MySolution.QueryEditors(i).Include = True Then
                                    mySqlQueriesList.Add(MySolution.QueryEditors(i))
                                End If

                            Else
                                mySqlQueriesList.Add(MySolution.QueryEditors(i))
                            End If

                        Next

                        ' If no editor qualifies, nothing runs.
                        If mySqlQueriesList.Count = 0 Then Exit Sub

                        Dim myEnumerator As IEnumerator
                        myEnumerator = mySqlQueriesList.GetEnumerator

                        While myEnumerator.MoveNext
                            ' The type must match QueryEditor exactly, so objects of any other
                            ' type in the list are passed over.
                            If myEnumerator.Current.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor) Then
                                MyQueryEditor = myEnumerator.Current

                                If Not MyQueryEditor Is Nothing Then
                                    mvarFindNode = Nothing
                                    Me.FindTreeNode(MyQueryEditor, Nothing, True)
                                    If Not mvarFindNode Is Nothing Then

                                        ' The node is scrolled into view before execution.
                                        mvarFindNode.EnsureVisible()

                                        ' Parameters are requested through ExecuteWithParameters
                                        ' only when MyRunParameter is set and the editor actually
                                        ' has parameters; otherwise it runs directly.
                                        If MyRunParameter Then
                                            If MyQueryEditor.QueryParameters.Count > 0 Then
                                                Me.ExecuteWithParameters(MyQueryEditor, False, Nothing)
                                            Else
                                                Me.ExecuteItem(MyQueryEditor, mvarFindNode, False, False)
                                            End If
                                        Else
                                            Me.ExecuteItem(MyQueryEditor, mvarFindNode, False, False)
                                        End If

                                    End If
                                End If

                            End If

                        End While

                    End If

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Wraps one designer in a new workspace solution. The solution's description, display name and
    ''' connection come from the designer, and the designer file is copied into the solution's
    ''' Designers folder. With MyRunItem, the copy is opened.
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, Optional ByVal MyRunItem As Boolean = False)

        Dim solutionName As String = Me.GetSolutionName(1, 100000)
        Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution =
         New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution(Project)


        'creates the directory for the report in the project
        Dim MyItemLocation As String = Project.ItemLocation & "\" & solutionName

        Dim MyReportDirectory As DirectoryInfo = New DirectoryInfo(MyItemLocation)
        ' When the solution folder already exists, the method does nothing.
        If MyReportDirectory.Exists = False Then

            'creates solution
            MyReportDirectory.Create()
            'crate Designers directory
            Dim MyProjectDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Designers")
            'crate Editors directory
            Dim MyEditorDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Editors")
            'crate Documents directory
            Dim MyDocumentDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Documents")

            'register the solutions
            MySolution.ItemName = solutionName
            MySolution.ItemDescription = MyItem.ItemDescription
            MySolution.DisplayName = MyItem.Solution.ItemName & "." & MyItem.ItemName
            MySolution.ServerName = MyItem.ServerName
            MySolution.DatabaseName = MyItem.DatabaseName
            MySolution.CubeName = MyItem.CubeName

            'add new query in panel
            Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing
            If Project.RegisterSolution(MySolution, MyErrorInfo) = True Then

                Dim myFileDuplicate As String
                ' The copy is named after the designer's ItemName, for example
                ' "Sales.designer-cfg" for a designer named "Sales".
                myFileDuplicate = MyProjectDirectory.FullName & "\" & MyItem.ItemName & ".designer-cfg"

                ' An existing copy of that name ends the method without adding a designer, so an
                ' existing file is never overwritten.
                If System.IO.File.Exists(myFileDuplicate) = False Then

                    System.IO.File.Copy(MyItem.ItemFile, myFileDuplicate)

                    Dim QueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(MySolution, myFileDuplicate)

                    ' An invalid copied document leaves the registered solution without a designer
                    ' and out of the tree.
                    If QueryDesigner.IsValidDocument = True Then

                        If MySolution.RegisterDesignerQuery(QueryDesigner, MyErrorInfo) Then
                            'add solution to workspace explorer!
                            AddSolution(MySolution, False, False)

                            mvarFindNode = Nothing
                            Me.FindTreeNode(QueryDesigner, TreeViewControl.Nodes, True)
                            If mvarFindNode Is Nothing Then Exit Sub

                            ' The tree's designer object replaces the local one before ViewItem
                            ' opens it.
                            QueryDesigner = mvarFindNode.Tag
                            If MyRunItem = True Then
                                Me.ViewItem(QueryDesigner, mvarFindNode)
                            End If
                        End If
                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a new query editor from a static report panel, inside a fresh workspace solution,
    ''' and returns the editor held by the tree node. Any failed step returns Nothing.
    ''' </summary>
    Friend Overrides Function LoadItemInWorkspace(ByVal MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyCheckName As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor

        Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase

        Dim solutionName As String = Me.GetSolutionName(1, 100000)
        Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = _
         New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution(Project)
        Dim MyReportDirectory As DirectoryInfo

        Dim MyItemLocation As String = Project.ItemLocation & "\" & solutionName

        MyReportDirectory = New DirectoryInfo(MyItemLocation)
        ' An existing solution folder means no editor is created and the method returns Nothing.
        If MyReportDirectory.Exists = False Then

            'creates solution
            MyReportDirectory.Create()
            'crate Designers directory
            Dim MyProjectDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Designers")
            'crate Editors directory
            Dim MyEditorDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Editors")
            'crate Documents directory
            Dim MyDocumentDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Documents")

            'register the solutions
            MySolution.ItemName = solutionName
            MySolution.ItemDescription = MyItem.ItemDescription
            MySolution.DisplayName = MyItem.ItemName
            MySolution.ServerName = MyItem.ServerName
            MySolution.DatabaseName = MyItem.DatabaseName
            MySolution.CubeName = MyItem.CubeName

            MyErrorInfo = Nothing
            If Project.RegisterSolution(MySolution, MyErrorInfo) = True Then

                If MySolution Is Nothing Then Return Nothing

                'add new query in panel
                Dim MyQueryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor = Nothing
                Dim reportName As String

                ' "Query" is the fallback editor name. The panel's name replaces it only when
                ' CheckItemName accepts that name.
                reportName = "Query"

                If Not MyItem Is Nothing AndAlso CheckItemName(MyItem.ItemName, False) Then reportName = MyItem.ItemName

                'check the new report name
                If MyCheckName Then FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.SetItemName(reportName)

                'copy the  default file to the query editors directory
                If HelperClass.CreateQueryFile(MySolution.QueryEditors, MyQueryEditor, MyErrorInfo, reportName, "") = True Then
                    If MyQueryEditor Is Nothing Then
                        Return Nothing
                    Else
                        ' The panel is pasted into the new editor before the editor is registered,
                        ' so the registered editor already carries the panel's content.
                        MyQueryEditor.Paste(MyItem)
                    End If


                    If MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo) = True Then
                        'add solution to workspace explorer!
                        AddSolution(MySolution, False, False)

                        mvarFindNode = Nothing
                        Me.FindTreeNode(MyQueryEditor, TreeViewControl.Nodes, True)
                        If mvarFindNode Is Nothing Then Return Nothing
                        MyQueryEditor = mvarFindNode.Tag

                        ' Running is optional; the editor is returned whether or not it was
                        ' executed.
                        If MyRunItem = True Then Me.ExecuteItem(MyQueryEditor, mvarFindNode, False, False)

                        Return MyQueryEditor
                    End If

                End If


            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Turns a history entry into a new query editor in a fresh workspace solution. The editor is
    ''' named after the entry and carries its MDX command; with MyRunItem, it is executed.
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As CPHistory, Optional ByVal MyRunItem As Boolean = False)

        Dim MyQueryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
        Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase

        Dim solutionName As String = Me.GetSolutionName(1, 100000)
        Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution(Project)
        Dim MyReportDirectory As DirectoryInfo

        Dim MyItemLocation As String = Project.ItemLocation & "\" & solutionName

        MyReportDirectory = New DirectoryInfo(MyItemLocation)
        If Not MyReportDirectory.Exists Then

            'creates solution
            MyReportDirectory.Create()
            'crate Designers directory
            Dim MyProjectDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Designers")
            'crate Editors directory
            Dim MyEditorDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Editors")
            'crate Documents directory
            Dim MyDocumentDirectory As DirectoryInfo = MyReportDirectory.CreateSubdirectory("Documents")

            'register the solutions
            MySolution.ItemName = solutionName
            ' The friendly name becomes the display name, and the entry's connection fields become
            ' the solution's connection.
            MySolution.DisplayName = MyItem.FriendlyName
            MySolution.ServerName = MyItem.ServerName
            MySolution.DatabaseName = MyItem.DatabaseName
            MySolution.CubeName = MyItem.CubeName

            MyErrorInfo = Nothing
            If Project.RegisterSolution(MySolution, MyErrorInfo) = True Then

                If MySolution Is Nothing Then Exit Sub

                MyQueryEditor = Nothing
                'copy the  default file to the query editors directory
                If HelperClass.CreateQueryFile(MySolution.QueryEditors, MyQueryEditor, MyErrorInfo, MyItem.ItemName, "") = True Then

                    If MyQueryEditor Is Nothing Then Exit Sub
                    ' The command is set before registration, so the registered editor already
                    ' holds the history entry's MDX.
                    MyQueryEditor.MdxCommand = MyItem.MdxCommand

                    If MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo) = True Then
                        'add solution to workspace explorer!
                        AddSolution(MySolution, False, False)

                        mvarFindNode = Nothing
                        Me.FindTreeNode(MyQueryEditor, TreeViewControl.Nodes, True)
                        If mvarFindNode Is Nothing Then Exit Sub
                        ' Execution uses the tree's editor object, as the other loaders do.
                        MyQueryEditor = mvarFindNode.Tag

                        If MyRunItem = True Then Me.ExecuteItem(MyQueryEditor, mvarFindNode, False, False)

                    End If

                End If
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
