' Loads and caches the current user's registered dashboards, projects, static reports, dynamic
' documents and table styles from XML registration documents, and manages the working folders and
' the project registration file. Control starts in ReadProjectConfiguration. It copies a template
' registration file found beside the assembly, or creates a new one, and then ReadProjectXML finds
' or adds the User element for the current name and account and keeps it in
' mvarRegisteredProjectsUserNode. Each collection getter walks the first child of its stored user
' node, but only while its cached collection is empty. If no valid item is found, the next access
' scans the XML again. The Viewer edition gets empty dashboard, static report and dynamic document
' collections. The dynamic project file is written into DynamicDocumentDirectory, so that folder
' must exist first, for example after InitailiseWorkingDirectories.
#Region " Imports "

Imports System.IO
Imports System.Security
Imports System.Reflection
Imports System.Xml


Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Diagnostics
Imports GarroTix.Utility
Imports GarroTix.Common.Files
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryClasses

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.aui
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Connectors.MSOlap80.Constants

Imports System.Environment

#End Region

Partial Public Class Client

    ''' <summary>
    ''' Stays Nothing until CreateDynamicDocumentProjectFile succeeds. That happens on the first
    ''' read of QueryDynamicDocuments while its collection is empty.
    ''' </summary>
    Public ReadOnly Property DynamicProject() As Project
        Get
            Return mvarDynamicProject
        End Get
    End Property

    ''' <summary>
    ''' When this holds the Viewer level, the QueryDashBoards, StaticReports and
    ''' QueryDynamicDocuments getters return their collections without reading any registration XML.
    ''' The Projects and TableStyles getters do not check it.
    ''' </summary>
    Public Property EditionClientSet() As Common.Licensing.License.ProductLevelEnum
        Get
            Return EditionClient
        End Get
        Set(ByVal value As Common.Licensing.License.ProductLevelEnum)
            EditionClient = value
        End Set
    End Property

    Public Property CPEditionVersion() As String
        Get
            Return EditionVersion
        End Get
        Set(ByVal value As String)
            EditionVersion = value
        End Set
    End Property

    Public Property CPEditionShortSet() As String
        Get
            Return CPEditionShort
        End Get
        Set(ByVal value As String)
            CPEditionShort = value
        End Set
    End Property

    ''' <summary>
    ''' The collection is created on first access and filled from the registration XML only while it
    ''' holds no items. After at least one valid dashboard is added, later reads return the cached
    ''' collection. If none are valid, the XML is walked again on every read.
    ''' </summary>
    Public ReadOnly Property QueryDashBoards() As QueryDashBoards
        Get
            Dim QueryDashBoardEnum As IEnumerator
            Dim QueryDashBoard As QueryDashBoard
            Dim currentDashBoardFileName As String
            Dim currentDashBoardNode As XmlNode


            If mvarQueryDashBoards Is Nothing Then
                mvarQueryDashBoards = New QueryDashBoards(Me)
            End If

            If EditionClient = License.ProductLevelEnum.Viewer Then
                Return mvarQueryDashBoards
            End If

            'Load the DashBoards if not already in memory.
            If mvarQueryDashBoards.Count = 0 Then
                ' Without a matched user node there is nothing to enumerate, so the empty
                ' collection is returned as is.
                If mvarRegisteredDashBoardsUserNode Is Nothing Then Return mvarQueryDashBoards

                If mvarRegisteredDashBoardsUserNode.ChildNodes Is Nothing Then Return mvarQueryDashBoards
                If mvarRegisteredDashBoardsUserNode.ChildNodes.Count <= 0 Then Return mvarQueryDashBoards

                'The first child node is QueryDashBoards.
                mvarRegisteredDashBoardsNode = mvarRegisteredDashBoardsUserNode.ChildNodes(0)

                ' An empty QueryDashBoards element means the user has no dashboards registered
                ' yet.
                If mvarRegisteredDashBoardsNode.ChildNodes Is Nothing Then Return mvarQueryDashBoards
                If mvarRegisteredDashBoardsNode.ChildNodes.Count <= 0 Then Return mvarQueryDashBoards

                Try
                    'Loop round each child node of the QueryDashBoards node.
                    QueryDashBoardEnum = mvarRegisteredDashBoardsNode.GetEnumerator

                    ' Only entries named QueryDashBoard are used. Other child nodes, such as
                    ' comments or differently named elements, are passed over.
                    While QueryDashBoardEnum.MoveNext
                        currentDashBoardNode = QueryDashBoardEnum.Current

                        If currentDashBoardNode.Name = "QueryDashBoard" Then
                            'If the Child Node has Attributes then check in case this is a dashboard definition node.
                            If currentDashBoardNode.Attributes.Count > 0 Then
                                ' The attribute order matters: "name" must be first and "location"
                                ' second. For name="Sales" and location="C:\Dash", the file read
                                ' is "C:\Dash\Sales.dashboard-cfg".
                                If currentDashBoardNode.Attributes(0).Name = "name" AndAlso currentDashBoardNode.Attributes(1).Name = "location" Then
                                    'Looks like we have a dashboard!

                                    currentDashBoardFileName = currentDashBoardNode.Attributes(1).Value & "\" _
                                                                & currentDashBoardNode.Attributes(0).Value & ".dashboard-cfg"

                                    ' The dashboard is built from its own configuration file. It
                                    ' joins the collection only if that file yields a valid
                                    ' document, so unreadable or absent files are skipped without
                                    ' an error.
                                    QueryDashBoard = New QueryDashBoard(Me, currentDashBoardFileName)

                                    If QueryDashBoard.IsValidDocument Then

                                        ' Links the dashboard to its entry in the shared
                                        ' registration document held by this client.
                                        QueryDashBoard.ClientElement = currentDashBoardNode
                                        mvarQueryDashBoards.Add(QueryDashBoard)

                                    End If
                                End If
                            End If
                        End If
                    End While
                Finally
                    ' Mirrors what For Each does: an XmlNode enumerator is disposed only when it
                    ' implements IDisposable, so the cleanup works either way.
                    If TypeOf QueryDashBoardEnum Is System.IDisposable Then
                        CType(QueryDashBoardEnum, System.IDisposable).Dispose()
                    End If
                End Try
            End If

            Return mvarQueryDashBoards

        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern as QueryDashBoards, but with no edition check, so projects load for every
    ''' edition. Entries come from the user node that ReadProjectXML stores, so
    ''' ReadProjectConfiguration has to run first for anything to load.
    ''' </summary>
    Public ReadOnly Property Projects() As Projects
        Get
            Dim ProjectEnum As IEnumerator
            Dim Project As Project
            Dim currentProjectFileName As String
            Dim currentProjectNode As XmlNode

            If mvarProjects Is Nothing Then
                mvarProjects = New Projects(Me)
            End If

            'Load the Projects if not already in memory.
            If mvarProjects.Count = 0 Then
                If mvarRegisteredProjectsUserNode Is Nothing Then Return mvarProjects

                If mvarRegisteredProjectsUserNode.ChildNodes Is Nothing Then Return mvarProjects
                If mvarRegisteredProjectsUserNode.ChildNodes.Count <= 0 Then Return mvarProjects

                'The first child node is Projects.
                mvarRegisteredProjectsNode = mvarRegisteredProjectsUserNode.ChildNodes(0)

                If mvarRegisteredProjectsNode.ChildNodes Is Nothing Then Return mvarProjects
                If mvarRegisteredProjectsNode.ChildNodes.Count <= 0 Then Return mvarProjects

                Try
                    'Loop round each child node of the Projects node.
                    ProjectEnum = mvarRegisteredProjectsNode.GetEnumerator

                    While ProjectEnum.MoveNext
                        currentProjectNode = ProjectEnum.Current

                        If currentProjectNode.Name = "Project" Then
                            'If the Child Node has Attributes then check in case this is a Project defininition node.
                            If currentProjectNode.Attributes.Count > 0 Then
                                ' "name" must be the first attribute and "location" the second.
                                ' For name="Budget" and location="C:\Work", the file read is
                                ' "C:\Work\Budget.project-cfg".
                                If currentProjectNode.Attributes(0).Name = "name" AndAlso currentProjectNode.Attributes(1).Name = "location" Then
                                    'Looks like we have a project definition.

                                    currentProjectFileName = currentProjectNode.Attributes(1).Value & "\" _
                                                                & currentProjectNode.Attributes(0).Value & ".project-cfg"

                                    Project = New Project(Me, currentProjectFileName)

                                    If Project.IsValidDocument Then

                                        ' The project keeps a reference to its registration
                                        ' element in mvarRegisteredProjectsDocument.
                                        Project.ClientSolutionElement = currentProjectNode
                                        mvarProjects.Add(Project)
                                    End If
                                End If
                            End If
                        End If
                    End While
                Finally
                    If TypeOf ProjectEnum Is System.IDisposable Then
                        CType(ProjectEnum, System.IDisposable).Dispose()
                    End If
                End Try
            End If
            Return mvarProjects
        End Get
    End Property

    ''' <summary>
    ''' Unlike dashboards and projects, a static report is built straight from its registration
    ''' node, passed with True, instead of from a file name. Only the first attribute has to be
    ''' "name". The Viewer check sits inside the empty-collection branch, so it applies only while
    ''' nothing has been loaded.
    ''' </summary>
    Public ReadOnly Property StaticReports() As StaticReports
        Get
            Dim StaticReportEnum As IEnumerator

            If mvarStaticReports.Count = 0 Then

                Dim currentStaticReportNode As XmlNode
                Dim currentStaticReport As StaticReport

                If mvarStaticReports Is Nothing Then
                    mvarStaticReports = New StaticReports(Me)
                End If

                If EditionClient = License.ProductLevelEnum.Viewer Then
                    Return mvarStaticReports
                End If

                If mvarRegisteredStaticReportsUserNode Is Nothing Then Return mvarStaticReports

                If mvarRegisteredStaticReportsUserNode.ChildNodes Is Nothing Then Return mvarStaticReports
                If mvarRegisteredStaticReportsUserNode.ChildNodes.Count <= 0 Then Return mvarStaticReports

                ' The first child of the user node is taken as the element that lists the static
                ' reports.
                mvarRegisteredStaticReportsNode = mvarRegisteredStaticReportsUserNode.ChildNodes(0)

                If mvarRegisteredStaticReportsNode.ChildNodes Is Nothing Then Return mvarStaticReports
                If mvarRegisteredStaticReportsNode.ChildNodes.Count <= 0 Then Return mvarStaticReports

                Try
                    StaticReportEnum = mvarRegisteredStaticReportsNode.GetEnumerator

                    While StaticReportEnum.MoveNext
                        currentStaticReportNode = StaticReportEnum.Current
                        If currentStaticReportNode.Name.Equals("StaticReport") Then
                            If currentStaticReportNode.Attributes.Count > 0 Then
                                If currentStaticReportNode.Attributes(0).Name.Equals("name") Then
                                    ' The registration node itself is the report's source here. A
                                    ' report is added only when the object reports a valid
                                    ' document.
                                    currentStaticReport = New StaticReport(Me, currentStaticReportNode, True)
                                    If currentStaticReport.IsValidDocument Then
                                        mvarStaticReports.Add(currentStaticReport)
                                    End If
                                End If
                            End If
                        End If
                    End While
                Finally
                    If TypeOf StaticReportEnum Is System.IDisposable Then
                        CType(StaticReportEnum, System.IDisposable).Dispose()
                    End If
                End Try

            End If
            Return mvarStaticReports
        End Get
    End Property

    ''' <summary>
    ''' Before reading entries, this makes sure the dynamic project exists, because every dynamic
    ''' document is created against it. If the project file cannot be created, the collection is
    ''' returned unchanged. Any exception in the whole block is caught and ignored, so callers get
    ''' whatever was added before the failure.
    ''' </summary>
    Public ReadOnly Property QueryDynamicDocuments() As QueryDynamicDocuments
        Get
            Dim DynamicDocumentEnum As IEnumerator
            Dim dynamicDocument As QueryDynamicDocument
            Dim currentDynamicDocumentNode As XmlNode

            If mvarDynamicDocuments.Count = 0 Then

                Try
                    If mvarDynamicProject Is Nothing Then

                        Dim dynamicProjectFileName As String

                        ' For a DynamicDocumentDirectory of "C:\Root\QueryDynamicDocuments", this
                        ' gives "C:\Root\QueryDynamicDocuments\QueryDynamicDocuments.project-cfg".
                        dynamicProjectFileName = DynamicDocumentDirectory & "\QueryDynamicDocuments.project-cfg"

                        If File.Exists(dynamicProjectFileName) Then
                            ' A leftover file from an earlier run is removed, so the project is
                            ' always rebuilt from the fresh skeleton written by
                            ' CreateDynamicDocumentProjectFile.
                            File.Delete(dynamicProjectFileName)
                        End If


                        Dim myErrorInfo As VirtualErrorInfoBase = Nothing

                        If Not CreateDynamicDocumentProjectFile(myErrorInfo) Then
                            Return mvarDynamicDocuments
                        End If
                    End If

                    If mvarDynamicDocuments Is Nothing Then
                        mvarDynamicDocuments = New QueryDynamicDocuments(Me)
                    End If

                    ' The project file is created even for the Viewer edition. Only the reading of
                    ' registered entries is skipped.
                    If EditionClient = License.ProductLevelEnum.Viewer Then
                        Return mvarDynamicDocuments
                    End If

                    If mvarRegisteredDynamicDocumentsUserNode Is Nothing Then Return mvarDynamicDocuments

                    If mvarRegisteredDynamicDocumentsUserNode.ChildNodes Is Nothing Then Return mvarDynamicDocuments
                    If mvarRegisteredDynamicDocumentsUserNode.ChildNodes.Count <= 0 Then Return mvarDynamicDocuments

                    mvarRegisteredDynamicDocumentsNode = mvarRegisteredDynamicDocumentsUserNode.ChildNodes(0)

                    If mvarRegisteredDynamicDocumentsNode.ChildNodes Is Nothing Then Return mvarDynamicDocuments
                    If mvarRegisteredDynamicDocumentsNode.ChildNodes.Count <= 0 Then Return mvarDynamicDocuments

                    Try
                        DynamicDocumentEnum = mvarRegisteredDynamicDocumentsNode.GetEnumerator

                        While DynamicDocumentEnum.MoveNext
                            currentDynamicDocumentNode = DynamicDocumentEnum.Current
                            If currentDynamicDocumentNode.Name() = "QueryDynamicDocument" Then
                                If currentDynamicDocumentNode.Attributes.Count > 0 Then
                                    If currentDynamicDocumentNode.Attributes(0).Name = "name" Then
                                        ' Each document is bound to the dynamic project. It is
                                        ' kept only when it is valid and has a non-Nothing
                                        ' Solution, so entries whose solution cannot be found are
                                        ' dropped.
                                        dynamicDocument = New QueryDynamicDocument(Me, mvarDynamicProject, currentDynamicDocumentNode)
                                        If dynamicDocument.IsValidDocument Then
                                            If Not dynamicDocument.Solution Is Nothing Then
                                                mvarDynamicDocuments.Add(dynamicDocument)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End While
                    Finally
                        If TypeOf DynamicDocumentEnum Is System.IDisposable Then
                            CType(DynamicDocumentEnum, System.IDisposable).Dispose()
                        End If
                    End Try


                Catch ex As Exception

                End Try

            End If
            Return mvarDynamicDocuments
        End Get
    End Property

    ''' <summary>
    ''' Reads the cached collection directly rather than going through TableStyles. It therefore
    ''' returns Nothing until TableStyles has loaded something, and also when no style is flagged as
    ''' default. If several are flagged, the first in collection order wins.
    ''' </summary>
    Public ReadOnly Property DefaultTableStyle() As QueryTableSetting
        Get
            Dim TableStyleEnum As IEnumerator
            If mvarTableStyles.Count > 0 Then
                Dim TableStyle As QueryTableSetting

                Try
                    TableStyleEnum = mvarTableStyles.GetEnumerator
                    While TableStyleEnum.MoveNext
                        TableStyle = TableStyleEnum.Current
                        If TableStyle.IsDefault Then
                            Return TableStyle
                        End If
                    End While
                Finally
                    If TypeOf TableStyleEnum Is System.IDisposable Then
                        CType(TableStyleEnum, System.IDisposable).Dispose()
                    End If
                End Try
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Merges two registration sources: first the user-level styles, then the application-level
    ''' ones. The second pass is reached only if the user-level node and its style list passed every
    ''' check above, because each failed check returns early.
    ''' </summary>
    Public ReadOnly Property TableStyles() As QueryTableSettings
        Get
            Dim TableStyleEnum As IEnumerator

            If mvarTableStyles.Count = 0 Then
                Dim currentTableStyleNode As XmlNode
                Dim tableStyle As QueryTableSetting

                If mvarTableStyles Is Nothing Then mvarTableStyles = New QueryTableSettings

                If mvarRegisteredTableStylesUserNode Is Nothing Then Return mvarTableStyles

                If mvarRegisteredTableStylesUserNode.ChildNodes Is Nothing Then Return mvarTableStyles
                If mvarRegisteredTableStylesUserNode.ChildNodes.Count <= 0 Then Return mvarTableStyles

                mvarRegisteredTableStylesNode = mvarRegisteredTableStylesUserNode.ChildNodes(0)

                If mvarRegisteredTableStylesNode.ChildNodes Is Nothing Then Return mvarTableStyles
                If mvarRegisteredTableStylesNode.ChildNodes.Count <= 0 Then Return mvarTableStyles

                Try
                    TableStyleEnum = mvarRegisteredTableStylesNode.GetEnumerator
                    While TableStyleEnum.MoveNext
                        currentTableStyleNode = TableStyleEnum.Current
                        If currentTableStyleNode.Name = "QueryTableStyle" Then
                            If currentTableStyleNode.Attributes.Count > 0 Then
                                If currentTableStyleNode.Attributes(0).Name = "name" Then
                                    ' Each style is tied to the user registration document and its
                                    ' file name, so it can be stored back there.
                                    tableStyle = New QueryTableSetting(mvarRegisteredTableStylesDocument, currentTableStyleNode, mvarRegisteredTableStylesFileName)
                                    If tableStyle.IsValidDocument Then
                                        mvarTableStyles.Add(tableStyle)
                                    End If
                                End If
                            End If
                        End If
                    End While
                Finally
                    If TypeOf TableStyleEnum Is System.IDisposable Then
                        CType(TableStyleEnum, System.IDisposable).Dispose()
                    End If
                End Try
                'App Data Start *******************
                If mvarRegisteredTableStylesUserNodeApp Is Nothing Then Return mvarTableStyles

                If mvarRegisteredTableStylesUserNodeApp.ChildNodes Is Nothing Then Return mvarTableStyles
                If mvarRegisteredTableStylesUserNodeApp.ChildNodes.Count <= 0 Then Return mvarTableStyles

                mvarRegisteredTableStylesNodeApp = mvarRegisteredTableStylesUserNodeApp.ChildNodes(0)

                ' Jumping to AppDataEnds skips the application loop but still returns the
                ' collection with the user-level styles.
                If mvarRegisteredTableStylesNodeApp.ChildNodes Is Nothing Then GoTo AppDataEnds
                If mvarRegisteredTableStylesNodeApp.ChildNodes.Count <= 0 Then GoTo AppDataEnds

                Try
                    TableStyleEnum = mvarRegisteredTableStylesNodeApp.GetEnumerator
                    While TableStyleEnum.MoveNext
                        currentTableStyleNode = TableStyleEnum.Current
                        If currentTableStyleNode.Name = "QueryTableStyle" Then
                            If currentTableStyleNode.Attributes.Count > 0 Then
                                If currentTableStyleNode.Attributes(0).Name = "name" Then
                                    tableStyle = New QueryTableSetting(mvarRegisteredTableStylesDocumentApp, currentTableStyleNode, mvarRegisteredTableStylesFileName)
                                    If tableStyle.IsValidDocument Then
                                        Dim itemPresent As Boolean = False
                                        Dim tS As QueryTableSetting
                                        ' A style from the application list is added only when no
                                        ' style already in the collection has the same ItemName,
                                        ' so user styles win on a name clash. For example, with
                                        ' user style "Blue" and application styles "Blue" and
                                        ' "Grey", the result is the user's Blue plus the
                                        ' application's Grey. Application styles added earlier in
                                        ' this loop are also checked, so a name repeated in that
                                        ' list is kept once.
                                        For Each tS In mvarTableStyles
                                            If tS.ItemName = tableStyle.ItemName Then
                                                itemPresent = True
                                                Exit For
                                            End If
                                        Next
                                        If itemPresent = False Then
                                            mvarTableStyles.Add(tableStyle)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While
                Finally
                    If TypeOf TableStyleEnum Is System.IDisposable Then
                        CType(TableStyleEnum, System.IDisposable).Dispose()
                    End If
                End Try
AppDataEnds:
                'End Appdata*************
            End If

            Return mvarTableStyles
        End Get
    End Property

    Public ReadOnly Property InteropAdomdServerClient() As Server.Client
        Get
            Return mvarInteropAdomdServerClient
        End Get
    End Property

    Public ReadOnly Property MachineName() As String
        Get
            Return mvarMachineName
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return mvarUserName
        End Get
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            Return mvarDomainName
        End Get
    End Property

    Public ReadOnly Property AccountName() As String
        Get
            Return mvarAccountName
        End Get
    End Property

    ''' <summary>
    ''' Base folder for InitailiseWorkingDirectories and for the project registration file path
    ''' built in ReadProjectConfiguration.
    ''' </summary>
    Public Property RootFolder() As String
        Get
            Return mvarRootFolder
        End Get
        Set(ByVal value As String)
            mvarRootFolder = value
        End Set
    End Property

    ''' <summary>
    ''' When the root folder does not exist yet, InitailiseWorkingDirectories overwrites this and
    ''' the other three directory properties.
    ''' </summary>
    Public Property DashBoardDirectory() As String
        Get
            Return mvarDashBoardDirectory
        End Get
        Set(ByVal value As String)
            mvarDashBoardDirectory = value
        End Set
    End Property

    Public Property DynamicDocumentDirectory() As String
        Get
            Return mvarDynamicDocumentDirectory
        End Get
        Set(ByVal value As String)
            mvarDynamicDocumentDirectory = value
        End Set
    End Property

    Public Property StaticReportDirectory() As String
        Get
            Return mvarStaticReportDirectory
        End Get
        Set(ByVal value As String)
            mvarStaticReportDirectory = value
        End Set
    End Property

    Public Property WorkspaceDirectory() As String
        Get
            Return mvarWorkspaceDirectory
        End Get
        Set(ByVal value As String)
            mvarWorkspaceDirectory = value
        End Set
    End Property

    Public ReadOnly Property StaticReportsFileName() As String
        Get
            Return mvarRegisteredStaticReportsFileName
        End Get
    End Property

    ''' <summary>
    ''' Two branches. If the root folder is missing, it creates the root and four fixed subfolders
    ''' and stores their full paths in the directory fields, replacing any earlier values. If the
    ''' root exists, it keeps the directory fields as already set and creates only those that are
    ''' missing. In that branch each directory field must already hold a non-empty path, since the
    ''' DirectoryInfo constructor throws on Nothing or an empty string.
    ''' </summary>
    Public Sub InitailiseWorkingDirectories()
        Dim queryWorkspaceDirectories As System.IO.DirectoryInfo
        Dim dashBoardDirectories As System.IO.DirectoryInfo

        Dim dynamicDocumentDirectories As System.IO.DirectoryInfo
        Dim staticReportDirectories As System.IO.DirectoryInfo

        Dim rootFolderDir As New System.IO.DirectoryInfo(mvarRootFolder)

        If Not rootFolderDir.Exists Then
            ' Create runs before the subfolders are made, because CreateSubdirectory works
            ' relative to the root's path.
            rootFolderDir.Create()

            'Create Subdirectories
            queryWorkspaceDirectories = rootFolderDir.CreateSubdirectory("QueryWorkspaces")
            ' For a root of "C:\Data\GT", this stores "C:\Data\GT\QueryWorkspaces".
            mvarWorkspaceDirectory = queryWorkspaceDirectories.FullName

            dashBoardDirectories = rootFolderDir.CreateSubdirectory("QueryDashBoards")
            mvarDashBoardDirectory = dashBoardDirectories.FullName

            dynamicDocumentDirectories = rootFolderDir.CreateSubdirectory("QueryDynamicDocuments")
            mvarDynamicDocumentDirectory = dynamicDocumentDirectories.FullName

            staticReportDirectories = rootFolderDir.CreateSubdirectory("QueryStaticReports")
            mvarStaticReportDirectory = staticReportDirectories.FullName
        Else

            ' The existing value is used as given, so it may point outside the root folder.
            queryWorkspaceDirectories = New DirectoryInfo(mvarWorkspaceDirectory)
            If Not queryWorkspaceDirectories.Exists Then
                queryWorkspaceDirectories.Create()
            End If

            dashBoardDirectories = New DirectoryInfo(mvarDashBoardDirectory)
            If Not dashBoardDirectories.Exists Then
                dashBoardDirectories.Create()
            End If

            dynamicDocumentDirectories = New DirectoryInfo(mvarDynamicDocumentDirectory)
            If Not dynamicDocumentDirectories.Exists Then
                dynamicDocumentDirectories.Create()
            End If

            staticReportDirectories = New DirectoryInfo(mvarStaticReportDirectory)
            If Not staticReportDirectories.Exists Then
                staticReportDirectories.Create()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes a minimal project file: a Project root with name, location and empty description
    ''' attributes, and an empty Solutions child. It then loads that file as the client's dynamic
    ''' project and marks it temporary and dynamic. It returns False if the loaded project is not
    ''' valid or if any step throws. In the second case MyErrorInfo receives an ApplicationError
    ''' that wraps the exception.
    ''' </summary>
    Private Function CreateDynamicDocumentProjectFile(ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        Try
            Dim projectDocumentNode As XmlElement
            Dim solutionsNode As XmlElement

            Dim dynamicProjectFileName As String = DynamicDocumentDirectory & "\QueryDynamicDocuments.project-cfg"

            Dim queryDashBoardConfiguration As New CubePlayerXmlDocument


            'Add the Xml Declaration
            Dim declaration As System.Xml.XmlDeclaration
            ' The declaration names UTF-16. XmlDocument.Save with a file name takes the output
            ' encoding from this declaration.
            declaration = queryDashBoardConfiguration.CreateXmlDeclaration("1.0", "UTF-16", "")

            'Add The Root Node
            projectDocumentNode = queryDashBoardConfiguration.CreateElement("Project")

            projectDocumentNode.SetAttribute("name", "QueryDynamicDocuments")
            projectDocumentNode.SetAttribute("location", DynamicDocumentDirectory)
            projectDocumentNode.SetAttribute("description", "")

            queryDashBoardConfiguration.AppendChild(projectDocumentNode)
            ' The root must be appended before InsertBefore, because the reference node has to be
            ' a child of the document already. This puts the declaration ahead of the root.
            queryDashBoardConfiguration.InsertBefore(declaration, projectDocumentNode)

            'Add the Solutions node
            solutionsNode = queryDashBoardConfiguration.CreateElement("Solutions")
            projectDocumentNode.AppendChild(solutionsNode)

            queryDashBoardConfiguration.Save(dynamicProjectFileName)

            ' The Project is built by reading the file just saved, so it sees exactly the on-disk
            ' content.
            mvarDynamicProject = New Project(Me, dynamicProjectFileName)

            If mvarDynamicProject.IsValidDocument Then
                ' These flags are set only after validation succeeds. An invalid project leaves
                ' mvarDynamicProject set but unflagged, and the method returns False.
                mvarDynamicProject.IsTempProject = True
                mvarDynamicProject.IsDynamicProject = True
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.ProgrammingErrorList, ErrorSeverityEnum.SevereError, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Builds the skeleton Root/Users/User/Projects, with the user's name and account stored as
    ''' given, and writes it to the project registration path. It then reads the file back through
    ''' ReadProjectXML, which stores the new User element as mvarRegisteredProjectsUserNode. Any
    ''' exception is swallowed, leaving that field unset.
    ''' </summary>
    Private Sub CreateProjectConfigurationFile()

        Try

            Dim projectConfigurationDocument As New CubePlayerXmlDocument


            'Add the Xml Declaration
            Dim declaration As System.Xml.XmlDeclaration
            declaration = projectConfigurationDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            'Add The Root Node
            Dim rootNode As System.Xml.XmlElement
            rootNode = projectConfigurationDocument.CreateElement("Root")
            projectConfigurationDocument.AppendChild(rootNode)
            projectConfigurationDocument.InsertBefore(declaration, rootNode)

            'Add The Root Nodes Users child node
            Dim usersNode As System.Xml.XmlElement
            usersNode = projectConfigurationDocument.CreateElement("Users")
            rootNode.AppendChild(usersNode)

            'Add The Users first child Node that stores the user name 
            Dim userNode As System.Xml.XmlElement
            userNode = projectConfigurationDocument.CreateElement("User")
            userNode.SetAttribute("name", mvarUserName)
            userNode.SetAttribute("account", mvarAccountName)

            usersNode.AppendChild(userNode)

            'When creating the file for the first time the projects node will not contain any child nodes

            'Add the Projects node below the user that stores the user name
            Dim projectsNode As System.Xml.XmlElement
            projectsNode = projectConfigurationDocument.CreateElement("Projects")
            userNode.AppendChild(projectsNode)

            ' False means overwrite rather than append. The encoding comes from EncodingUtility,
            ' not from the UTF-16 declaration. The Finally closes the writer even when Save
            ' throws.
            Dim writer1 As New StreamWriter(mvarRegisteredProjectsFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            Try
                projectConfigurationDocument.Save(writer1)
            Finally
                If Not writer1 Is Nothing Then
                    writer1.Close()
                End If
            End Try

            Dim myErrorInfo As VirtualErrorInfoBase = Nothing

            Dim projectsXMLData As String

            ' Round-tripping through the file means mvarRegisteredProjectsDocument is rebuilt from
            ' what was actually saved, and the user node then belongs to that document rather than
            ' to the local one here.
            projectsXMLData = XMLHelper.ReadFile(mvarRegisteredProjectsFileName, myErrorInfo)
            ReadProjectXML(projectsXMLData)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Handles three cases in order: the registration file already exists in the root folder, a
    ''' template copy sits beside the executing assembly, or neither exists and a new skeleton is
    ''' created. Every path ends in ReadProjectXML. Any exception is swallowed, so the user node can
    ''' stay Nothing and Projects will then be empty.
    ''' </summary>
    Private Sub ReadProjectConfiguration()
        Try
            ' For a root of "C:\Data\GT", this is "C:\Data\GT\" followed by the
            ' REGISTERED_PROJECTS_CONFIGURATION_FILENAME constant.
            mvarRegisteredProjectsFileName = mvarRootFolder & "\" & REGISTERED_PROJECTS_CONFIGURATION_FILENAME

            Dim filename As String

            If File.Exists(mvarRegisteredProjectsFileName) Then
                Dim myErrorInfo As VirtualErrorInfoBase = Nothing

                Dim projectsXMLData As String
                projectsXMLData = XMLHelper.ReadFile(mvarRegisteredProjectsFileName, myErrorInfo)

                ' The XML is parsed only when the read reported no error and returned some text.
                If myErrorInfo Is Nothing AndAlso Not projectsXMLData = "" Then
                    ReadProjectXML(projectsXMLData)
                End If
            Else
                Dim intTemp As Integer

                filename = Assembly.GetExecutingAssembly().CodeBase

                intTemp = filename.LastIndexOf("///")
                If intTemp > 0 Then
                    filename = filename.Substring(intTemp + 3)
                Else
                    intTemp = filename.LastIndexOf("//")
                    If intTemp > 0 Then
                        filename = filename.Substring(intTemp + 2)
                    End If
                End If

                ' The template is looked for in the folder that Filenames.FolderName derives from
                ' the assembly path.
                filename = GarroTix.Common.Files.Filenames.FolderName(filename) & "\" & "RegisteredProjects.spm-cfg"

                If File.Exists(filename) Then
                    ' The copy cannot collide with an existing target, because this branch runs
                    ' only when the registration file was not found. The template then becomes
                    ' this user's registration file.
                    File.Copy(filename, mvarRegisteredProjectsFileName)

                    Dim myErrorInfo As VirtualErrorInfoBase = Nothing

                    Dim projectsXMLData As String
                    projectsXMLData = XMLHelper.ReadFile(mvarRegisteredProjectsFileName, myErrorInfo)
                    If myErrorInfo Is Nothing AndAlso Not projectsXMLData = "" Then
                        ReadProjectXML(projectsXMLData)
                    End If
                Else
                    ' With no existing file and no template, a new skeleton is written and read
                    ' back.
                    CreateProjectConfigurationFile()
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parses the registration XML into mvarRegisteredProjectsDocument and takes the first child of
    ''' the first Root element as the Users list. It then looks for the User whose first attribute
    ''' "name" and second attribute "account" exactly equal the current values, using case-sensitive
    ''' comparison. If none matches, it appends a new User with an empty Projects child. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub ReadProjectXML(ByVal XMLData As String)
        Dim RootNodeList As XmlNodeList
        Try
            mvarRegisteredProjectsDocument = New CubePlayerXmlDocument
            mvarRegisteredProjectsDocument.LoadXml(XMLData)

            RootNodeList = mvarRegisteredProjectsDocument.GetElementsByTagName("Root")
            If RootNodeList.Count > 0 Then
                Dim rootNode As XmlNode = RootNodeList.Item(0)

                If rootNode.Name = "Root" Then

                    If Not rootNode.ChildNodes Is Nothing Then

                        If rootNode.ChildNodes.Count > 0 Then
                            Dim currentNode As XmlNode

                            'The first child node is Users.
                            currentNode = rootNode.ChildNodes(0)

                            If Not currentNode.ChildNodes Is Nothing Then
                                ' An empty Users element leads to no search, no added user and no
                                ' save, so the user node stays unset.
                                If currentNode.ChildNodes.Count > 0 Then
                                    Dim candidateNode As XmlNode
                                    For Each candidateNode In currentNode.ChildNodes
                                        If candidateNode.Name = "User" Then
                                            If candidateNode.Attributes.Count > 0 Then
                                                If candidateNode.Attributes(0).Name = "name" AndAlso candidateNode.Attributes(1).Name = "account" Then
                                                    ' The first match wins. Later User elements with the
                                                    ' same name and account are ignored.
                                                    If candidateNode.Attributes(0).Value.Equals(mvarUserName) AndAlso candidateNode.Attributes(1).Value.Equals(mvarAccountName) Then
                                                        mvarRegisteredProjectsUserNode = candidateNode
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    If mvarRegisteredProjectsUserNode Is Nothing Then
                                        Dim userNode As XmlElement
                                        Dim projectsNode As XmlElement

                                        userNode = mvarRegisteredProjectsDocument.CreateElement("User")
                                        userNode.SetAttribute("name", mvarUserName)
                                        userNode.SetAttribute("account", mvarAccountName)
                                        currentNode.AppendChild(userNode)

                                        'Add the Projects node below the user that stores the user name
                                        projectsNode = mvarRegisteredProjectsDocument.CreateElement("Projects")
                                        userNode.AppendChild(projectsNode)

                                        mvarRegisteredProjectsUserNode = userNode
                                    End If
                                    ' The document is saved after every successful search, even
                                    ' when a matching user already existed and nothing was
                                    ' changed.
                                    mvarRegisteredProjectsDocument.Save(mvarRegisteredProjectsFileName)
                                End If
                            End If

                        End If

                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub



    ''' <summary>
    ''' Same skeleton as CreateProjectConfigurationFile, but with a QueryDashBoards child, written
    ''' to the dashboard registration path and then read back through ReadDashBoardXML. Any
    ''' exception is swallowed.
    ''' </summary>
    Private Sub CreateDashBoardConfigurationFile()

        Try

            Dim dashBoardConfigurationDocument As New CubePlayerXmlDocument


            'Add the Xml Declaration
            Dim declaration As System.Xml.XmlDeclaration
            declaration = dashBoardConfigurationDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            'Add The Root Node
            Dim rootNode As System.Xml.XmlElement
            rootNode = dashBoardConfigurationDocument.CreateElement("Root")

            dashBoardConfigurationDocument.AppendChild(rootNode)
            dashBoardConfigurationDocument.InsertBefore(declaration, rootNode)

            'Add The Root Nodes Users child node
            Dim usersNode As System.Xml.XmlElement
            usersNode = dashBoardConfigurationDocument.CreateElement("Users")
            rootNode.AppendChild(usersNode)

            'Add The Users first child Node that stores the user name 
            Dim userNode As System.Xml.XmlElement
            userNode = dashBoardConfigurationDocument.CreateElement("User")
            ' The name and account are stored upper-cased, so "user1" is written as "USER1". The
            ' project registration file keeps them as given.
            userNode.SetAttribute("name", mvarUserName.ToUpper)
            userNode.SetAttribute("account", mvarAccountName.ToUpper)

            usersNode.AppendChild(userNode)

            'When creating the file for the first time the dashboards node will not contain any child nodes

            'Add the QueryDashBoards node below the user that stores the user name
            Dim dashBoardsNode As System.Xml.XmlElement
            dashBoardsNode = dashBoardConfigurationDocument.CreateElement("QueryDashBoards")

            userNode.AppendChild(dashBoardsNode)

            ' False overwrites any existing dashboard registration file. The text is written with
            ' the EncodingUtility default encoding.
            Dim writer1 As New StreamWriter(mvarRegisteredDashBoardsFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            dashBoardConfigurationDocument.Save(writer1)

            If Not writer1 Is Nothing Then
                writer1.Close()
                writer1.Dispose()   'Redunant claused inserted within code this has beem added as a sign of good faith
            End If

            Dim myErrorInfo As VirtualErrorInfoBase = Nothing

            Dim dashBoardConfigurationFileName As String = mvarRegisteredDashBoardsFileName

            Dim dashBoardsXMLData As String

            ' The file just written is read back as text, so ReadDashBoardXML works from the saved
            ' content rather than from this in-memory document.
            dashBoardsXMLData = XMLHelper.ReadFile(dashBoardConfigurationFileName, myErrorInfo)

            ReadDashBoardXML(dashBoardsXMLData)

        Catch ex As Exception

        End Try
    End Sub


End Class
