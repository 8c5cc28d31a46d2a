' Manages one project stored as a .project-cfg XML file and keeps its Solution registrations in
' step with that file. The constructors either take the file path directly, build it from a name
' and location, or take both from a client XML element; each path then runs InitialiseDocument,
' which loads the file and finds or creates its Solutions element. The Solutions property fills
' the in-memory collection from that element the first time it is read while the collection is
' empty. RegisterSolution, UnRegisterSolution and RenameSolution each edit the loaded XML, save
' the file at once, and only then update the collection, so file and collection stay aligned.
' Clone copies the solutions of another project into this one and copies loaded dashboards into
' the last cloned solution.
Option Explicit On
Option Strict Off

Imports System.Collections
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Public Class Project
    Inherits BaseObject

    Private mvarClient As Client
    ''' <summary>
    ''' The loaded project file; every edit made through this class is saved back to mvarItemFile
    ''' right after the change.
    ''' </summary>
    Private mvarProjectDocument As Garrotix.Orion.Core.CubePlayerXmlDocument
    ''' <summary>
    ''' Kept only when the element passes ValidateProjectElement, and only read back through
    ''' ClientSolutionElement.
    ''' </summary>
    Private mvarClientProjectElement As System.Xml.XmlElement
    ''' <summary>
    ''' The first Project element of the file, set only after InitialiseDocument's checks pass; it
    ''' stays Nothing for a file that fails them.
    ''' </summary>
    Private mvarProjectElement As System.Xml.XmlElement
    ''' <summary>
    ''' Holds one Solution element per registered solution; created and saved when the project
    ''' element has no children at all.
    ''' </summary>
    Private mvarSolutionsElement As System.Xml.XmlElement
    Private mvarIsTempProject As Boolean
    Private mvarIsDynamicProject As Boolean

    ''' <summary>
    ''' Filled by the Solutions property and kept aligned with mvarSolutionsElement by the register
    ''' and unregister methods.
    ''' </summary>
    Private mvarSolutions As Solutions

#Region " CONSTRUCTOR "
    ''' <summary>
    ''' Base constructor: sets the object type and an empty collection but loads no file; every
    ''' other overload chains here first.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client)
        mvarObjectType = ObjectTypeEnum.Project
        mvarClient = MyClient
        mvarIsTempProject = False
        mvarIsDynamicProject = False
        mvarSolutions = New Solutions(Me)
    End Sub
    Public Sub New(ByRef MyClient As Client, ByVal MyProjectFile As String)
        Me.New(MyClient)
        mvarItemFile = MyProjectFile
        InitialiseDocument()
    End Sub
    Public Sub New(ByRef MyClient As Client, ByVal MyProjectName As String, ByVal MyProjectLocation As String)
        Me.New(MyClient)
        mvarItemName = MyProjectName
        mvarItemLocation = MyProjectLocation
        ' For example, name Sales and location C:\Work give C:\Work\Sales.project-cfg.
        mvarItemFile = MyProjectLocation + "\" + MyProjectName + ".project-cfg"
        InitialiseDocument()
    End Sub
    Public Sub New(ByRef MyClient As Client, ByVal MyClientProjectElement As System.Xml.XmlElement)
        Me.New(MyClient)
        ' ValidateProjectElement also sets the name, location and file path, so InitialiseDocument
        ' then loads location\name.project-cfg from disk rather than reading the passed element.
        If ValidateProjectElement(MyClientProjectElement) = True Then
            mvarClientProjectElement = MyClientProjectElement
            InitialiseDocument()
        End If
        ' Reading the property here makes the solutions load from the file during construction.
        Dim MySolutions = Me.Solutions
    End Sub

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Loads only while the collection is empty, so once any solution is present, later reads
    ''' return the same collection without rereading the XML. A child is taken only when it is named
    ''' Solution with name as its first attribute, and kept only when the Solution built from it
    ''' reports IsValidDocument; other children are skipped silently.
    ''' </summary>
    Public ReadOnly Property Solutions() As Solutions
        Get
            Dim MyEnumerator As System.Collections.IEnumerator
            Dim MyXMLNode As System.Xml.XmlNode
            Dim MySolution As Solution

            If mvarSolutions.Count = 0 Then
                If mvarSolutions Is Nothing Then
                    mvarSolutions = New Solutions(Me)
                End If

                If mvarSolutionsElement Is Nothing Then
                    Return mvarSolutions
                End If

                If mvarSolutionsElement.ChildNodes Is Nothing Then
                    Return mvarSolutions
                End If

                If mvarSolutionsElement.ChildNodes.Count <= 0 Then
                    Return mvarSolutions
                End If

                Try
                    MyEnumerator = mvarSolutionsElement.ChildNodes.GetEnumerator()

                    While MyEnumerator.MoveNext()
                        MyXMLNode = MyEnumerator.Current

                        If MyXMLNode.Name = "Solution" Then
                            If MyXMLNode.Attributes.Count > 0 Then
                                ' Attribute order matters: a Solution element whose name attribute
                                ' is not first is ignored.
                                If MyXMLNode.Attributes(0).Name = "name" Then
                                    MySolution = New Solution(Me, MyXMLNode)

                                    If MySolution.IsValidDocument = True Then
                                        mvarSolutions.Add(MySolution)
                                    End If
                                End If
                            End If
                        End If
                    End While

                Finally
                    ' Non-generic enumerators need not be disposable, so Dispose is called only
                    ' when the enumerator implements it.
                    If TypeOf MyEnumerator Is IDisposable Then
                        TryCast(MyEnumerator, IDisposable).Dispose()
                    End If
                End Try
            End If

            Return mvarSolutions
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            If mvarClient Is Nothing = False Then
                Return mvarClient

            Else
                Return Nothing

            End If
        End Get
    End Property

    Public Overrides Property ItemDescription() As String
        Get
            Return mvarItemDescription
        End Get
        Set(ByVal Value As String)

            ' Setting the description writes the description attribute and saves the whole file at
            ' once, so it depends on InitialiseDocument having loaded a valid project element.
            mvarItemDescription = Value

            'Save the data 
            mvarProjectElement.SetAttribute("description", mvarItemDescription)
            mvarProjectDocument.Save(mvarItemFile)

        End Set
    End Property

    Public ReadOnly Property SolutionsElement() As System.Xml.XmlElement
        Get
            Return mvarSolutionsElement
        End Get
    End Property

    Public Property IsTempProject() As Boolean
        Get
            Return mvarIsTempProject
        End Get
        Set(ByVal Value As Boolean)
            mvarIsTempProject = Value
        End Set
    End Property

    Public Property IsDynamicProject() As Boolean
        Get
            Return mvarIsDynamicProject
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDynamicProject = Value
        End Set
    End Property
#End Region

#Region " METHODS "

    ''' <summary>
    ''' Loads mvarItemFile and accepts it only if its first Project element has name then location
    ''' as its first two attributes, both non-blank. Any failed check returns early with
    ''' IsValidDocument still false, and any exception is swallowed the same way. On success the
    ''' project element is kept, the Solutions child is found or created, and mvarIsValidDocument is
    ''' set as the very last step.
    ''' </summary>
    Private Sub InitialiseDocument()
        Dim MyElement As Xml.XmlElement
        Dim MyEnumerator As System.Collections.IEnumerator
        Dim MyXMLNode As System.Xml.XmlNode
        Dim MyName As String
        Dim MyXMLNodeList As System.Xml.XmlNodeList

        Try
            'Obtain a object representation of the project file
            mvarProjectDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument()
            mvarProjectDocument.Load(mvarItemFile)

            'Check of the correct Project definition occurs 
            MyXMLNodeList = mvarProjectDocument.GetElementsByTagName("Project")
            ' A file with no Project element at all leaves the object unloaded and invalid.
            If MyXMLNodeList.Count <= 0 Then
                Return
            End If

            MyXMLNode = MyXMLNodeList.Item(0)

            If MyXMLNode.Name <> "Project" Then
                Return
            End If

            If MyXMLNode.Attributes.Count < 2 Then
                Return
            End If

            If MyXMLNode.Attributes(0).Name.Equals("name") = False Then
                Return
            End If

            If MyXMLNode.Attributes(1).Name.Equals("location") = False Then
                Return
            End If

            'Obtain the project details and check if the file was not just copied to a different location.
            mvarItemName = MyXMLNode.Attributes("name").Value
            mvarItemLocation = MyXMLNode.Attributes("location").Value

            ' If the stored location no longer exists, for example a file moved from C:\Old to
            ' D:\New, the folder of the file actually loaded, D:\New, is used instead.
            If Not System.IO.Directory.Exists(mvarItemLocation) Then
                mvarItemLocation = IO.Path.GetDirectoryName(mvarItemFile)
            End If


            If mvarItemName.Trim.Equals("") = True Then
                Return
            End If

            If mvarItemLocation.Trim.Equals("") = True Then
                Return
            End If

            ' The description is optional and is read only when it is exactly the third attribute.
            If MyXMLNode.Attributes.Count > 2 Then
                If MyXMLNode.Attributes(2).Name = "description" Then
                    mvarItemDescription = MyXMLNode.Attributes("description").Value
                End If

            End If

            mvarProjectElement = MyXMLNode

            ' The Solutions element is created only for a project element with no children, and
            ' the file is saved so the next load finds it.
            If mvarProjectElement.ChildNodes.Count <= 0 Then
                If mvarProjectDocument Is Nothing = False Then
                    mvarSolutionsElement = mvarProjectDocument.CreateElement("Solutions")
                    mvarProjectElement.AppendChild(mvarSolutionsElement)
                    mvarProjectDocument.Save(mvarItemFile)
                End If

            Else

                Try
                    MyEnumerator = mvarProjectElement.ChildNodes.GetEnumerator()

                    ' When several Solutions children exist the last one wins; when children exist
                    ' but none is named Solutions, mvarSolutionsElement stays Nothing and the
                    ' Solutions property returns an empty collection.
                    While MyEnumerator.MoveNext()
                        MyElement = MyEnumerator.Current
                        MyName = MyElement.Name

                        If MyName = "Solutions" Then
                            mvarSolutionsElement = MyElement
                        End If
                    End While

                Finally
                    If TypeOf MyEnumerator Is IDisposable Then
                        TryCast(MyEnumerator, IDisposable).Dispose()
                    End If
                End Try
            End If

            mvarIsValidDocument = True

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same name-then-location checks as InitialiseDocument to a passed element, but
    ''' assigns mvarItemName and mvarItemLocation as it goes, so a blank-value failure still leaves
    ''' them set.
    ''' </summary>
    Private Function ValidateProjectElement(ByVal MyNode As System.Xml.XmlElement) As Boolean
        If MyNode.Name <> "Project" Then
            Return False
        End If

        If MyNode.Attributes.Count < 2 Then
            Return False
        End If

        If MyNode.Attributes(0).Name.Equals("name") = False Then
            Return False
        End If

        If MyNode.Attributes(1).Name.Equals("location") = False Then
            Return False
        End If

        'Obtain the project details and check if the file was not just copied to a different location.
        mvarItemName = MyNode.Attributes("name").Value
        mvarItemLocation = MyNode.Attributes("location").Value

        If mvarItemName.Trim.Equals("") = True Then
            Return False
        End If

        If mvarItemLocation.Trim.Equals("") = True Then
            Return False
        End If

        ' The file path is derived only after both values pass, in the same
        ' location\name.project-cfg form as the name-and-location constructor.
        mvarItemFile = mvarItemLocation + "\" + mvarItemName + ".project-cfg"

        Return True
    End Function

    ''' <summary>
    ''' Matching is by ItemName only: when a solution of that name is already in the collection, the
    ''' call returns True without touching the file. Otherwise it builds a Solution element with
    ''' name and description, Server, datasourceinfo, Database and Cube children each carrying a
    ''' name attribute, plus empty Designers, Editors and Documents children, then appends, saves,
    ''' links and adds. Any exception returns False; MyErrorInfo is not set here.
    ''' </summary>
    Public Function RegisterSolution(ByVal MySolution As Solution, _
                                        ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        Dim MyEnumerator As System.Collections.IEnumerator
        Dim MySolutionItem As Solution
        Dim MyElement As System.Xml.XmlElement
        Dim MyChildNnode As System.Xml.XmlElement

        If mvarSolutions Is Nothing = False Then
            ' Read through the property, which loads the file's solutions while none are loaded, so
            ' they are loaded before the new element is added; MySolution then joins them below
            ' (through the property, an empty list took the file's copy in its place).
            If Me.Solutions.Count > 0 Then

                Try
                    MyEnumerator = mvarSolutions.GetEnumerator()

                    While MyEnumerator.MoveNext()
                        MySolutionItem = MyEnumerator.Current

                        ' Name comparison is case-sensitive, so Sales and sales are registered as
                        ' two solutions.
                        If MySolutionItem.ItemName = MySolution.ItemName Then
                            Return True
                        End If
                    End While

                Finally
                    If TypeOf MyEnumerator Is IDisposable Then
                        TryCast(MyEnumerator, IDisposable).Dispose()
                    End If
                End Try
            End If
        End If

        Try

            MyElement = mvarProjectDocument.CreateElement("Solution")
            MyElement.SetAttribute("name", MySolution.ItemName)
            MyElement.SetAttribute("description", MySolution.ItemDescription)

            ' Server 

            MyChildNnode = ProjectDocument.CreateElement("Server")
            MyChildNnode.SetAttribute("name", MySolution.ServerName)
            MyElement.AppendChild(MyChildNnode)

            MyChildNnode = ProjectDocument.CreateElement("datasourceinfo")
            MyChildNnode.SetAttribute("name", MySolution.DataSourceInfo)
            MyElement.AppendChild(MyChildNnode)

            ' database 

            MyChildNnode = ProjectDocument.CreateElement("Database")
            MyChildNnode.SetAttribute("name", MySolution.DatabaseName)
            MyElement.AppendChild(MyChildNnode)

            ' cube 

            MyChildNnode = ProjectDocument.CreateElement("Cube")
            MyChildNnode.SetAttribute("name", MySolution.CubeName)
            MyElement.AppendChild(MyChildNnode)

            ' Designers

            MyChildNnode = mvarProjectDocument.CreateElement("Designers")
            MyElement.AppendChild(MyChildNnode)

            ' Editors

            MyChildNnode = mvarProjectDocument.CreateElement("Editors")
            MyElement.AppendChild(MyChildNnode)

            ' Documents

            MyChildNnode = mvarProjectDocument.CreateElement("Documents")
            MyElement.AppendChild(MyChildNnode)


            ' The file is saved before the collection changes, so if Save throws, the collection
            ' does not gain the solution and False is returned.
            mvarSolutionsElement.AppendChild(MyElement)
            mvarProjectDocument.Save(mvarItemFile)

            ' Linking the new element lets UnRegisterSolution and RenameSolution later edit this
            ' exact node.
            MySolution.SolutionElement = MyElement

            mvarSolutions.Add(MySolution)

            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns False when the passed solution has no element or the collection is empty. The match
    ''' is by ItemName, and the element removed belongs to the collection's matching item, not to
    ''' the passed object. When no item matches, the function ends without an explicit return, which
    ''' yields the Boolean default, False.
    ''' </summary>
    Public Function UnRegisterSolution(ByVal MySolution As Solution, _
                                        ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        Dim MyEnumerator As System.Collections.IEnumerator
        Dim MyFound As Boolean
        Dim MySolutionItem As Solution

        If MySolution.SolutionElement Is Nothing Then
            Return False
        End If

        If mvarSolutions Is Nothing Then
            Return False
        End If

        If mvarSolutions.Count <= 0 Then
            Return False
        End If

        'Determine if the solution is already registered in the project file.
        MyFound = False
        MySolutionItem = Nothing

        Try
            MyEnumerator = mvarSolutions.GetEnumerator()

            While MyEnumerator.MoveNext()
                MySolutionItem = MyEnumerator.Current

                If MySolutionItem.ItemName = MySolution.ItemName Then
                    MyFound = True
                    Exit While
                End If
            End While
        Finally
            If TypeOf MyEnumerator Is IDisposable Then
                TryCast(MyEnumerator, IDisposable).Dispose()
            End If
        End Try

        Try

            'Remove the solution from the project file.

            If MyFound = True Then
                mvarSolutionsElement.RemoveChild(MySolutionItem.SolutionElement)
                ' File first, then collection: if RemoveChild or Save throws, the collection keeps
                ' the item and False is returned.
                mvarProjectDocument.Save(mvarItemFile)
                Me.Solutions.Remove(MySolutionItem)
                Return True
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Renaming to the current name returns True at once. The solution must be in the collection by
    ''' name and its folder location\oldname must exist; the folder is renamed first, then the name
    ''' attribute is saved, then ItemName and DisplayName change. For example, with location
    ''' C:\Work, renaming Sales to Budget moves C:\Work\Sales to C:\Work\Budget.
    ''' </summary>
    Public Function RenameSolution(ByVal MySolution As Solution, _
                                   ByVal MyNewName As String, _
                                   ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        Dim MyFound As Boolean
        Dim MyMsg As String
        Dim MyEnumrator As System.Collections.IEnumerator
        Dim MySolutionDocument As Solution
        Dim MyNewPath As String
        Dim MyOldPath As String
        Dim MyOldSolutionName As String
        Dim MyDirInfo As System.IO.DirectoryInfo

        If MySolution.SolutionElement Is Nothing Then
            Return False
        End If

        MyOldSolutionName = MySolution.ItemName
        ' The comparison is case-sensitive, so changing only the case still goes through the full
        ' rename.
        If MyOldSolutionName.Equals(MyNewName) = True Then
            Return True
        End If

        'Determine the availabity of the solution document in the solution collection. 
        MyFound = False
        MySolutionDocument = Nothing
        Try
            MyEnumrator = mvarSolutions.GetEnumerator()
            While MyEnumrator.MoveNext()
                MySolutionDocument = MyEnumrator.Current

                If MySolutionDocument.ItemName = MySolution.ItemName Then
                    MyFound = True
                    Exit While
                End If
            End While

        Finally
            If TypeOf MyEnumrator Is IDisposable Then
                TryCast(MyEnumrator, IDisposable).Dispose()
            End If
        End Try

        If MyFound = False Then
            Return False
        End If

        'If the solutions can be changed. Rename the server directory for the solution.

        Try
            MyOldPath = ItemLocation + "\" + MyOldSolutionName
            MyNewPath = ItemLocation + "\" + MyNewName
            MyDirInfo = New System.IO.DirectoryInfo(MyOldPath)

            If MyDirInfo.Exists = True Then
                ' Rename is the Visual Basic runtime call that moves the directory; if it throws,
                ' neither the file nor the collection has changed yet.
                Rename(MyOldPath, MyNewPath)

            Else
                MyMsg = "Solution directory " & vbNewLine
                MyMsg = MyMsg & "'" + MyOldPath + "'" & vbNewLine
                MyMsg = MyMsg & "doesn't exists. " & vbNewLine
                MyMsg = MyMsg & "Cannot rename the solution."
                ' A missing folder is reported to the user in a message box, and nothing is
                ' renamed.
                MsgBox(MyMsg)
                Return False
            End If

            'Change the solution name in the project file.
            MySolutionDocument.SolutionElement.SetAttribute("name", MyNewName)
            mvarProjectDocument.Save(mvarItemFile)

            'Change the the solution name in the collection
            MySolutionDocument.ItemName = MyNewName
            MySolutionDocument.DisplayName = MyNewName
            MySolution = MySolutionDocument

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Each solution of MyProject is cloned into this project through Solution.Clone, which is told
    ''' whether dashboards were supplied. The DBGen placeholder is registered on MyProject, not on
    ''' this project, so that the loop has something to clone, and it is unregistered from MyProject
    ''' at the end. Any exception shows an error box and returns False.
    ''' </summary>
    Public Function Clone(ByRef MyProject As Project, ByRef dashboardNamesAndPaths As Dictionary(Of String, String), Optional ByVal MyExcludeDynamicSolution As Boolean = False) As Boolean
        '
        ' Design Rules 
        '
        ' When the workspace do NOT contains a solution, but there are dashboards 
        ' add a solution with name "DBGen", else if MyExcludeDynamicSolution = true
        ' don't copy the dynamic solution
        '
        Dim MySolutionOld As Solution
        Dim MySolutionNew As Solution
        Dim MyDBGenEmptySolution As Solution

        Try
            MySolutionNew = Nothing
            MyDBGenEmptySolution = Nothing

            If MyProject Is Nothing Then
                Return False
            End If

            If MyProject.Solutions Is Nothing Then
                Return False
            End If

            ' True only for a non-null dictionary with at least one entry.
            Dim containsDashboards As Boolean = If(dashboardNamesAndPaths IsNot Nothing AndAlso dashboardNamesAndPaths.Count > 0, True, False)

            'Check if a dummy DBGen solution must be added
            If containsDashboards Then
                Dim projectCreated As Boolean = False

                If MyProject.Solutions.Count = 0 Then
                    projectCreated = True
                ElseIf (MyProject.Solutions.Count = 1) AndAlso (MyProject.Solutions.Item(0).ServerName = String.Empty) Then
                    projectCreated = True
                End If

                If projectCreated Then
                    Dim checkRegisteredSolution As VirtualErrorInfoBase = Nothing
                    ' The placeholder is created with this project as parent but registered on
                    ' MyProject; RegisterSolution returns True without adding it if MyProject
                    ' already holds a solution named DBGen.
                    MyDBGenEmptySolution = New Solution(Me)
                    MyDBGenEmptySolution.ServerName = "DBGen"
                    MyDBGenEmptySolution.DatabaseName = "DBGen"
                    MyDBGenEmptySolution.CubeName = "DBGen"
                    MyDBGenEmptySolution.ItemName = "DBGen"
                    MyDBGenEmptySolution.DisplayName = "DBGen"

                    MyProject.RegisterSolution(MyDBGenEmptySolution, checkRegisteredSolution)
                End If
            End If

            ' The loop reads MyProject.Solutions again, so the DBGen placeholder just registered
            ' is included.
            For Each MySolutionOld In MyProject.Solutions

                'Skip the dynamic solution when requested (online reporting)
                If MyExcludeDynamicSolution Then
                    If MySolutionOld.IsDynamicDocumentSolution Then
                        Continue For
                    End If
                End If

                ' MySolutionNew is overwritten on each pass, so after the loop it holds the last
                ' clone, or stays Nothing when every solution was skipped.
                MySolutionNew = MySolutionOld.Clone(Me, MySolutionOld, MySolutionOld.ItemName, MySolutionOld.DisplayName, containsDashboards)

            Next

            'must add loaded dashboards to the new solution if needed
            If MySolutionNew IsNot Nothing Then
                If dashboardNamesAndPaths IsNot Nothing Then
                    If dashboardNamesAndPaths.Count > 0 Then
                        AddLoadedDashboardsToSolution(MySolutionNew, dashboardNamesAndPaths)
                    End If
                End If
            End If

            'remove the dummy dbgen cube
            If MyDBGenEmptySolution IsNot Nothing Then
                Dim IvalidDBGenHash As VirtualErrorInfoBase = Nothing
                ' Unregistering matches by name, so it removes whichever DBGen entry the
                ' collection holds, together with its element in MyProject's file.
                MyProject.UnRegisterSolution(MyDBGenEmptySolution, IvalidDBGenHash)
            End If

            Return True

        Catch ex As Exception

            MessageBox.Show("Clone Workspace - Project 541", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keys are dashboard names and values are source file paths. Each file is copied to
    ''' location\ItemName\Dashboards\key.dashboard-cfg, the folder Solution.Clone made for the
    ''' solution, for example "C:\Work\Sales\Dashboards\Q1.dashboard-cfg".
    ''' </summary>
    Private Sub AddLoadedDashboardsToSolution(ByRef solution As Solution, ByRef dashboardNamesAndPaths As Dictionary(Of String, String))

        Dim newDashboardPath As String
        ' The folder is built from this project's location and the solution's name, for example
        ' C:\Work plus Sales gives C:\Work\Sales\Dashboards.
        Dim dashboardsFolder As String = Me.ItemLocation & IO.Path.DirectorySeparatorChar & solution.ItemName & IO.Path.DirectorySeparatorChar & "Dashboards"
        Dim cpsqbd As QueryDashBoard

        Try
            For Each kvp As KeyValuePair(Of String, String) In dashboardNamesAndPaths
                newDashboardPath = dashboardsFolder & IO.Path.DirectorySeparatorChar & kvp.Key & ".dashboard-cfg"

                ' An existing target file is left alone and not registered again, so running this
                ' twice does not duplicate dashboards.
                If IO.File.Exists(newDashboardPath) Then Continue For

                IO.File.Copy(kvp.Value, newDashboardPath)
                ' Only a copy that loads as a valid dashboard is renamed to the key, saved and
                ' registered; an invalid copy stays on disk without being registered.
                cpsqbd = New QueryDashBoard(solution.Client, newDashboardPath, True)

                If cpsqbd.IsValidDocument Then
                    cpsqbd.ChangeDashboardName(kvp.Key)
                    cpsqbd.SaveDocument()
                    solution.RegisterQueryDashboard(cpsqbd)
                End If
            Next

        Catch ex As Exception
            ' The first error stops the remaining entries and is handed to Ostalo.E instead of
            ' being raised; dashboards already copied stay registered.
            Garrotix.utility.Ostalo.E(ex)
        End Try
    End Sub

#End Region

#Region " -- INTERNAL -- "
    ''' <summary>
    ''' Exposes mvarClientProjectElement, the element given to the element constructor, despite the
    ''' property's name.
    ''' </summary>
    Friend Property ClientSolutionElement() As System.Xml.XmlElement
        Get
            Return mvarClientProjectElement
        End Get
        Set(ByVal Value As System.Xml.XmlElement)
            mvarClientProjectElement = Value
        End Set
    End Property

    Friend ReadOnly Property ProjectElement() As System.Xml.XmlElement
        Get
            Return mvarProjectElement
        End Get
    End Property

    ''' <summary>
    ''' RegisterSolution uses this to create child elements; it is Nothing until InitialiseDocument
    ''' has loaded a file.
    ''' </summary>
    Friend ReadOnly Property ProjectDocument() As Garrotix.Orion.Core.CubePlayerXmlDocument
        Get
            Return mvarProjectDocument
        End Get
    End Property
#End Region
End Class
